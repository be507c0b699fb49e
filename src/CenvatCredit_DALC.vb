''' <summary>
''' Stores cenvat credit entries in a per-company Access database. Each entry is a
''' CenvatCredit_BillDetail row linked to a PartyMaster row, a BillMaster row and three
''' AllServiceData rows. Insert saves a list of entries in one transaction: it writes the five
''' linked rows through InsertTable, which inserts or updates depending on the id it is given, and
''' then writes the detail row carrying their keys. GetDataCenvat reads entries back joined to those
''' rows for one AssesseeForFyearID, entry type and set of month ids normalised by GetMonthIdList.
''' deleteCenvat removes an entry and its linked rows in one transaction. Commit or rollback is
''' decided in Finally from webex.Message, and InsertTable writes to the same webex field, so Insert
''' sets that field before the loop.
''' </summary>
Public Class CenvatCredit_DALC
    Implements IDisposable
    Private webex As BrasatiaException.BrasatiaException
    Private mdl_dbname As String
    ''' <summary>
    ''' For CompID 3 the file name is DatabaseSetup.DBComp followed by "3.mdb", kept in mdl_dbname
    ''' for every later ConClass.
    ''' </summary>
    Public Sub New(ByVal CompID As Integer)
        ConClass.CreateAccessConnection(DatabaseSetup.DBPath, "admin", _
                                        DatabaseSetup.DBCompPwd, DatabaseSetup.DBComp & CompID & ".mdb")
        mdl_dbname = DatabaseSetup.DBComp & CompID & ".mdb"
    End Sub
    ''' <summary>
    ''' All entries in the list go through one transaction, so a failure in any entry also undoes
    ''' the entries before it. Message starts at "Failed", so an empty list runs no insert and rolls
    ''' back.
    ''' </summary>
    Public Function Insert(ByVal alist_CenvatCredit As ArrayList, ByRef _
                      Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim mdl_Con As New ConClass(mdl_dbname)
        Dim status As Boolean = True
        Dim mdl_CenvatCredit As Entity.CenvatCredit_BillDetailS
        Dim Partyid As Integer
        Dim InvoiceId As Integer
        Dim ExciseduID As Integer
        Dim PEducessID As Integer
        Dim HSEducessID As Integer
        Try
            webex = Webexeption
            webex.Message = "Failed"

            If mdl_Con.Open() Then
                If mdl_Con.BeginTransaction Then

                    ' Each element is cast to CenvatCredit_BillDetailS as the loop reads it, so an
                    ' element of another type throws here and ends in the Catch.
                    For Each mdl_CenvatCredit In alist_CenvatCredit
                        ' An entry counts as failed until its detail row is saved.
                        webex.Message = "Failed"

                        ' Child rows go first so their ids exist before the detail row that points
                        ' at them. A zero id stops this entry at that step, and the batch with it.
                        Partyid = InsertTable(mdl_CenvatCredit.PartyMaster.Id, mdl_CenvatCredit.PartyMaster, mdl_Con, "PartyMaster")
                        ' Because InsertTable updates when the id is non-zero, saving an entry
                        ' whose linked rows already exist rewrites them and returns the same ids
                        ' instead of adding new rows.
                        If Partyid > 0 Then
                            InvoiceId = InsertTable(mdl_CenvatCredit.InvoiceBillId.Id, mdl_CenvatCredit.InvoiceBillId, mdl_Con, "BillMaster")
                            If InvoiceId > 0 Then
                                ' The three amounts all go to AllServiceData as separate rows,
                                ' each with its own id. They are told apart afterwards only by
                                ' which detail column holds that id.
                                ExciseduID = InsertTable(mdl_CenvatCredit.ExcisedutyID.ID, mdl_CenvatCredit.ExcisedutyID, mdl_Con, "AllServiceData")
                                If ExciseduID > 0 Then
                                    PEducessID = InsertTable(mdl_CenvatCredit.PEducessId.ID, mdl_CenvatCredit.PEducessId, mdl_Con, "AllServiceData")

                                    If PEducessID > 0 Then
                                        HSEducessID = InsertTable(mdl_CenvatCredit.HSEduCessId.ID, mdl_CenvatCredit.HSEduCessId, mdl_Con, "AllServiceData")

                                        If HSEducessID > 0 Then
                                            ' The ids just obtained are copied onto the detail
                                            ' entity, so a new entry's detail row points at the
                                            ' rows inserted above.
                                            mdl_CenvatCredit.CenvatCredit_BillDetail.PartyMasterId = Partyid
                                            mdl_CenvatCredit.CenvatCredit_BillDetail.InvoiceBillId = InvoiceId
                                            mdl_CenvatCredit.CenvatCredit_BillDetail.ExcisedutyID = ExciseduID
                                            mdl_CenvatCredit.CenvatCredit_BillDetail.PEducessId = PEducessID
                                            mdl_CenvatCredit.CenvatCredit_BillDetail.HSEduCessId = HSEducessID
                                            If InsertTable(mdl_CenvatCredit.CenvatCredit_BillDetail.Id, mdl_CenvatCredit.CenvatCredit_BillDetail, _
                         mdl_Con, "CenvatCredit_BillDetail") = 0 Then
                                                webex.Message = "Failed"
                                            Else
                                                webex.Message = "Success"
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' A step can return 0 without touching Message, such as an insert that
                        ' added no row. In that case the "Failed" set at the start of this entry
                        ' is still there, so the loop stops here and later entries are never
                        ' tried.
                        If webex.Message = "Failed" Then Exit For
                    Next

                End If
            End If
        Catch ex As Exception
            ' Forcing "Failed" matters when the exception comes after an earlier entry set
            ' "Success", for example a second element of the wrong type failing its cast; without
            ' it the Finally would commit entry one alone. The exception text is kept on
            ' DatabaseError.
            webex.Message = "Failed"
            webex.DatabaseError = ex.Message
        Finally

            If webex.Message = "Success" Then
                mdl_Con.Commit()
            Else
                mdl_Con.RollBack()
                status = False
            End If
            mdl_Con.Close()
            mdl_Con = Nothing
        End Try

        Return status
    End Function
    ''' <summary>
    ''' Id 0 inserts and returns the new key; any other id updates that row and returns the same id.
    ''' When no row matched, for example Id 12 with no such row, it returns 0 and sets Message to
    ''' "Failed", so callers' &gt;0 checks stop there; it also returns 0 when no query is built.
    ''' </summary>
    Private Function InsertTable(ByVal mdl_ID As Integer, ByVal objEntity As Entity.Entity_BaseClass, _
                               ByRef con As ConClass, ByVal TableName As String) As Integer

        Dim cmd As New OleDb.OleDbCommand

        ' mdl_ID is passed ByVal, so reassigning it here never changes the caller's entity; it
        ' serves as the branch selector and as the return value. Exceptions are not caught here
        ' and reach the caller's Catch.
        Select Case mdl_ID
            Case 0
                If GetInsertQuery(objEntity, cmd, TableName) Then


                    If con.ExecuteNonQuery(cmd) > 0 Then
                        ' The key is read right after the insert, on the same connection and
                        ' transaction, before the next step inserts anything.
                        mdl_ID = GetNewInsertedID(con, TableName)
                        If mdl_ID = 0 Then
                            webex.DatabaseError = "Invalid Inserted ID of " & TableName
                            webex.Message = "Failed"
                        End If
                    End If
                End If
            Case Else
                ' Which row is changed is left to the query GetUpdateQuery builds from the entity;
                ' mdl_ID only picked this branch.
                If GetUpdateQuery(objEntity, cmd, TableName) Then


                    If con.ExecuteNonQuery(cmd) = 0 Then
                        webex.Message = "Failed"
                        mdl_ID = 0
                    End If

                Else
                    mdl_ID = 0
                End If
        End Select
        cmd = Nothing
        Return mdl_ID
    End Function
    Public Function GetDataCenvat(ByVal AssesseeForFyearID As Integer, ByVal Period As String, ByVal EntryType As Integer) As DataSet
        Dim con As New ConClass(mdl_dbname)
        Dim cmd As OleDb.OleDbCommand
        Dim ds As New DataSet
        Dim mdl_Quarrystring As New ArrayList
        Dim mdl_Tablename As New ArrayList
        Try
            If con.Open() Then
                cmd = New OleDb.OleDbCommand

                ' The three amounts come from AllServiceData joined three times under different
                ' aliases. Those joins are inner, so an entry missing any one of its amount rows
                ' is left out, while party and bill are left joins and may come back null. Access
                ' needs each join nested in parentheses.
                mdl_Quarrystring.Add("SELECT CenvatCredit_BillDetail.Id As CenvatID ,PartyMasterId, PartyMaster.PartyName AS Pname,InvoiceBillId,ExciseRegnNo,CenvatCredit_BillDetail.Amount,ExcisedutyID," & _
                                           "PEducessId,HSEduCessId,Remarks, BillMaster.BillNo as billno, BillMaster.BillDate as BillDate ,AllServiceData.Amount As ExciseAmount ," & _
                                           "AllServiceData_1.Amount as PEduCessAmount ,AllServiceData_2.Amount as HSEduCessAoumt FROM (( ((CenvatCredit_BillDetail INNER JOIN AllServiceData ON " & _
                                           "CenvatCredit_BillDetail.ExcisedutyID = AllServiceData.ID) INNER JOIN AllServiceData AS AllServiceData_1 ON CenvatCredit_BillDetail.PEducessId = AllServiceData_1.ID)" & _
                                           "INNER JOIN AllServiceData AS AllServiceData_2 ON CenvatCredit_BillDetail.HSEduCessId = AllServiceData_2.ID) Left Join PartyMaster On PartyMaster.Id = CenvatCredit_BillDetail.PartyMasterId )Left Join BillMaster On BillMaster.Id = " & _
                                           " CenvatCredit_BillDetail.InvoiceBillId Where CenvatCredit_BillDetail.AssesseeForFyearID = " & AssesseeForFyearID & "And CenvatCredit_BillDetail.EntrytypeID =" & EntryType & " And CenvatCredit_BillDetail.MonthId In (" & GetMonthIdList(Period) & ")")
                mdl_Tablename.Add("CenvateData")
                ' Only the integer ids from GetMonthIdList reach the In list. An empty Period
                ' gives In (), which Access rejects, and the Catch then returns the empty DataSet.
                ds = con.GetDataSet(cmd, mdl_Quarrystring, mdl_Tablename)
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
    ''' Normalises a comma-separated month list: blank parts are skipped, and each other part is
    ''' parsed as an invariant-culture integer and written back, so " 4, ,05,6" becomes "4,5,6". A
    ''' part that is not an integer, or does not fit in one, throws, and GetDataCenvat's Catch then
    ''' returns an empty DataSet.
    ''' </summary>
    Private Function GetMonthIdList(ByVal Period As String) As String
        Dim ids As New System.Collections.Generic.List(Of String)
        For Each part As String In Period.Split(","c)
            If part.Trim().Length = 0 Then Continue For
            ids.Add(Integer.Parse(part.Trim(), Globalization.NumberStyles.Integer, _
                    Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", ids.ToArray())
    End Function
    ''' <summary>
    ''' Hard delete of one entry and its linked rows. Success is set only when all six deletes each
    ''' remove at least one row. A delete that removes nothing ends the chain before that, and the
    ''' Finally rolls everything back.
    ''' </summary>
    Public Function deleteCenvat(ByVal Cenvate_ID As Integer, ByRef Webexeption As BrasatiaException.BrasatiaException) As Double
        Dim cmd As OleDb.OleDbCommand
        Dim status As Boolean = True
        Dim con As New ConClass(mdl_dbname)
        Dim Sqlstr As String

        Try
            webex = Webexeption
            webex.Message = "Failed"
            If con.Open() Then
                If con.BeginTransaction Then
                    '' Instead of updating delete the entries from the tables
                    Sqlstr = "delete From PartyMaster Where ID in (select PartyMasterId From CenvatCredit_BillDetail Where id =" & Cenvate_ID & ") "
                    cmd = New OleDb.OleDbCommand
                    cmd.CommandType = CommandType.Text
                    cmd.CommandText = Sqlstr
                    If con.ExecuteNonQuery(cmd) > 0 Then
                        Sqlstr = "delete From BillMaster Where ID in (select InvoiceBillId From CenvatCredit_BillDetail Where id =" & Cenvate_ID & ") "
                        cmd = New OleDb.OleDbCommand
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = Sqlstr
                        If con.ExecuteNonQuery(cmd) > 0 Then
                            Sqlstr = "delete From AllServiceData Where ID in (select ExcisedutyID From CenvatCredit_BillDetail Where id =" & Cenvate_ID & ") "
                            cmd = New OleDb.OleDbCommand
                            cmd.CommandType = CommandType.Text
                            cmd.CommandText = Sqlstr
                            If con.ExecuteNonQuery(cmd) > 0 Then
                                ' If two of the detail row's amount ids point at the same
                                ' AllServiceData row, say both 40, the earlier delete removes it
                                ' and this one finds nothing. The chain then stops and everything
                                ' rolls back.
                                Sqlstr = "delete From AllServiceData Where ID in (select PEducessId From CenvatCredit_BillDetail Where id =" & Cenvate_ID & ") "
                                cmd = New OleDb.OleDbCommand
                                cmd.CommandType = CommandType.Text
                                cmd.CommandText = Sqlstr
                                If con.ExecuteNonQuery(cmd) > 0 Then
                                    Sqlstr = "delete From AllServiceData Where ID in (select HSEduCessId From CenvatCredit_BillDetail Where id =" & Cenvate_ID & ") "
                                    cmd = New OleDb.OleDbCommand
                                    cmd.CommandType = CommandType.Text
                                    cmd.CommandText = Sqlstr

                                    If con.ExecuteNonQuery(cmd) > 0 Then
                                        Sqlstr = "delete From CenvatCredit_BillDetail Where id =" & Cenvate_ID
                                        cmd = New OleDb.OleDbCommand
                                        cmd.CommandType = CommandType.Text
                                        cmd.CommandText = Sqlstr
                                        If con.ExecuteNonQuery(cmd) > 0 Then
                                            webex.Message = "Success"
                                            cmd = Nothing
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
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
                status = False
            End If
            con.Close()
            con = Nothing
        End Try
        ' status is Boolean but the function returns Double, so Visual Basic converts it: True
        ' gives -1 and False gives 0.
        Return status

    End Function


#Region "IDisposable Support"
    ''' <summary>
    ''' Nothing is held between calls, since each method closes its own connection, so Dispose only
    ''' records that it ran.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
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
