Imports System.Reflection
Imports System.Data.OleDb

''' <summary>
''' Walks an entity's columns for DatabaseSetup.GetInsertQuery and GetUpdateQuery: the public
''' Integer, Double, String and Date fields of the derived class, in declaration order. Other
''' members (part entities, lists) are not columns and are not walked.
''' </summary>
<Serializable()> Public MustInherit Class Entity_BaseClass

    Private Pos As Integer

    Private Function Columns() As FieldInfo()
        Return Array.FindAll(Me.GetType.GetFields(BindingFlags.Public Or BindingFlags.Instance),
            Function(f) f.FieldType Is GetType(Integer) OrElse f.FieldType Is GetType(Double) OrElse f.FieldType Is GetType(String) OrElse f.FieldType Is GetType(Date))
    End Function

    Public Sub InitPos()
        Pos = 0
    End Sub

    Public Function IsLastItem() As Boolean
        Return Pos = Columns.Length - 1
    End Function

    Public Function MoveNext() As Boolean
        Pos += 1
        Return Pos < Columns.Length
    End Function

    Public Function GetObjName() As String
        Return Columns(Pos).Name
    End Function

    Public Function CurrObjVal() As Object
        Return Columns(Pos).GetValue(Me)
    End Function

    Public Function CurrObjOleDataType() As OleDbType
        Select Case Columns(Pos).FieldType
            Case GetType(Integer) : Return OleDbType.Integer
            Case GetType(Double) : Return OleDbType.Double
            Case GetType(Date) : Return OleDbType.Date
            Case Else : Return OleDbType.VarChar
        End Select
    End Function

End Class
