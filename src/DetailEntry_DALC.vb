' Saves, reads and deletes linked party, bill, receipt, heads and abatement rows in one company's
' Access database file. Each write method opens its own ConClass on the file name fixed in the
' constructor and begins a transaction. Most of them walk their list entry by entry, calling
' InsertTable or deletetable for the parent rows before the row that links them, and carry the
' returned ids into that row's foreign keys. Results flow through the shared webex field: steps
' set its Message, and each Finally commits only on "Success", rolls back otherwise and then
' closes the connection. The GetData methods build one joined query, turning the period into a
' month-id list through MonthIdList, and return a DataSet that stays empty when the connection
' does not open or any step throws.
Imports Entity
Public Class DetailEntry_DALC : Implements IDisposable
    ''' <summary>
    ''' Shared by the public write methods and InsertTable. Each write method assigns it before its
    ''' first InsertTable call, and InsertTable records Message and DatabaseError on it. The write
    ''' method's Finally then reads Message to choose between commit and rollback.
    ''' </summary>
    Private webex As BrasatiaException.BrasatiaException
    Private mdl_dbname As String
    ''' <summary>
    ''' Builds the company file name by appending CompID and ".mdb" to DatabaseSetup.DBComp, so
    ''' CompID 3 gives DBComp followed by "3.mdb". Every method later creates its ConClass with this
    ''' same name.
    ''' </summary>
    Public Sub New(ByVal CompID As Integer)
        ConClass.CreateAccessConnection(DatabaseSetup.DBPath, "admin", DatabaseSetup.DBCompPwd, DatabaseSetup.DBComp & CompID & ".mdb")
        mdl_dbname = DatabaseSetup.DBComp & CompID & ".mdb"
    End Sub
    ''' <summary>
    ''' For each entry, rows are saved in this order: PartyMaster, BillMaster, ServiceDetail,
    ''' AllHeadsData, ReceiptMaster, and then GrossAmt_BillDetail. The first entry that fails ends
    ''' the loop, and anything but a last Message of "Success" rolls back.
    ''' </summary>
    Public Function Insert(ByVal alist_DetailBillEntry As ArrayList, ByRef webexeption As BrasatiaException.BrasatiaException) As Boolean
        ' A fresh ConClass per call. The one transaction begun on it covers every entry in the
        ' list, so a failing entry also undoes the entries already saved before it.
        Dim con As New ConClass(mdl_dbname)
        Dim objgrosamt_serviceprovided As GrAmt_ServiceProvied
        Dim returnvalue As Boolean
        Dim mdl_PartyMasterid, mdl_BillMasterID, mdl_servicedetailID, mdl_allheadID, mdl_RecID As Integer
        returnvalue = True
        Try
            ' InsertTable writes its results into this same object, and the Finally block reads
            ' it. It starts at "Failed", so an empty list rolls back.
            webex = webexeption
            webex.Message = "Failed"
            ' When Open or BeginTransaction returns False, the loop never runs, Message stays
            ' "Failed" and the method returns False.
            If con.Open = True Then
                If con.BeginTransaction = True Then
                    For Each objgrosamt_serviceprovided In alist_DetailBillEntry
                        ' Reset for each entry so that a "Success" left by the previous entry
                        ' cannot carry over when a step here returns 0 without touching Message,
                        ' as an insert that affects no rows does.
                        webex.Message = "Failed"

                        ' A parent step that returns 0 skips the rest of that entry, which then
                        ' stays "Failed".
                        mdl_PartyMasterid = InsertTable(objgrosamt_serviceprovided.PartyMaster.Id, objgrosamt_serviceprovided.PartyMaster, con, "PartyMaster")
                        If mdl_PartyMasterid > 0 Then
                            mdl_BillMasterID = InsertTable(objgrosamt_serviceprovided.BillMaster.Id, objgrosamt_serviceprovided.BillMaster, con, "BillMaster")
                            If mdl_BillMasterID > 0 Then
                                mdl_servicedetailID = InsertTable(objgrosamt_serviceprovided.ServiceDetail.Id, objgrosamt_serviceprovided.ServiceDetail, con, "ServiceDetail")
                                If mdl_servicedetailID > 0 Then
                                    mdl_allheadID = InsertTable(objgrosamt_serviceprovided.AllHeadsData.ID, objgrosamt_serviceprovided.AllHeadsData, con, "AllHeadsData")
                                    If mdl_allheadID > 0 Then
                                        mdl_RecID = InsertTable(objgrosamt_serviceprovided.ReceiptMaster.Id, objgrosamt_serviceprovided.ReceiptMaster, con, "ReceiptMaster")
                                        If mdl_RecID > 0 Then

                                            ' InsertTable returns each parent id whether the
                                            ' parent was inserted or updated, so the detail row
                                            ' points at the saved parents. For example, with
                                            ' PartyMaster.Id 0 inserted as 57 and BillMaster.Id 12
                                            ' updated, PartyMasterId becomes 57 and BillMasterId
                                            ' 12.
                                            objgrosamt_serviceprovided.GrossAmt_BillDetail.AllHeadsDataId = mdl_allheadID
                                            objgrosamt_serviceprovided.GrossAmt_BillDetail.BillMasterId = mdl_BillMasterID
                                            objgrosamt_serviceprovided.GrossAmt_BillDetail.PartyMasterId = mdl_PartyMasterid
                                            objgrosamt_serviceprovided.GrossAmt_BillDetail.ServiceDetailId = mdl_servicedetailID
                                            objgrosamt_serviceprovided.GrossAmt_BillDetail.ReceiptMasterId = mdl_RecID
                                            ' The detail row follows the same rule as its parents:
                                            ' an Id of 0 inserts a new row, and a non-zero Id
                                            ' updates that existing row with the new foreign keys.
                                            If InsertTable(objgrosamt_serviceprovided.GrossAmt_BillDetail.Id, objgrosamt_serviceprovided.GrossAmt_BillDetail, con, "GrossAmt_BillDetail") = 0 Then
                                                webex.Message = "Failed"
                                            Else
                                                webex.Message = "Success"
                                            End If
                                        End If


                                    End If
                                End If

                            End If
                        End If
                        If webex.Message = "Failed" Then Exit For
                    Next
                End If
            End If
        Catch exp As Exception
            ' Any exception, whether from the entity properties or from the database calls, stores
            ' its text in DatabaseError and forces Message to "Failed" so that Finally rolls back.
            webex.Message = "Failed"
            webex.DatabaseError = exp.Message

        Finally
            ' Commit or rollback is chosen here and not inside the loop, so the exception path and
            ' every early exit share one decision. The connection is closed on both paths.
            If webex.Message = "Success" Then
                con.Commit()
            Else
                con.RollBack()
                returnvalue = False
            End If
            con.Close()
            con = Nothing
        End Try
        Return returnvalue

    End Function
    ''' <summary>
    ''' An Id of 0 means a new row: it is inserted and the new id is returned, for example 0 in and
    ''' 57 out. A non-zero Id is updated and returned unchanged, for example 12 in and 12 out. The
    ''' method returns 0 when a query cannot be built, no row is inserted, or no row was updated;
    ''' the last also sets Message to "Failed".
    ''' </summary>
    Private Function InsertTable(ByVal mdl_ID As Integer, ByVal objEntity As Entity.Entity_BaseClass, ByRef con As ConClass, ByVal TableName As String) As Integer
        Dim comm As New OleDb.OleDbCommand
        If mdl_ID = 0 Then
            If DatabaseSetup.GetInsertQuery(objEntity, comm, TableName) = True Then
                ' When the insert affects no rows, mdl_ID stays 0 and Message is left alone. The
                ' caller's per-entry reset has already set it to "Failed".
                If con.ExecuteNonQuery(comm) > 0 Then
                    ' GetNewInsertedID is asked for the new id of TableName on the same
                    ' connection, right after the insert. A result of 0 is reported in
                    ' DatabaseError.
                    mdl_ID = DatabaseSetup.GetNewInsertedID(con, TableName)
                    If mdl_ID = 0 Then
                        webex.DatabaseError = "Invalid Inserted ID of " & TableName
                        webex.Message = "Failed"
                    End If
                End If
            End If
        Else
            If DatabaseSetup.GetUpdateQuery(objEntity, comm, TableName) = True Then
                If con.ExecuteNonQuery(comm) = 0 Then
                    webex.Message = "Failed"
                    mdl_ID = 0
                End If
            Else
                ' Message is not set here. The caller still sees "Failed" from its per-entry
                ' reset.
                mdl_ID = 0
            End If
        End If
        comm = Nothing
        Return mdl_ID
    End Function
    ''' <summary>
    ''' Returns one table named "ServiceDetail" with the ids and display fields of each matching
    ''' row's party, bill, receipt and heads rows, under the aliases in the SELECT. Callers see
    ''' those aliases as column names, so renaming one changes the DataSet's columns. Period is a
    ''' comma-separated list of month ids, such as "4,5,6".
    ''' </summary>
    Public Function GetData(ByVal ServiceType As Integer, ByVal ApplicableServiceId As Integer, ByVal Period As String, ByVal EntryType As Integer, ByVal AllheadId As Integer) As DataSet
        Dim con As New ConClass(mdl_dbname)
        Dim Comm As OleDb.OleDbCommand

        Dim DsReturn As New DataSet
        Dim alistQuery As New ArrayList
        Dim alistTable As New ArrayList
        Try
            If con.Open = True Then
                Comm = New OleDb.OleDbCommand

                ' Jet SQL needs each additional join wrapped in parentheses, hence the nesting.
                ' The WHERE clause tests GrossAmt_BillDetail.MonthId and AllHeadsData.AllHeadsID,
                ' so ServiceDetail rows without a linked detail row and heads row do not appear,
                ' despite the left joins. If a part of Period is not an integer, MonthIdList
                ' throws here and the empty DataSet is returned.
                alistQuery.Add("Select  PartyMaster.Id as PartyID, PartyMaster.PartyName AS Pname,BillMaster.Id as BillID, BillMaster.BillNo as billno, BillMaster.BillDate as BillDate,ReceiptMaster.id as RepID, ReceiptMaster.ReciptNo as Recptno, ReceiptMaster.ReceiptDate as RecptDate,AllHeadsData.id as AllheadId ,AllHeadsData.Amount as amount,ServiceDetail.Id as serviceID,GrossAmt_BillDetail.Id as GrossID " & _
                   " From (((( ServiceDetail Left Join GrossAmt_BillDetail On ServiceDetail.Id = GrossAmt_BillDetail.ServiceDetailId )left join PartyMaster On PartyMaster.Id = GrossAmt_BillDetail.PartyMasterId )" & _
                    " Left join BillMaster On BillMaster.Id = GrossAmt_BillDetail.BillMasterId )left join ReceiptMaster On ReceiptMaster.Id = GrossAmt_BillDetail.ReceiptMasterId )left join AllHeadsData on AllHeadsData.Id = GrossAmt_BillDetail.AllHeadsDataId " & _
                    " Where ServiceDetail.ApplicableServicesID = " & ApplicableServiceId & " And ServiceDetail.SeviceType = " & ServiceType & " and EntrytypeID = " & EntryType & " And GrossAmt_BillDetail.MonthId in (" & MonthIdList(Period) & ")and AllHeadsData.AllHeadsID = " & AllheadId & "")
                alistTable.Add("ServiceDetail")
                DsReturn = con.GetDataSet(Comm, alistQuery, alistTable)


            End If

        Catch exp As Exception

        Finally
            ' The Catch above is empty, so the caller sees a failure only as the empty DataSet
            ' created at the start.
            con.Close()
            Comm = Nothing
            con = Nothing
        End Try


        Return DsReturn

    End Function
    ''' <summary>
    ''' Deletes each entry's rows in the same order as Insert. An entry whose parent row deletes
    ''' nothing fails, and with it the whole batch.
    ''' </summary>
    Public Function DeleteRec(ByVal alist_Delete As ArrayList, ByRef webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim con As New ConClass(mdl_dbname)
        Dim objgrosamt_serviceprovided As GrAmt_ServiceProvied
        Dim returnvalue As Boolean

        Dim mdl_PartyMasterid, mdl_BillMasterID, mdl_servicedetailID, mdl_allheadID, mdl_RecID As Integer

        returnvalue = True


        Try
            ' This is the caller's object, read by Finally. It starts at "Failed", so an empty
            ' list rolls back.
            webex = webexeption
            webex.Message = "Failed"

            If con.Open = True Then
                If con.BeginTransaction = True Then

                    For Each objgrosamt_serviceprovided In alist_Delete
                        ' Reset per entry for the same reason as in Insert: a delete that removes
                        ' nothing returns 0 without setting Message.
                        webex.Message = "Failed"


                        ' deletetable returns 1 when at least one row was removed and 0 otherwise,
                        ' so each check asks only whether a row with that Id existed. The linking
                        ' GrossAmt_BillDetail row goes last.
                        mdl_PartyMasterid = deletetable(objgrosamt_serviceprovided.PartyMaster.Id, con, "PartyMaster")
                        If mdl_PartyMasterid > 0 Then
                            mdl_BillMasterID = deletetable(objgrosamt_serviceprovided.BillMaster.Id, con, "BillMaster")
                            If mdl_BillMasterID > 0 Then
                                mdl_servicedetailID = deletetable(objgrosamt_serviceprovided.ServiceDetail.Id, con, "ServiceDetail")
                                If mdl_servicedetailID > 0 Then
                                    mdl_allheadID = deletetable(objgrosamt_serviceprovided.AllHeadsData.ID, con, "AllHeadsData")
                                    If mdl_allheadID > 0 Then
                                        mdl_RecID = deletetable(objgrosamt_serviceprovided.ReceiptMaster.Id, con, "ReceiptMaster")
                                        If mdl_RecID > 0 Then

                                            If deletetable(objgrosamt_serviceprovided.GrossAmt_BillDetail.Id, con, "GrossAmt_BillDetail") > 0 Then
                                                webex.Message = "Success"
                                            Else
                                                webex.Message = "Failed"
                                            End If
                                        End If


                                    End If
                                End If

                            End If
                        End If
                        ' The first entry that is not wholly deleted ends the loop and rolls back
                        ' everything.
                        If webex.Message = "Failed" Then Exit For
                    Next
                End If
            End If

        Catch exp As Exception
            webex.Message = "Failed"
            webex.DatabaseError = exp.Message

        Finally
            If webex.Message = "Success" Then
                con.Commit()
            Else
                con.RollBack()
                returnvalue = False
            End If
            con.Close()
            con = Nothing
        End Try

        Return returnvalue
    End Function
    ''' <summary>
    ''' Deletes by Id from the named table and reports 1 for any positive row count, so 3 rows
    ''' removed and 1 row removed both give 1, and none gives 0. It does not touch webex; the caller
    ''' decides what a 0 means. It runs on the ConClass the caller passes in.
    ''' </summary>
    Public Function deletetable(ByVal mdl_id As Integer, ByVal con As ConClass, ByVal tableName As String) As Integer
        Dim comm As OleDb.OleDbCommand
        Dim returnval As Integer = 0
        comm = New OleDb.OleDbCommand
        comm.CommandType = CommandType.Text
        comm.CommandText = "delete From " & tableName & " Where id =" & mdl_id
        If con.ExecuteNonQuery(comm) > 0 Then returnval = 1
        Return returnval
    End Function
    ''' <summary>
    ''' Saves ServiceDetail and AllHeadsData first, then AbatmentClaim with both of their new ids.
    ''' Commit follows the same rule as Insert.
    ''' </summary>
    Public Function InsertAbatment(ByVal alist_AbatmentEntry As ArrayList, ByRef webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim con As New ConClass(mdl_dbname)
        Dim abatment_amount As Abatment_Amount
        Dim returnvalue As Boolean
        Dim mdl_servicedetailID, mdl_allheadID As Integer
        returnvalue = True
        Try
            webex = webexeption
            webex.Message = "Failed"
            If con.Open = True Then
                If con.BeginTransaction = True Then
                    For Each abatment_amount In alist_AbatmentEntry
                        ' Per-entry reset, as in Insert.
                        webex.Message = "Failed"

                        mdl_servicedetailID = InsertTable(abatment_amount.ServiceDetail.Id, abatment_amount.ServiceDetail, con, "ServiceDetail")
                        If mdl_servicedetailID > 0 Then
                            mdl_allheadID = InsertTable(abatment_amount.AllHeadsData.ID, abatment_amount.AllHeadsData, con, "AllHeadsData")
                            If mdl_allheadID > 0 Then
                                ' The claim takes the ids just returned for its ServiceDetail and
                                ' AllHeadsData rows. For a parent that already existed, that is
                                ' its unchanged Id.
                                abatment_amount.AbatmentClaim.AllHeadsDataId = mdl_allheadID
                                abatment_amount.AbatmentClaim.ServiceDetailId = mdl_servicedetailID
                                ' An AbatmentClaim.Id of 0 inserts a new claim, and a non-zero Id
                                ' updates that claim with the new links.
                                If InsertTable(abatment_amount.AbatmentClaim.Id, abatment_amount.AbatmentClaim, con, "AbatmentClaim") = 0 Then
                                    webex.Message = "Failed"
                                Else
                                    webex.Message = "Success"
                                End If
                            End If

                        End If
                        ' The first failed claim ends the loop and rolls back the whole batch.
                        If webex.Message = "Failed" Then Exit For
                    Next

                End If
            End If
        Catch exp As Exception
            webex.Message = "Failed"
            webex.DatabaseError = exp.Message

        Finally
            If webex.Message = "Success" Then
                con.Commit()
            Else
                con.RollBack()
                returnvalue = False
            End If
            con.Close()
            con = Nothing
        End Try
        Return returnvalue

    End Function
    ''' <summary>
    ''' Returns a table named "AbatmentClaim" built from ServiceDetail rows joined to their claim
    ''' and heads rows. Months are filtered on AllHeadsData.MonthId here, whereas GetData filters on
    ''' GrossAmt_BillDetail.MonthId. The abtid, AllheadiD and serviceID columns are the three ids
    ''' that DeleteDataAbatment takes.
    ''' </summary>
    Public Function GetDataAbatment(ByVal ServiceType As Integer, ByVal ApplicableServiceId As Integer, ByVal Period As String, ByVal EntryType As Integer, ByVal AllheadId As Integer) As DataSet
        Dim con As New ConClass(mdl_dbname)
        Dim Comm As OleDb.OleDbCommand

        Dim DsReturn As New DataSet
        Dim alistQuery As New ArrayList
        Dim alistTable As New ArrayList
        Try
            If con.Open = True Then
                Comm = New OleDb.OleDbCommand

                alistQuery.Add("Select MonthId,Amount,GrossAmount,ExemptionAmt,NetAmount,AbtPercent,TaxableAmount,AbatmentClaim.Id as abtid,AllHeadsData.Id as AllheadiD,ServiceDetail.Id as serviceID " & _
                   " From ( ServiceDetail Left Join AbatmentClaim On ServiceDetail.Id = AbatmentClaim.ServiceDetailId )left join AllHeadsData on AllHeadsData.Id = AbatmentClaim.AllHeadsDataId" & _
                    " Where ServiceDetail.ApplicableServicesID = " & ApplicableServiceId & " And ServiceDetail.SeviceType = " & ServiceType & " and EntrytypeID = " & EntryType & " and AllHeadsData.AllHeadsID = " & AllheadId & " And AllHeadsData.MonthId in (" & MonthIdList(Period) & ")")
                alistTable.Add("AbatmentClaim")
                DsReturn = con.GetDataSet(Comm, alistQuery, alistTable)


            End If

        Catch exp As Exception

        Finally
            con.Close()
            Comm = Nothing
            con = Nothing
        End Try


        Return DsReturn

    End Function
    ''' <summary>
    ''' Message is set to "Success" only when all three deletes each remove a row. Otherwise it
    ''' stays "Failed".
    ''' </summary>
    Public Function DeleteDataAbatment(ByVal headid As Integer, ByVal serviceID As Integer, ByVal AbtId As Integer, ByRef webexeption As BrasatiaException.BrasatiaException) As Boolean
        ' headid, serviceID and AbtId correspond to the AllheadiD, serviceID and abtid columns of
        ' a single GetDataAbatment row.
        Dim returnvalue As Boolean
        Dim comm As OleDb.OleDbCommand
        Dim con As New ConClass(mdl_dbname)
        returnvalue = True
        Try
            webex = webexeption
            webex.Message = "Failed"
            If con.Open Then
                If con.BeginTransaction Then
                    comm = New OleDb.OleDbCommand
                    comm.CommandType = CommandType.Text
                    ' Each delete runs only if the one before it removed at least one row. A count
                    ' of 0 leaves Message at "Failed", and Finally then rolls back the deletes
                    ' already done.
                    comm.CommandText = "delete From AllHeadsData Where id =" & headid
                    If con.ExecuteNonQuery(comm) > 0 Then
                        comm = New OleDb.OleDbCommand
                        comm.CommandType = CommandType.Text
                        comm.CommandText = "delete From ServiceDetail Where ID =" & serviceID
                        If con.ExecuteNonQuery(comm) > 0 Then
                            comm = New OleDb.OleDbCommand
                            comm.CommandType = CommandType.Text
                            comm.CommandText = "delete From AbatmentClaim Where ID =" & AbtId
                            If con.ExecuteNonQuery(comm) > 0 Then
                                webex.Message = "Success"
                                comm = Nothing
                            End If
                        End If
                    End If
                End If
            End If
        Catch exp As Exception
            webex.Message = "Failed"
            webex.DatabaseError = exp.Message
        Finally
            If webex.Message = "Success" Then
                con.Commit()
            Else
                con.RollBack()
                returnvalue = False
            End If
            con.Close()
            con = Nothing
        End Try
        Return returnvalue
    End Function
    ''' <summary>
    ''' Same flow as Insert, but with no BillMaster row, so BillMasterId is never assigned here.
    ''' Results go only to an object of its own, not to a caller's object.
    ''' </summary>
    Public Function InsertDocEntry1(ByVal alist_DetailBillEntry As ArrayList) As Boolean
        Dim con As New ConClass(mdl_dbname)
        Dim objgrosamt_serviceprovided As GrAmt_ServiceProvied
        Dim returnvalue As Boolean
        Dim mdl_PartyMasterid, mdl_servicedetailID, mdl_allheadID, mdl_RecID As Integer
        returnvalue = True
        Try
            ' Finally reads Message from this object. On an empty list it is still empty, which
            ' rolls back.
            webex = New BrasatiaException.BrasatiaException
            If con.Open = True Then
                If con.BeginTransaction = True Then
                    For Each objgrosamt_serviceprovided In alist_DetailBillEntry
                        webex.Message = "Failed"

                        mdl_PartyMasterid = InsertTable(objgrosamt_serviceprovided.PartyMaster.Id, objgrosamt_serviceprovided.PartyMaster, con, "PartyMaster")
                        If mdl_PartyMasterid > 0 Then
                            mdl_servicedetailID = InsertTable(objgrosamt_serviceprovided.ServiceDetail.Id, objgrosamt_serviceprovided.ServiceDetail, con, "ServiceDetail")
                            If mdl_servicedetailID > 0 Then
                                mdl_allheadID = InsertTable(objgrosamt_serviceprovided.AllHeadsData.ID, objgrosamt_serviceprovided.AllHeadsData, con, "AllHeadsData")
                                If mdl_allheadID > 0 Then
                                    mdl_RecID = InsertTable(objgrosamt_serviceprovided.ReceiptMaster.Id, objgrosamt_serviceprovided.ReceiptMaster, con, "ReceiptMaster")
                                    If mdl_RecID > 0 Then

                                        objgrosamt_serviceprovided.GrossAmt_BillDetail.AllHeadsDataId = mdl_allheadID
                                        objgrosamt_serviceprovided.GrossAmt_BillDetail.PartyMasterId = mdl_PartyMasterid
                                        objgrosamt_serviceprovided.GrossAmt_BillDetail.ServiceDetailId = mdl_servicedetailID
                                        objgrosamt_serviceprovided.GrossAmt_BillDetail.ReceiptMasterId = mdl_RecID
                                        ' As in Insert, a non-zero GrossAmt_BillDetail.Id updates
                                        ' the existing row.
                                        If InsertTable(objgrosamt_serviceprovided.GrossAmt_BillDetail.Id, objgrosamt_serviceprovided.GrossAmt_BillDetail, con, "GrossAmt_BillDetail") = 0 Then
                                            webex.Message = "Failed"
                                        Else
                                            webex.Message = "Success"
                                        End If
                                    End If

                                End If
                            End If
                        End If
                        If webex.Message = "Failed" Then Exit For
                    Next
                End If
            End If
        Catch exp As Exception
            ' DatabaseError goes to this method's own object, so the exception text never reaches
            ' the caller, who sees only False.
            webex.Message = "Failed"
            webex.DatabaseError = exp.Message

        Finally
            If webex.Message = "Success" Then
                con.Commit()
            Else
                con.RollBack()
                returnvalue = False
            End If
            con.Close()
            con = Nothing
        End Try
        Return returnvalue
    End Function
    ''' <summary>
    ''' Deletes the parents of one GrossAmt_BillDetail row, found through its foreign key columns,
    ''' and then that row itself, all in one transaction. No BillMaster row is deleted, which
    ''' matches InsertDocEntry1. Results go to a fresh object, so the caller sees only the return
    ''' value.
    ''' </summary>
    Public Function deleteEntry1(ByVal Bill_DetailID As Integer) As Double
        Dim returnvalue As Boolean
        Dim comm As OleDb.OleDbCommand
        Dim con As New ConClass(mdl_dbname)
        returnvalue = True
        Try
            webex = New BrasatiaException.BrasatiaException
            If con.Open Then
                If con.BeginTransaction Then
                    comm = New OleDb.OleDbCommand
                    comm.CommandType = CommandType.Text
                    ' Each subquery reads GrossAmt_BillDetail, so that row has to be deleted last.
                    ' Deleting it first would leave every later subquery empty, and the chain
                    ' would stop at 0 rows.
                    comm.CommandText = "delete From ServiceDetail Where ID in (select ServiceDetailId From GrossAmt_BillDetail Where id =" & Bill_DetailID & ")"
                    ' Every step needs at least one removed row. A Bill_DetailID with no detail
                    ' row, such as one already deleted, removes nothing at this first step and
                    ' rolls back.
                    If con.ExecuteNonQuery(comm) > 0 Then
                        comm = New OleDb.OleDbCommand
                        comm.CommandType = CommandType.Text
                        comm.CommandText = "delete From PartyMaster Where ID in (select PartyMasterId From GrossAmt_BillDetail Where id =" & Bill_DetailID & ")"
                        If con.ExecuteNonQuery(comm) > 0 Then
                            comm = New OleDb.OleDbCommand
                            comm.CommandType = CommandType.Text
                            comm.CommandText = "delete From ReceiptMaster Where ID in (select ReceiptMasterId From GrossAmt_BillDetail Where id =" & Bill_DetailID & ")"
                            If con.ExecuteNonQuery(comm) > 0 Then
                                comm = New OleDb.OleDbCommand
                                comm.CommandType = CommandType.Text
                                comm.CommandText = "delete From AllHeadsData Where ID in (select AllHeadsDataId From GrossAmt_BillDetail Where id =" & Bill_DetailID & ")"
                                If con.ExecuteNonQuery(comm) > 0 Then
                                    comm = New OleDb.OleDbCommand
                                    comm.CommandType = CommandType.Text
                                    comm.CommandText = "delete From GrossAmt_BillDetail Where id =" & Bill_DetailID
                                    If con.ExecuteNonQuery(comm) > 0 Then
                                        webex.Message = "Success"
                                        comm = Nothing
                                    End If

                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch exp As Exception
            webex.Message = "Failed"
            webex.DatabaseError = exp.Message
        Finally
            If webex.Message = "Success" Then
                con.Commit()
            Else
                con.RollBack()
                returnvalue = False
            End If
            con.Close()
            con = Nothing
        End Try
        Return returnvalue
    End Function
    ''' <summary>
    ''' Runs the same query as GetData but without the BillMaster join and columns, so there is one
    ''' fewer level of parentheses. Its row filters and its empty-DataSet behaviour are unchanged.
    ''' </summary>
    Public Function GetDataDocEntry1(ByVal ServiceType As Integer, ByVal ApplicableServiceId As Integer, ByVal Period As String, ByVal EntryType As Integer, ByVal AllheadId As Integer) As DataSet
        Dim con As New ConClass(mdl_dbname)
        Dim Comm As OleDb.OleDbCommand

        Dim DsReturn As New DataSet
        Dim alistQuery As New ArrayList
        Dim alistTable As New ArrayList
        Try
            If con.Open = True Then
                Comm = New OleDb.OleDbCommand

                alistQuery.Add("Select  PartyMaster.Id as PartyID, PartyMaster.PartyName AS Pname , ReceiptMaster.id as RepID, ReceiptMaster.ReciptNo as Recptno, ReceiptMaster.ReceiptDate as RecptDate,AllHeadsData.id as AllheadId ,AllHeadsData.Amount as amount,ServiceDetail.Id as serviceID,GrossAmt_BillDetail.Id as GrossID " & _
                   " From ((( ServiceDetail Left Join GrossAmt_BillDetail On ServiceDetail.Id = GrossAmt_BillDetail.ServiceDetailId )left join PartyMaster On PartyMaster.Id = GrossAmt_BillDetail.PartyMasterId )" & _
                    " Left join  ReceiptMaster On ReceiptMaster.Id = GrossAmt_BillDetail.ReceiptMasterId )left join AllHeadsData on AllHeadsData.Id = GrossAmt_BillDetail.AllHeadsDataId " & _
                    " Where ServiceDetail.ApplicableServicesID = " & ApplicableServiceId & " And ServiceDetail.SeviceType = " & ServiceType & " and EntrytypeID = " & EntryType & " And GrossAmt_BillDetail.MonthId in (" & MonthIdList(Period) & ")and AllHeadsData.AllHeadsID = " & AllheadId & "")
                alistTable.Add("ServiceDetail")
                DsReturn = con.GetDataSet(Comm, alistQuery, alistTable)


            End If

        Catch exp As Exception

        Finally
            con.Close()
            Comm = Nothing
            con = Nothing
        End Try


        Return DsReturn

    End Function
    ''' <summary>
    ''' Builds the IN list by parsing each comma-separated part as an Integer under the invariant
    ''' culture and printing it back, so " 4, 05,+7" gives "4,5,7". After Trim, only a leading sign
    ''' is accepted. An empty Period, an empty part as in "4,,5", or a value beyond Integer range
    ''' therefore throws, and the calling GetData method catches that and returns its empty DataSet.
    ''' Because each element is reprinted from a parsed Integer, the list holds only digits, minus
    ''' signs and commas.
    ''' </summary>
    Private Function MonthIdList(ByVal Period As String) As String
        Dim ids As New System.Collections.Generic.List(Of String)
        For Each part As String In Period.Split(","c)
            ids.Add(Integer.Parse(part.Trim(), System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", ids)
    End Function
#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Connections are opened and closed inside each method and no field holds one, so there is
        ' nothing to release; only the flag changes.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
