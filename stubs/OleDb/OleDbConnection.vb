' Stand-in for the Jet OLE DB provider, which can't be had here: the connection and its
' transaction, over a SQLite file (Mono.Data.Sqlite) named by the Data Source of a Jet
' connection string. The password in the string is not checked.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly Sqlite As SqliteConnection
        Private ReadOnly FilePath As String = ""

        Public Sub New(ByVal connectionString As String)
            For Each part As String In connectionString.Split(";"c)
                Dim pair() As String = part.Split(New Char() {"="c}, 2)
                If pair.Length = 2 AndAlso pair(0).Trim.ToLower = "data source" Then FilePath = pair(1).Trim.Replace("\", "/")
            Next
            Sqlite = New SqliteConnection("Data Source=" & FilePath)
        End Sub

        ''' <summary>Like Jet, a file that does not exist fails to open (SQLite would create it).</summary>
        Public Sub Open()
            If Not IO.File.Exists(FilePath) Then Throw New IO.FileNotFoundException("Could not find file '" & FilePath & "'.")
            Sqlite.Open()
        End Sub

        Public Function BeginTransaction() As OleDbTransaction
            Return New OleDbTransaction(Sqlite.BeginTransaction())
        End Function

        Public Sub Close()
            Sqlite.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Sqlite.Dispose()
        End Sub
    End Class

    Public Class OleDbTransaction
        Friend ReadOnly Sqlite As SqliteTransaction

        Friend Sub New(ByVal transaction As SqliteTransaction)
            Sqlite = transaction
        End Sub

        Public Sub Commit()
            Sqlite.Commit()
        End Sub

        Public Sub Rollback()
            Sqlite.Rollback()
        End Sub
    End Class

End Namespace
