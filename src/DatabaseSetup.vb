' Holds shared database file names and path settings, and builds parameterized INSERT and UPDATE
' commands from an entity's list of fields. GetInsertQuery and GetUpdateQuery walk the entity with
' InitPos and MoveNext. For each field they append one placeholder and one OleDbParameter in the
' same order, because OleDb binds text-command parameters by position. After an insert runs
' through a ConClass, GetNewInsertedID reads the generated key on that same connection. Build
' failures return False and record the message on the shared exception object.
Imports System
Imports System.Data
Imports System.Text
Imports System.Collections
Imports System.Windows.Forms
Imports Entity


Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb

Public Class DatabaseSetup

    Public Shared DBOrganisation As String = "Organisation.mdb"

    Public Shared DBComp As String = "Comp"
    Public Shared DBCompPwd As String = "YOUR_DB_PASSWORD"

    ''' <summary>
    ''' Built from the executable's folder when the class is first used, so database files are
    ''' looked up beside the application.
    ''' </summary>
    Public Shared DBPath As String = Application.StartupPath + "\Database"
    Public Shared DBTemplate As String = "template.mdb"

    'For ading the Parameter to Querys 
    Public Shared Function AddParameter(ByVal PName As String, ByVal PValue As Object, ByVal PDBType As OleDbType) As OleDbParameter
        Dim Para As New OleDbParameter(PName, PDBType)
        Para.Value = PValue
        Return Para
    End Function

    ''' <summary>
    ''' Parameters are appended to cmd, so it should hold none on entry; CommandText is set only
    ''' after every field has been processed.
    ''' </summary>
    Public Shared Function GetInsertQuery(ByVal objEntity As Entity_BaseClass, ByRef cmd As OleDbCommand, ByVal TableName As String) As Boolean

        Dim Result As Boolean = True
        Dim ChrQuery As New StringBuilder()
        Dim ChrValue As New StringBuilder()
        Dim Cnt As Integer
        Dim WEx As BrasatiaException.BrasatiaException = BrasatiaException.BrasatiaException.getObject()
        'For Checking the NULL Values
        Dim tmpObj As Object
        ChrQuery.Append("INSERT INTO " + TableName + " ( ")
        ChrValue.Append("Values ( ")
        'To Initilise the Records Starting point in ArrayList
        objEntity.InitPos()
        ' Cnt only records whether a column has been written yet, which switches the separator to
        ' a comma.
        Cnt = 0
        Try
            Do
                ' The last field closes both lists, after a comma unless it is the only column.
                ' This check runs before the Id check, so an Id in last place is inserted.
                If objEntity.IsLastItem() Then
                    ChrQuery.Append(If(Cnt = 0, "", " , ") & objEntity.GetObjName & " ) ")
                    ChrValue.Append(If(Cnt = 0, "", " , ") & "@" & objEntity.GetObjName & " ) ")
                ElseIf objEntity.GetObjName = "Id" Then
                    'Skipping Inserting the Id Column
                    Continue Do
                Else
                    ' Example with fields Id, Name and Age in that order: Id is skipped, Name
                    ' takes this Cnt = 0 branch and Age is last. Apart from spacing, the result is
                    ' INSERT INTO T ( Name , Age ) Values ( @Name , @Age ).
                    If Cnt = 0 Then
                        ChrQuery.Append(objEntity.GetObjName & "  ")
                        ChrValue.Append("@" & objEntity.GetObjName & "  ")
                        Cnt = Cnt + 1
                    Else
                        ChrQuery.Append(" , " & objEntity.GetObjName)
                        ChrValue.Append(" , @" & objEntity.GetObjName)
                    End If
                End If

                'This line used to avoid NULL values from User by replacing this with Empty String
                If objEntity.CurrObjOleDataType = OleDbType.VarChar Then
                    ' Blank or whitespace-only text is sent as a single space instead.
                    If objEntity.CurrObjVal.ToString.Trim.Length = 0 Then
                        tmpObj = " "
                    Else
                        tmpObj = objEntity.CurrObjVal
                    End If
                Else
                    tmpObj = objEntity.CurrObjVal
                End If

                ' Reached for every field except a non-last Id, because Continue Do jumps straight
                ' to the MoveNext test; the parameter order therefore follows the placeholder
                ' order.
                cmd.Parameters.Add(AddParameter("@" & objEntity.GetObjName, tmpObj, objEntity.CurrObjOleDataType()))

            Loop While (objEntity.MoveNext())
            cmd.CommandType = CommandType.Text

            cmd.CommandText = ChrQuery.ToString + " " + ChrValue.ToString


            ChrQuery = Nothing
            ChrValue = Nothing
        Catch ex As Exception
            Result = False
            WEx.DatabaseError = ex.Message
            WEx.Message = "Failed"
        End Try
        Return Result
    End Function

    Public Shared Function GetNewInsertedID(ByRef con As ConClass, ByVal TableName As String) As Integer
        Dim cmd As New OleDbCommand()
        Dim NewID As Integer = 0
        cmd.CommandType = CommandType.Text
        cmd.CommandText = "Select @@Identity From " + TableName
        NewID = DBNullConvert(con.ExecuteScalar(cmd), "I")
        cmd = Nothing
        Return NewID
    End Function

    Public Shared Function GetUpdateQuery(ByVal objEntity As Entity_BaseClass, ByRef cmd As OleDbCommand, ByVal TableName As String) As Boolean

        Dim Result As Boolean = True
        Dim ChrQUpdate As New StringBuilder()
        Dim Cnt, Id As Integer
        Dim WEx As BrasatiaException.BrasatiaException = BrasatiaException.BrasatiaException.getObject()
        Dim tmpObj As Object

        ChrQUpdate.Append("UPDATE " + TableName + " Set ")
        'To Initilise the Records Starting point in ArrayList
        objEntity.InitPos()
        Cnt = 0
        Try
            Do
                ' The Id field is kept out of the SET list wherever it appears, and its value is
                ' saved for the WHERE clause; without an Id field the update targets Id = 0.
                If objEntity.GetObjName = "Id" Then
                    Id = objEntity.CurrObjVal()
                Else

                    If Cnt = 0 Then
                        ChrQUpdate.Append(objEntity.GetObjName & " = @" & objEntity.GetObjName)
                        Cnt = Cnt + 1
                    Else
                        ChrQUpdate.Append(" , " & objEntity.GetObjName & " = @" & objEntity.GetObjName)
                    End If
                    If objEntity.CurrObjOleDataType = OleDbType.VarChar Then
                        If objEntity.CurrObjVal.ToString.Trim.Length = 0 Then
                            tmpObj = " "
                        Else
                            tmpObj = objEntity.CurrObjVal
                        End If
                    Else
                        tmpObj = objEntity.CurrObjVal
                    End If
                    cmd.Parameters.Add(AddParameter("@" & objEntity.GetObjName, tmpObj, objEntity.CurrObjOleDataType()))
                End If
            Loop While (objEntity.MoveNext())
            ' Example: fields Id = 5, Name and Age give UPDATE T Set Name = @Name , Age = @Age
            ' WHERE Id = @Id, with @Id bound last as 5 to match its place in the text.
            ChrQUpdate.Append(" WHERE Id = @Id")
            cmd.Parameters.Add(AddParameter("@Id", Id, OleDbType.BigInt))
            cmd.CommandType = CommandType.Text
            cmd.CommandText = ChrQUpdate.ToString

            ChrQUpdate = Nothing
        Catch ex As Exception
            Result = False
            WEx.DatabaseError = ex.Message
            WEx.Message = "Failed"
        End Try
        Return Result
    End Function

End Class
