' Reads and writes revision records in one company's Access database, whose file name is built
' from the company ID given to the constructor. Each public method creates its own ConClass on
' that file name, runs its SQL and closes the connection in Finally, so no connection outlives a
' call. InsertRevise is the only writer. It stores the caller's exception object in webex before
' InsertTable runs, and the final Message value decides commit or rollback. The readers swallow
' exceptions and return what they have built, an empty DataSet or a zero count.
Imports System.Data.OleDb

Public Class St3_Revise_DALC
    Implements IDisposable
    ''' <summary>
    ''' Assigned only inside InsertRevise, and InsertTable writes into it, so InsertTable must not
    ''' run before that assignment.
    ''' </summary>
    Dim webex As BrasatiaException.BrasatiaException
    ''' <summary>
    ''' Company database file name: CompID 7 gives DBComp &amp; "7.mdb". Every method passes it to a
    ''' new ConClass.
    ''' </summary>
    Dim mdl_dbname As String
    Public Sub New(ByVal CompID As Integer)
        ConClass.CreateAccessConnection(DatabaseSetup.DBPath, "admin", DatabaseSetup.DBCompPwd, DatabaseSetup.DBComp & CompID & ".mdb")
        mdl_dbname = DatabaseSetup.DBComp & CompID & ".mdb"
    End Sub
    ''' <summary>
    ''' Returns the new row's ID from GetNewInsertedID on the same connection. It returns 0 when no
    ''' insert query is built, no row is written or the lookup gives 0; only the last case writes
    ''' DatabaseError and Failed into webex.
    ''' </summary>
    Private Function InsertTable(ByVal objEntity As Entity.Entity_BaseClass, ByRef con As ConClass, ByVal TableName As String) As Integer
        Dim cmd As New OleDb.OleDbCommand
        Dim lastInsertedID As Integer = 0
        If DatabaseSetup.GetInsertQuery(objEntity, cmd, TableName) = True Then
            If con.ExecuteNonQuery(cmd) > 0 Then
                lastInsertedID = DatabaseSetup.GetNewInsertedID(con, TableName)
                If lastInsertedID = 0 Then
                    webex.DatabaseError = "Invalid Inserted ID of " + TableName
                    webex.Message = "Failed"
                End If
            End If
        End If
        cmd = Nothing
        Return lastInsertedID
    End Function
    ''' <summary>
    ''' Keeps only the trimmed parts that parse as integers, so " 04, 5,x" becomes "4,5". A Nothing
    ''' or empty Period gives an empty string.
    ''' </summary>
    Private Shared Function ToIdList(ByVal Period As String) As String
        Dim ids As New List(Of String)
        If Period IsNot Nothing Then
            For Each part As String In Period.Split(","c)
                Dim value As Integer
                If Integer.TryParse(part.Trim(), value) Then ids.Add(value.ToString())
            Next
        End If
        Return String.Join(",", ids)
    End Function
    ''' <summary>
    ''' Fills one DataSet with two tables: Revice_Information matched by the half-year code from
    ''' MonthPeriod, and the original, latest, unrevised AllServiceData rows for the numeric months.
    ''' For "4,5,6,7,8,9" the queries use MonthId = 'H1' and MonthId in (4,5,6,7,8,9).
    ''' </summary>
    Public Function CheckDataForRevice(ByVal AssesseeForFyearID As Integer, ByVal Period As String) As DataSet

        Dim con As ConClass = New ConClass(mdl_dbname)
        Dim cmd As OleDb.OleDbCommand
        Dim ds As New DataSet
        Dim sql As New ArrayList
        Dim tablename As New ArrayList

        Try
            If con.Open() Then
                cmd = New OleDb.OleDbCommand
                sql.Add("Select ID , ReviceReciptNo , SubmitDate ,AssesseeForFyearID, MonthId , ReviceSrNo  From Revice_Information Where MonthId = '" & MonthPeriod(Period) & "'  And delFlag = 0 And AssesseeForFyearID = " & AssesseeForFyearID)
                tablename.Add("Revice_Information")

                sql.Add("Select ID , AllHeadsID , Amount , MonthId  From AllServiceData Where MonthId in ( " & ToIdList(Period) & " ) And delFlag = 0 And AssesseeForFyearID = " & AssesseeForFyearID & " and ReturnType='o' and RevisedId=0 and RevisedSr=0 and IsLatest=1 ")
                tablename.Add("AllServiceData")
                cmd.CommandType = CommandType.Text
                ' The sql and tablename lists are filled in the same order, which pairs each query
                ' with its table name.
                ds = con.GetDataSet(cmd, sql, tablename)
            End If
        Catch ex As Exception

        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        ' After an exception or a failed Open, this is still the empty DataSet from the
        ' declaration.
        Return ds
    End Function
    ''' <summary>
    ''' Only the two exact strings map: "4,5,6,7,8,9" gives "H1" and "10,11,12,1,2,3" gives "H2".
    ''' Any other text, including added spaces or another order, falls through and returns Nothing.
    ''' </summary>
    Public Function MonthPeriod(ByVal Period As String) As String
        If Period = "4,5,6,7,8,9" Then
            Return "H1"
        ElseIf Period = "10,11,12,1,2,3" Then
            Return "H2"
        End If
    End Function
    ''' <summary>
    ''' Inserts only the first entity in the list, inside a transaction. Message becomes Success
    ''' only when InsertTable returns a positive ID.
    ''' </summary>
    Public Function InsertRevise(ByVal alist_revise As ArrayList, ByRef webexeption As BrasatiaException.BrasatiaException) As Boolean

        Dim con As ConClass = New ConClass(mdl_dbname)
        Dim objRevise As Entity.Revice_Information
        Dim ReturnValue As Boolean = False
        Dim lastInsertedID As Integer
        Try
            webex = webexeption
            webex.Message = "Failed"
            If con.Open() Then
                If con.BeginTransaction() Then
                    objRevise = alist_revise(0)
                    lastInsertedID = InsertTable(objRevise, con, "Revice_Information")
                    If lastInsertedID > 0 Then
                        webex.Message = "Success"
                    End If
                End If
            End If
        Catch ex As Exception

        Finally
            ' A swallowed exception, a failed Open or BeginTransaction, or an ID of 0 all leave
            ' Message Failed, which means rollback and False.
            If webex.Message = "Success" Then
                con.Commit()
                ReturnValue = True
            Else
                con.RollBack()
                ReturnValue = False
            End If

            con.Close()
            con = Nothing
        End Try
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Counts Assessment_MEMORANDUM rows for one assessee, return type and revision, with Period
    ''' matched against FlagC1. A Nothing ReturnType or Period is sent as an empty string, and an
    ''' exception or failed Open returns 0.
    ''' </summary>
    Public Function CheckRecordExist(ByVal AssesseeForFyearID As Integer, ByVal ReturnType As String, ByVal RevisedID As Integer, ByVal RevisedSr As Integer, ByVal Period As String) As Integer

        Dim cmd As OleDbCommand
        Dim count As Integer = 0

        Dim con As ConClass = New ConClass(mdl_dbname)
        Try
            If con.Open() Then
                cmd = New OleDbCommand
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "Select count(ID) From Assessment_MEMORANDUM Where AssesseeForFyearID = " & AssesseeForFyearID & " And ReturnType = @ReturnType And RevisedID = " & RevisedID & " And RevisedSr = " & RevisedSr & " And FlagC1 = @Period"
                ' OleDb binds parameters by position, so these Add calls must follow the
                ' placeholder order in the SQL: ReturnType, then Period.
                cmd.Parameters.Add(DatabaseSetup.AddParameter("@ReturnType", If(ReturnType, String.Empty), OleDbType.VarChar))
                cmd.Parameters.Add(DatabaseSetup.AddParameter("@Period", If(Period, String.Empty), OleDbType.VarChar))
                count = UtilModule.DBNullConvert(con.ExecuteScalar(cmd), "I")
            End If
        Catch ex As Exception

        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return count
    End Function
    ''' <summary>
    ''' Quotes in Period are doubled so the value stays one SQL literal: "H'1" is sent as 'H''1'.
    ''' </summary>
    Public Function GetdataRevised(ByVal AssesseeForFyearID As Integer, ByVal RevisedID As Integer, ByVal Period As String) As DataSet
        Dim ds As New DataSet
        Dim sql As New ArrayList
        Dim tablename As New ArrayList
        Dim con As ConClass = New ConClass(mdl_dbname)
        Dim cmd As OleDb.OleDbCommand
        Try

            If con.Open() Then
                cmd = New OleDb.OleDbCommand
                sql.Add("Select ID ,RevisedID ,RevisedSr From Assessment_MEMORANDUM Where AssesseeForFyearID = " & AssesseeForFyearID & " And RevisedID = " & RevisedID & " And FlagC1 = '" & Replace(Period, "'", "''") & "'")
                tablename.Add("Assessment_MEMORANDUM")
                cmd.CommandType = CommandType.Text
                ds = con.GetDataSet(cmd, sql, tablename)
            End If
        Catch ex As Exception
        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return ds
    End Function

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Nothing is held between calls, so Dispose only sets this flag.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region
End Class
