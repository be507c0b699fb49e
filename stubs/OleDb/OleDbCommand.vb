' Stand-in for the Jet OLE DB provider, which can't be had here: the command and its
' parameters. The text runs on SQLite as Jet runs it: parameters bind by position whatever
' their names, ? and @Name alike; @@Identity is the last id inserted on the connection; a
' number run into a keyword (5And) is read as two words.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbCommand
        Public CommandText As String = ""
        Public CommandType As CommandType = CommandType.Text
        Public CommandTimeout As Integer = 30
        Public Connection As OleDbConnection
        Public Transaction As OleDbTransaction
        Public ReadOnly Parameters As New OleDbParameterCollection

        ' String literals are kept as they are; markers and numbers are rewritten elsewhere.
        Private Shared ReadOnly Token As New Regex("'(?:[^']|'')*'|@@Identity|\?|@\w+|\b\d+(?=[A-Za-z_])", RegexOptions.IgnoreCase)

        Friend Function ToSqlite() As SqliteCommand
            Dim position As Integer = 0
            Dim cmd As New SqliteCommand(Token.Replace(CommandText,
                Function(m As Match) As String
                    If m.Value.StartsWith("'") Then Return m.Value
                    If m.Value.ToLower = "@@identity" Then Return "last_insert_rowid()"
                    If Char.IsDigit(m.Value(0)) Then Return m.Value & " "
                    position += 1
                    Return "@p" & position
                End Function), Connection.Sqlite)
            For i As Integer = 0 To Parameters.Count - 1
                cmd.Parameters.AddWithValue("@p" & (i + 1), Parameters(i).Value)
            Next
            If Transaction IsNot Nothing Then cmd.Transaction = Transaction.Sqlite
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return ToSqlite().ExecuteNonQuery()
        End Function

        Public Function ExecuteScalar() As Object
            Return ToSqlite().ExecuteScalar()
        End Function
    End Class

    ''' <summary>Binds by position: the name and type are not used.</summary>
    Public Class OleDbParameter
        Public Value As Object

        Public Sub New(ByVal name As String, ByVal dataType As OleDbType)
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Inherits Collections.Generic.List(Of OleDbParameter)

        Public Shadows Function Add(ByVal parameter As OleDbParameter) As OleDbParameter
            MyBase.Add(parameter)
            Return parameter
        End Function

        Public Function AddWithValue(ByVal name As String, ByVal value As Object) As OleDbParameter
            Return Add(New OleDbParameter(name, OleDbType.Variant) With {.Value = value})
        End Function
    End Class

    Public Class OleDbDataAdapter
        Public SelectCommand As OleDbCommand

        Public Sub New(ByVal command As OleDbCommand)
            SelectCommand = command
        End Sub

        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Return Fill(dataSet, "Table")
        End Function

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return New SqliteDataAdapter(SelectCommand.ToSqlite()).Fill(dataSet, srcTable)
        End Function
    End Class

End Namespace
