' Wraps one OleDb connection per instance, found by database name in a shared table of connection
' strings. The shared Create methods fill that table after a test open. A caller registers a
' database once, constructs an instance with that name, calls Open, optionally BeginTransaction,
' runs commands, then calls Commit or RollBack and Close. Commands are bound to the open
' connection, and also to the transaction while one is active. The instance methods catch database
' errors, return False, zero or an empty DataSet, and pass the message to setDataBaseErrorMessage.
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb

Public Class ConClass

	''' <summary>
	''' Replaced by each successful Open and used by every command these methods run; it is valid
	''' only while IsOpen is True.
	''' </summary>
	Private CurrentCon As OleDbConnection

	''' <summary>
	''' Transaction created by BeginTransaction; it is attached to each command while the
	''' Transaction flag is set.
	''' </summary>
	Private TR As OleDbTransaction
#Region "****  Start Declaration of local Variables *****"
	''' <summary>
	''' Connection string found for the database name at construction; it is empty when that name
	''' was not registered.
	''' </summary>
	Private localcon As String = ""
	''' <summary>
	''' Command timeout in seconds for ExecuteNonQuery and ExecuteScalar, 120 unless CommandTimeOut
	''' sets it; GetDataSet uses its own fixed value instead.
	''' </summary>
	Private TimeOut As Integer = 120

	Private Transaction As Boolean = False

	Dim ConnectionExist As Boolean = False

	Dim IsOpen As Boolean = False
#End Region

#Region "***** Start Decalration of Global Variables *****"
	''' <summary>
	''' Shared by all instances: the keys are database names in upper case and the values are
	''' connection strings that opened once when they were added.
	''' </summary>
	Private Shared HS_glbCon As New Hashtable()
