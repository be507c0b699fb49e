''' <summary>
''' Saves and reads per-month service head amounts and their attribute rows in one company's Access
''' database, chosen by the company ID given to the constructor. Insert writes each AllHeadsData
''' entity with its paired AllHeadsAttributesData, linking the attribute row to the new head ID. It
''' can then clear IsLatest on matching rows, all in one transaction. Update rewrites head rows the
''' same all-or-nothing way. Both share the webex field, whose final Message alone decides commit or
''' rollback. The readers turn the comma month list into an IN list through ToIdList.
''' </summary>
Public Class St3_Services_DALC
    Implements IDisposable
    ''' <summary>
    ''' Set by Insert and Update before any helper runs. InsertTable also reports a zero new ID
    ''' through it.
    ''' </summary>
    Dim webex As BrasatiaException.BrasatiaException
    Dim mdl_dbname As String
    Public Sub New(ByVal CompID As Integer)
        ConClass.CreateAccessConnection(DatabaseSetup.DBPath, "admin", DatabaseSetup.DBCompPwd, DatabaseSetup.DBComp & CompID & ".mdb")
        mdl_dbname = DatabaseSetup.DBComp & CompID & ".mdb"
    End Sub
    ''' <summary>
    ''' Keeps only the trimmed integer parts, so "10, 11 ,x,12" becomes "10,11,12". A Nothing Period
    ''' gives an empty string.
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
    ''' Returns True only when every head row is written, along with each attribute row whose
    ''' HeadAttributesID is above 0. When UpdateSetNLatest is set, the IsLatest update must also
    ''' touch at least one row. An empty head list leaves Message Failed and rolls back.
    ''' </summary>
    Public Function Insert(ByVal ApplicableServicesID As Integer, ByVal ServiceType As Integer, ByVal Period As String, ByVal UpdateSetNLatest As Boolean, ByVal ReviseId As Integer, ByVal ReviseSr As Integer, ByVal alist_AllheadsData As ArrayList, ByVal alist_HeadsAttributesData As ArrayList, ByRef Webtexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim con As ConClass = New ConClass(mdl_dbname)
        Dim objAllHeadsData As Entity.AllHeadsData
        Dim objAllHeadsAttributesData As Entity.AllHeadsAttributesData
        Dim ReturnValue As Boolean = True
        Dim I As Integer = 0
        Dim NewInsertedID As Integer
        Try
            webex = Webtexeption
            webex.Message = "Failed"
            If con.Open() Then
                If con.BeginTransaction() Then
                    For Each objAllHeadsData In alist_AllheadsData
                        ' The two lists are paired by position, so the attributes list needs at
                        ' least as many items as the heads list.
                        objAllHeadsAttributesData = alist_HeadsAttributesData.Item(I) 'aSSIGNING aLLHEADSaTTTRIBUTESdATA wITH IDEX OF aLLHeadsData
                        NewInsertedID = InsertTable(objAllHeadsData, con, "AllHeadsData")
                        If NewInsertedID > 0 Then
                            If objAllHeadsAttributesData.HeadAttributesID > 0 Then
                                ' The attribute row is inserted after its head row so it can carry
                                ' the head row's new ID.
                                objAllHeadsAttributesData.AllHeadsDataID = NewInsertedID
                                If InsertTable1(objAllHeadsAttributesData, con, "AllHeadsAttributesData") > 0 Then
                                    webex.Message = "Success"
                                Else
                                    webex.Message = "Failed"
                                End If
                            Else
                                ' A head without attributes counts as written on its own.
                                webex.Message = "Success"
                            End If
                        Else
                            webex.Message = "Failed"
                        End If
                        ' Stopping at the first failure keeps Failed as the Message that reaches
                        ' Finally. Without it, a later success would overwrite it and commit a
                        ' partial batch.
                        If webex.Message = "Failed" Then
                            Exit For
                        End If
                        I = I + 1
                    Next
                End If
            End If
            ' Runs on the same transaction after the loop, setting IsLatest to 0 on rows for these
            ' months, this revision, service and type. If it matches no rows, the inserts roll
            ' back too.
            If UpdateSetNLatest = True Then
                If webex.Message = "Success" Then
                    Dim cmd As OleDb.OleDbCommand
                    Dim IsLatest As Integer = 0
                    cmd = New OleDb.OleDbCommand
                    cmd.CommandType = CommandType.Text
                    cmd.CommandText = "Update AllHeadsData Set IsLatest = @IsLatest Where MonthId in ( " & ToIdList(Period) & " ) And RevisedId = @ReviseID and RevisedSr = @ReviseSr And ApplicableServicesID = @ApplicableServicesID And ServiceType = @ServiceType"
                    ' OleDb binds parameters by position, not by name, so these five Add calls
                    ' must stay in the order their placeholders appear in the SQL.
                    cmd.Parameters.Add(DatabaseSetup.AddParameter("@IsLatest", IsLatest, OleDb.OleDbType.Integer))
                    cmd.Parameters.Add(DatabaseSetup.AddParameter("@ReviseID", ReviseId, OleDb.OleDbType.Integer))
                    cmd.Parameters.Add(DatabaseSetup.AddParameter("@RevisedSr", ReviseSr, OleDb.OleDbType.Integer))
                    cmd.Parameters.Add(DatabaseSetup.AddParameter("@ApplicableServicesID", ApplicableServicesID, OleDb.OleDbType.Integer))
                    cmd.Parameters.Add(DatabaseSetup.AddParameter("@ServiceType", ServiceType, OleDb.OleDbType.Integer))
                    If con.ExecuteNonQuery(cmd) = 0 Then
                        webex.Message = "Failed"
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception rolls everything back and leaves its text in DatabaseError for the
            ' caller.
            webex.Message = "Failed"
            webex.DatabaseError = ex.Message
        Finally
            If webex.Message = "Success" Then
                con.Commit()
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
    ''' Returns the new row's ID read by GetNewInsertedID on the same connection. It returns 0 when
    ''' no insert query is built, no row is written or the lookup gives 0; only the last case writes
    ''' to webex.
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
    ''' Returns the number of rows written, or 0 when no insert query is built. It neither looks up
    ''' an ID nor touches webex.
    ''' </summary>
    Private Function InsertTable1(ByVal objEntity As Entity.Entity_BaseClass, ByRef con As ConClass, ByVal TableName As String) As Integer
        Dim cmd As New OleDb.OleDbCommand
        Dim RowsInserted As Integer
        If DatabaseSetup.GetInsertQuery(objEntity, cmd, TableName) = True Then
            RowsInserted = con.ExecuteNonQuery(cmd)
        End If
        cmd = Nothing
        Return RowsInserted
    End Function
    ''' <summary>
    ''' Every item must update at least one row or the whole batch rolls back, as does an empty
    ''' list.
    ''' </summary>
    Public Function Update(ByVal alist_AllheadsData As ArrayList, ByRef Webtexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim con As ConClass = New ConClass(mdl_dbname)
        Dim cmd As OleDb.OleDbCommand
        Dim objAllHeadsData As Entity.AllHeadsData
        Dim ReturnValue As Boolean = True
        Try
            webex = Webtexeption
            webex.Message = "Failed"
            If con.Open() Then
                If con.BeginTransaction() Then
                    For Each objAllHeadsData In alist_AllheadsData
                        cmd = New OleDb.OleDbCommand
                        ' An update query that cannot be built counts as a failure and ends the
                        ' loop, the same as an update that changes no rows.
                        If DatabaseSetup.GetUpdateQuery(objAllHeadsData, cmd, "AllHeadsData") = True Then
                            If con.ExecuteNonQuery(cmd) > 0 Then 'Successfully Updated
                                webex.Message = "Success"
                            Else
                                webex.Message = "Failed"
                            End If
                        Else
                            webex.Message = "Failed"
                        End If
                        If webex.Message = "Failed" Then
                            Exit For
                        End If
                    Next objAllHeadsData
                End If
            End If
        Catch ex As Exception
            webex.Message = "Failed"
            webex.DatabaseError = ex.Message
        Finally
            If webex.Message = "Success" Then
                con.Commit()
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
    ''' Reads the undeleted head rows for one service, type and revision pair. For example, Period
    ''' "4,5,6" with ReviseID 0 and ReviseSr 0 reads months 4, 5 and 6 at revision 0/0. An exception
    ''' leaves the empty DataSet.
    ''' </summary>
    Public Function GetData(ByVal ApplicableServicesID As Integer, ByVal ServiceType As Integer, ByVal Period As String, ByVal ReviseID As Integer, ByVal ReviseSr As Integer) As DataSet
        Dim ds As New DataSet
        Dim sql As New ArrayList
        Dim tablename As New ArrayList
        Dim con As ConClass = New ConClass(mdl_dbname)
        Dim cmd As OleDb.OleDbCommand
        Try
            If con.Open() Then
                cmd = New OleDb.OleDbCommand
                sql.Add("Select ID , AllHeadsID,Amount , MonthId  From AllHeadsData Where MonthId in ( " & ToIdList(Period) & " ) And  delFlag = 0 And ApplicableServicesID = " & ApplicableServicesID & " And ServiceType = " & ServiceType & " And RevisedId = " & ReviseID & " And RevisedSr = " & ReviseSr)
                tablename.Add("AllHeadsData")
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
    ''' <summary>
    ''' Lists every revision of head 47 for the given months and service, with no filter on
    ''' RevisedId, RevisedSr or IsLatest. The caller can compare ReturnType, revision numbers and
    ''' the latest flag across rows.
    ''' </summary>
    Public Function GetRevisedInfo(ByVal ApplicableServicesID As Integer, ByVal ServiceType As Integer, ByVal Period As String) As DataSet
        Dim ds As New DataSet
        Dim sql As New ArrayList
        Dim tablename As New ArrayList
        Dim con As ConClass = New ConClass(mdl_dbname)
        Dim cmd As OleDb.OleDbCommand
        Try
            If con.Open() Then
                cmd = New OleDb.OleDbCommand
                sql.Add("Select ID , MonthId ,ReturnType ,RevisedId ,RevisedSr,IsLatest ,AllHeadsID From AllHeadsData Where AllHeadsID = 47 And MonthId in ( " & ToIdList(Period) & " ) And delFlag = 0 And ApplicableServicesID = " & ApplicableServicesID & " And ServiceType = " & ServiceType)
                tablename.Add("AllHeadsData")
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
        ' Nothing is held between calls, so Dispose only records that it ran.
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