#End Region

	'To Identify weather Connection is Present
	Public ReadOnly Property IsConnectionExist() As Boolean
		Get
			Return Me.ConnectionExist
		End Get
	End Property

	'To Indentify Transaction is Started or not
	Public ReadOnly Property TransactionStarted() As Boolean
		Get
			Return Me.Transaction
		End Get
	End Property

	'To Identify Connection is Opened or not
	Public ReadOnly Property ConOpened() As Boolean
		Get
			Return Me.IsOpen
		End Get
	End Property

	Public WriteOnly Property CommandTimeOut() As Integer
		Set(ByVal value As Integer)
			Me.TimeOut = value
		End Set
	End Property

	Public Sub New(ByVal DatabaseName As String)
		Try
               localcon = getConnection(DatabaseName)
			' A string shorter than 10 characters counts as no connection, as does the empty
			' string that getConnection returns for an unregistered name.
			If localcon Is Nothing Or localcon.Length < 10 Then
				ConnectionExist = False
			Else
				ConnectionExist = True
			End If
		Catch ex As Exception
			ConnectionExist = False
               setDataBaseErrorMessage(ex.Message)
		End Try
	End Sub

	'Opens the Connection if Exist
	Public Function Open() As Boolean
		Dim Result As Boolean = False
		' With no registered string nothing is opened and False is returned. Each successful
		' call puts a new connection object in CurrentCon, after closing one still open.
		If ConOpened Then Close()
		If localcon.Length > 0 Then
			Try
				CurrentCon = New OleDbConnection(localcon)
				CurrentCon.Open()
				Result = True
			Catch ex As Exception
                   setDataBaseErrorMessage(ex.Message)
			End Try
		End If
		IsOpen = Result
		Return Result
	End Function

	'For Begin Transaction
	Public Function BeginTransaction() As Boolean
		Dim Result As Boolean = False
		Try
			If ConOpened Then

				' Needs a successful Open first; otherwise no transaction is begun and False is
				' returned.
				TR = CurrentCon.BeginTransaction()
				Result = True
			Else
				Result = False
			End If
		Catch ex As Exception
               setDataBaseErrorMessage(ex.Message)
		End Try
		Transaction = Result
		Return Result
	End Function

	'Commits the already done transaction in this connection
	Public Function Commit() As Boolean
		Dim Result As Boolean = False
		Try
			If ConOpened Then
				' Without an active transaction Result stays False, so False can also mean there
				' was nothing to commit.
				If TransactionStarted Then
					Try
						' If the commit throws, the Transaction flag stays set, so later commands
						' still get TR attached.
						TR.Commit()
						Transaction = False
						Result = True
					Catch ex As Exception
                           setDataBaseErrorMessage(ex.Message)
					End Try
				End If
			Else
				Result = False
			End If
		Catch ex As Exception
               setDataBaseErrorMessage(ex.Message)
		End Try
		Return Result
	End Function

	'Rollback the transaction if error occurs
	Public Function RollBack() As Boolean
		Dim Result As Boolean = False
		Try
			If ConOpened Then
				If TransactionStarted Then
					Try
						TR.Rollback()
						Transaction = False
						Result = True
					Catch ex As Exception
                           setDataBaseErrorMessage(ex.Message)
					End Try
				End If
			Else
				Result = False
			End If
		Catch ex As Exception
               setDataBaseErrorMessage(ex.Message)
		End Try
		Return Result
	End Function

	'For Closing the Connection
	Public Function Close() As Boolean
		Dim Result As Boolean = False

		' Returns False if Open never succeeded. Closing ends any transaction on the connection.
		If ConOpened Then
			Try
				CurrentCon.Close()
				CurrentCon.Dispose()
				Result = True
				IsOpen = False
				Transaction = False
			Catch ex As Exception
                   setDataBaseErrorMessage(ex.Message)
			End Try
		End If

		Return Result
	End Function

	'For Creating the SQL Connection in the Applications
	Public Shared Function CreateSQLConnection(ByVal DataSource As String, ByVal UserName As String, ByVal Password As String, ByVal ServerName As String) As Boolean
		Dim LOCON As String = ""
		' Builds the SQL Server string with the SQLOLEDB provider and a pool limit of 20, then
		' registers it under DataSource; callers later pass that name to New.
		LOCON = "Provider=SQLOLEDB;Server=" + ServerName & ";Database=" & DataSource & ";User ID=" & UserName & ";Password=" & Password & "; Max Pool Size = 20 "
		Return SetGlobalConnection(LOCON, DataSource)

	End Function

	'For Creating the Access Connections 
	Public Shared Function CreateAccessConnection(ByVal Path As String, ByVal UserName As String, ByVal Password As String, ByVal DatabaseName As String) As Boolean

		Dim LOCON As String = ""
		LOCON = "Provider = Microsoft.Jet.OLEDB.4.0; Data Source =" & Path & "\" & DatabaseName & ";User ID=" & UserName & ";Jet OLEDB:Database Password=" & Password & "; "
		' When the name is already registered, the new string is test-opened outside any Try, so a
		' bad path or password throws to the caller. The whole shared table is then cleared,
		' dropping every registered database, and only this one is added again below.
		If IFConnectionExist(DatabaseName) Then
			Dim lCon As New OleDbConnection(LOCON)
			lCon.Open()
			lCon.Close()
			HS_glbCon.Clear()
		End If
		Return SetGlobalConnection(LOCON, DatabaseName)
	End Function

	'For setting the Connection into the Hash Table
	Private Shared Function SetGlobalConnection(ByVal conString As String, ByVal DatabaseName As String) As Boolean
		Dim Success As Boolean = False
		Try
			' An existing name is left unchanged and still reports success. A new string is kept
			' only after it opens and closes without error, and a failure returns False without
			' recording a message.
			If Not IFConnectionExist(DatabaseName) Then
				Dim newCon As OleDbConnection = New OleDbConnection(conString)
				newCon.Open()
				newCon.Close()
				HS_glbCon.Add(DatabaseName.ToUpper(), conString)
			End If
			Success = True
		Catch ex As Exception
			Success = False
		End Try
		Return Success
	End Function

	'For getting the Connection Always
	Private Function getConnection(ByVal DatabaseName As String) As String
		' Linear, case-insensitive scan: a name registered as Comp is found by comp or COMP.
		Dim catIen As IDictionaryEnumerator = HS_glbCon.GetEnumerator()
		While (catIen.MoveNext())
			If (catIen.Key.ToString().ToUpper() = DatabaseName.ToUpper()) Then
				Return DirectCast(catIen.Value, String)
			End If
		End While
		Return ""
	End Function

	'Function For idetifiying the Connection is already Exist or not
	Private Shared Function IFConnectionExist(ByVal DatabaseName As String) As Boolean
		Dim catIen As IDictionaryEnumerator = HS_glbCon.GetEnumerator()
		While (catIen.MoveNext())
			If (catIen.Key.ToString().ToUpper() = DatabaseName.ToUpper()) Then
				Return True
			End If
		End While
		Return False
	End Function

	Public Function GetDataSet(ByVal Command As OleDbCommand) As DataSet
		Dim DBDataSet As New DataSet()
		Dim DbAdapter As OleDbDataAdapter
		If ConOpened Then
			Try
				DbAdapter = Nothing
				' Fills run with a fixed 102-second timeout, so the CommandTimeOut value does not
				' apply here. With the connection closed, an empty DataSet is returned.
				Command.CommandTimeout = 102
				Command.Connection = CurrentCon
				If TransactionStarted Then Command.Transaction = TR
				DbAdapter = New OleDbDataAdapter(Command)
				DbAdapter.Fill(DBDataSet)
			Catch ex As Exception
                   setDataBaseErrorMessage(ex.Message)
			End Try
		End If
		Return DBDataSet
	End Function

       Public Function GetDataSet(ByVal Command As OleDbCommand, ByVal Querylist As ArrayList, ByVal QueryTableName As ArrayList) As DataSet

           Dim DBDataSet As New DataSet()
           Dim DbAdapter As OleDbDataAdapter

           If ConOpened Then
               Try
                   DbAdapter = Nothing
                   Command.CommandTimeout = 102
                   Command.Connection = CurrentCon
                   If TransactionStarted Then Command.Transaction = TR
                   DbAdapter = New OleDbDataAdapter(Command)
                   'Indicates the data adapter to fill tables as a Query table in the given dataset
                   Dim lQ_Cnt As Short
                   ' Querylist and QueryTableName are paired by index, so query i fills the table
                   ' named at index i. The adapter's SelectCommand is the passed Command, so its
                   ' CommandText is overwritten on each pass and ends as the last query. An error
                   ' stops the loop but keeps the tables already filled.
                   For lQ_Cnt = 0 To Querylist.Count - 1
                       DbAdapter.SelectCommand.CommandText = Querylist(lQ_Cnt)
                       DbAdapter.Fill(DBDataSet, QueryTableName(lQ_Cnt))
                   Next lQ_Cnt
               Catch ex As Exception
                   setDataBaseErrorMessage(ex.Message)
               End Try
           End If
           Return DBDataSet
       End Function

       'For Executing the given Query like Insert,Update,Delete
	Public Function ExecuteNonQuery(ByVal Command As OleDbCommand) As Integer
		Dim Result As Integer = 0
		Try
			Command.CommandTimeout = Me.TimeOut
			Command.Connection = CurrentCon
			If TransactionStarted Then Command.Transaction = TR
			' Returns 0 on failure, which is the same value as a statement that affected no rows.
			Result = Command.ExecuteNonQuery()
		Catch ex As Exception
               setDataBaseErrorMessage(ex.Message)
		End Try
		Return Result
	End Function

	'For Executing the Given Quary and Returns Last value
	Public Function ExecuteScalar(ByVal Command As OleDbCommand) As Object
		' On failure this new Object is returned, not Nothing. On success the result is the first
		' column of the first row, which may be Nothing or DBNull.
		Dim Result As Object = New Object()
		Try
			Command.CommandTimeout = TimeOut
			Command.Connection = CurrentCon
			If TransactionStarted Then Command.Transaction = TR
			Result = Command.ExecuteScalar()
		Catch ex As Exception
               setDataBaseErrorMessage(ex.Message)
		End Try
		Return Result
	End Function

       ''' <summary>
       ''' Every caught database error ends here and is written to the DatabaseError property of the
       ''' object that getObject returns.
       ''' </summary>
       Private Sub setDataBaseErrorMessage(ByVal errMsg As String)
           Dim wex As BrasatiaException.BrasatiaException = BrasatiaException.BrasatiaException.getObject
           wex.DatabaseError = errMsg
       End Sub
End Class
