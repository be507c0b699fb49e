' Reads and writes the records of one assessee's return for a period in a per-company Access
' database: heads, their attribute rows, advance-payment challan rows, documents, the memorandum
' and revision details. Each method that touches the database builds its own ConClass on the file
' name saved by the constructor, opens it, and closes it in Finally. The write methods share the
' webex field with InsertTable. Each sets webex from its ByRef argument and starts Message at
' "Failed". Each step then overwrites Message, and the call commits only if Message reads
' "Success" when Finally runs. Read methods queue SQL texts with matching table names for one
' GetDataSet call, and month lists pass through SafeIdList before they are pasted into IN clauses.
Imports Entity

''' <summary>
''' Instances keep only the database file name and the outcome object of the last write call; no
''' field holds an open connection, so every call opens and closes its own.
''' </summary>
Public Class St3Returns_Dalc
    Implements IDisposable
    ''' <summary>
    ''' Points at the caller's outcome object during a write call, so InsertTable can record a
    ''' failed id lookup on it. Insert, Update, DeleteDoc and Updaterevice reassign it at their
    ''' start, and nothing clears it afterwards.
    ''' </summary>
    Private webex As BrasatiaException.BrasatiaException
    ''' <summary>
    ''' File name of the company database, handed to every ConClass this class creates.
    ''' </summary>
    Dim mdl_dbname As String

    ''' <summary>
    ''' Registers the Access connection for one company's file, whose name is DBComp followed by the
    ''' company id and ".mdb"; for CompID 7 that is DBComp &amp; "7.mdb".
    ''' </summary>
    Public Sub New(ByVal CompID As Integer)

        ConClass.CreateAccessConnection(DBPath, "admin", DBCompPwd, DBComp & CompID & ".mdb")
        ' Kept so that each later method can open a fresh ConClass on the same file.
        mdl_dbname = DBComp & CompID & ".mdb"

    End Sub

    ''' <summary>
    ''' Saves a new return for one period in a single transaction. Heads, attributes, challans,
    ''' documents and the memorandum are inserted, then the previous revision is flagged as not
    ''' latest. Webexeption carries the outcome. Its Message decides commit or rollback, and
    ''' InsertTable writes DatabaseError into it. Message starts at "Failed", so an empty head list
    ''' saves nothing.
    ''' </summary>
    Public Function Insert(ByVal AssesseeForFyearID As Integer, ByVal Period As String, _
                           ByVal ReviseID As Integer, ByVal RevisedSr As Integer, _
                           ByVal alist_AllheadsData As ArrayList, _
                           ByVal alist_HeadsAttributesData As ArrayList, _
                          ByVal alist_AssessMemorandom As ArrayList, _
                           ByVal alist_AdvPayment_ChallanDetail As ArrayList, _
                           ByVal alist_Document_Details As ArrayList, ByVal alist_Revice As ArrayList, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean

        ' Every statement below runs on this one connection, after BeginTransaction on it, so the
        ' Finally block can undo heads already inserted when a later step fails.
        Dim con As New ConClass(mdl_dbname)
        Dim AdvPayment_ChallanDetail As Entity.AdvPayment_ChallanDetail
        Dim AllHeadsAttributeData As Entity.AllServiceAttributesData
        Dim AllheadsData As Entity.AllServiceData
        Dim Document_Details As Entity.Document_Details
        ' Returned to the caller; it turns False only in Finally, when Message is not "Success".
        Dim Success As Boolean = True
        ' Position in alist_AdvPayment_ChallanDetail. It moves only when a head takes a challan,
        ' while index moves for every head.
        Dim i As Short = 0
        Dim alistQuery As New ArrayList
        Dim alistTable As New ArrayList
        Dim ChallanID As String = ""
        Dim AssID As String = ""
        Dim DocID As String = ""

        ' Period is pasted straight into IN ( ... ) lists below, so only digits, commas and spaces
        ' are kept; "4,5,6x" becomes "4,5,6".
        Period = SafeIdList(Period)

        Try
            ' Webexeption must not be Nothing, because Message is set on it at once and again in
            ' Catch and Finally.
            webex = Webexeption
            ' Starting at "Failed" means that if the connection or the transaction cannot be
            ' opened, or the head list is empty, nothing sets "Success", and Finally rolls back
            ' and returns False.
            webex.Message = "Failed"

            If con.Open Then
                If con.BeginTransaction Then

                    Dim en As IEnumerator = alist_AllheadsData.GetEnumerator
                    Dim index As Integer = 0

                    Dim HeadID As Integer

                    While en.MoveNext

                        AllheadsData = en.Current
                        ' The attribute list runs parallel to the head list: head 0 pairs with
                        ' attribute row 0, and so on. A shorter attribute list throws on Item, and
                        ' the Catch turns that into Failed with the exception text in
                        ' DatabaseError.
                        AllHeadsAttributeData = alist_HeadsAttributesData.Item(index)
                        ' InsertTable returns the new row's id, or 0 when the insert or the id
                        ' lookup gives nothing; the id is needed to link the attribute row and the
                        ' challan row to this head.
                        HeadID = InsertTable(AllheadsData, con, "AllServiceData")

                        If HeadID > 0 Then


                            ' An attribute row whose HeadAttributesID is 0 or less is not stored,
                            ' and the head alone counts as success.
                            If AllHeadsAttributeData.HeadAttributesID > 0 Then
                                AllHeadsAttributeData.AllServiceDataID = HeadID
                                If InsertTable1(AllHeadsAttributeData, con, "AllServiceAttributesData") > 0 Then
                                    webex.Message = "Success"

                                Else
                                    webex.Message = "Failed"

                                End If

                            Else

                                webex.Message = "Success"

                            End If


                            ' Only heads with these three AllHeadsID values take the next entry
                            ' from the challan list. For heads 120, then another head, then 179,
                            ' the first takes challan 0 and the third takes challan 1, so the
                            ' challan list needs one entry per such head, in head order.
                            If AllheadsData.AllHeadsID = 120 Or AllheadsData.AllHeadsID = 201 Or AllheadsData.AllHeadsID = 179 Then

                                AdvPayment_ChallanDetail = alist_AdvPayment_ChallanDetail.Item(i)
                                ' The challan is tied to the head just inserted, replacing
                                ' whatever AllServiceDataID it carried.
                                AdvPayment_ChallanDetail.AllServiceDataID = HeadID

                                If InsertTable1(AdvPayment_ChallanDetail, con, "AdvPayment_ChallanDetail") > 0 Then

                                    webex.Message = "Success"
                                Else
                                    webex.Message = "Failed"
                                End If

                                i = i + 1
                            End If
                        Else
                            webex.Message = "Failed"

                        End If

                        ' The first failed head ends the loop. Every later step checks for
                        ' "Success", so nothing else is written and Finally rolls back the heads
                        ' already inserted.
                        If webex.Message = "Failed" Then
                            Exit While
                        End If
                        index = index + 1

                    End While

                    ' Documents are inserted only after every head passed. An empty document list
                    ' leaves Message at "Success".
                    If webex.Message = "Success" Then

                        Dim Ien As IEnumerator = alist_Document_Details.GetEnumerator

                        While Ien.MoveNext
                            Document_Details = Ien.Current

                            ' InsertTable returns 0 both when no row was inserted and when the new
                            ' id could not be read; either stops the document loop.
                            If InsertTable(Document_Details, con, "Document_Details") = 0 Then
                                webex.Message = "Failed"
                                Exit While

                            End If

                        End While

                    End If

                    If webex.Message = "Success" Then

                        ' Only the first memorandum entry is saved. An empty list throws on
                        ' Item(0), which the Catch turns into a rollback.
                        If InsertTable(alist_AssessMemorandom.Item(0), con, "Assessment_MEMORANDUM") = 0 Then

                            webex.Message = "Failed"
                        End If


                    End If

                    If webex.Message = "Success" Then

                        ' Revision details are optional: an empty list skips this insert and keeps
                        ' "Success".
                        If alist_Revice.Count > 0 Then
                            If InsertTable(alist_Revice.Item(0), con, "Revice_Information") = 0 Then

                                webex.Message = "Failed"
                            End If
                        End If
                    End If
                End If

            End If

            ' A negative ReviseID skips the flagging of earlier rows, so the commit then depends
            ' only on the inserts above.
            If ReviseID >= 0 Then

                If webex.Message = "Success" Then

                    ' The value 0 written to IsLatest on every row found below.
                    Dim IsLatest As Integer = 0
                    Dim cmd As OleDb.OleDbCommand

                    cmd = New OleDb.OleDbCommand

                    ' The three queries collect the ids of challans, memoranda and documents
                    ' stored under the given ReviseID and RevisedSr for this assessee and period.
                    ' Challans are reached through their head rows, since they are matched by
                    ' AllServiceDataID, not by month.
                    alistQuery.Add("Select Id From AdvPayment_ChallanDetail Where  AllServiceDataID in (Select ID From AllServiceData Where MonthId in ( " & Period & " ) And delFlag = 0 And AssesseeForFyearID = " & AssesseeForFyearID & " ) And  RevisedId = " & ReviseID & " and RevisedSr = " & RevisedSr)
                    alistTable.Add("AdvPayment_ChallanDetail")

                    ' Memoranda are matched by the half-year label from MonthPeriod, not by month
                    ' ids.
                    alistQuery.Add("Select ID From Assessment_MEMORANDUM Where  AssesseeForFyearID = " & AssesseeForFyearID & " and FlagC1= '" & MonthPeriod(Period) & "' and RevisedId = " & ReviseID & " and RevisedSr = " & RevisedSr)
                    alistTable.Add("Assessment_MEMORANDUM")

                    alistQuery.Add("Select Id  From Document_Details Where DelFlag = 0 And Pay_Month in ( " & Period & " ) And  AssesseeForFyearID = " & AssesseeForFyearID & " And RevisedId = " & ReviseID & " and RevisedSr = " & RevisedSr)
                    alistTable.Add("Document_Details")

                    cmd.CommandType = CommandType.Text
                    ' One call fills the three tables, each named by the entry at the same
                    ' position in alistTable.
                    Dim ds As DataSet = con.GetDataSet(cmd, alistQuery, alistTable)

                    If Not ds Is Nothing Then

                        If Not ds.Tables("AdvPayment_ChallanDetail") Is Nothing Then

                            ' Builds a comma list with no trailing comma: ids 12 and 15 give
                            ' "12,15". With no rows the string stays empty, and the empty string
                            ' later decides whether an update runs.
                            For rowIndex As Integer = 0 To ds.Tables("AdvPayment_ChallanDetail").Rows.Count - 1
                                If rowIndex = ds.Tables("AdvPayment_ChallanDetail").Rows.Count - 1 Then
                                    ChallanID = ChallanID & ds.Tables("AdvPayment_ChallanDetail").Rows(rowIndex).Item("Id")
                                Else
                                    ChallanID = ChallanID & ds.Tables("AdvPayment_ChallanDetail").Rows(rowIndex).Item("Id") & ","

                                End If

                            Next

                        End If

                        ' Same joining for memorandum ids; AssID feeds the memorandum update that
                        ' runs on both document paths below.
                        If Not ds.Tables("Assessment_MEMORANDUM") Is Nothing Then

                            For rowIndex As Integer = 0 To ds.Tables("Assessment_MEMORANDUM").Rows.Count - 1

                                If rowIndex = ds.Tables("Assessment_MEMORANDUM").Rows.Count - 1 Then

                                    AssID = AssID & ds.Tables("Assessment_MEMORANDUM").Rows(rowIndex).Item("Id")

                                Else
                                    AssID = AssID & ds.Tables("Assessment_MEMORANDUM").Rows(rowIndex).Item("Id") & ","

                                End If
                            Next

                        End If


                        ' Same joining for document ids; DocID decides which of the two branches
                        ' below runs.
                        If Not ds.Tables("Document_Details") Is Nothing Then

                            For rowIndex As Integer = 0 To ds.Tables("Document_Details").Rows.Count - 1

                                If rowIndex = ds.Tables("Document_Details").Rows.Count - 1 Then

                                    DocID = DocID & ds.Tables("Document_Details").Rows(rowIndex).Item("Id")

                                Else
                                    DocID = DocID & ds.Tables("Document_Details").Rows(rowIndex).Item("Id") & ","

                                End If
                            Next

                        End If
                    End If

                    ds = Nothing

                    cmd = New OleDb.OleDbCommand
                    cmd.CommandType = CommandType.Text
                    ' Flags the heads of the given revision pair for the period. Zero rows matched
                    ' counts as failure, so the whole save rolls back when no such heads exist.
                    cmd.CommandText = "Update AllServiceData Set IsLatest = @IsLatest Where MonthId in ( " & Period & " ) And RevisedId = @ReviseID and RevisedSr = @ReviseSr And AssesseeForFyearID = @AssesseeForFyearID"

                    ' OleDb binds these by position, so they are added in the order their
                    ' placeholders appear in the text, whatever names they carry.
                    cmd.Parameters.Add(AddParameter("@IsLatest", IsLatest, OleDb.OleDbType.Integer))
                    cmd.Parameters.Add(AddParameter("@ReviseID", ReviseID, OleDb.OleDbType.Integer))
                    cmd.Parameters.Add(AddParameter("@RevisedSr", RevisedSr, OleDb.OleDbType.Integer))
                    cmd.Parameters.Add(AddParameter("@AssesseeForFyearID", AssesseeForFyearID, OleDb.OleDbType.Integer))

                    ' The challan, document and memorandum updates run only after the head update
                    ' has changed at least one row.
                    If con.ExecuteNonQuery(cmd) > 0 Then

                        cmd = New OleDb.OleDbCommand
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = "Update AdvPayment_ChallanDetail Set IsLatest = @IsLatest Where Id in (" & ChallanID & ")"
                        cmd.Parameters.Add(AddParameter("@IsLatest", IsLatest, OleDb.OleDbType.Integer))

                        ' A revision may have no advance-payment challans. With an empty ChallanID
                        ' the challan update is skipped.
                        If ChallanID.Length = 0 OrElse con.ExecuteNonQuery(cmd) > 0 Then

                            cmd = New OleDb.OleDbCommand
                            cmd.CommandType = CommandType.Text
                            cmd.CommandText = "Update Document_Details Set IsLatest = @IsLatest Where Id in (" & DocID & ")"
                            cmd.Parameters.Add(AddParameter("@IsLatest", IsLatest, OleDb.OleDbType.Integer))

                            ' With documents present they are flagged first and the memorandum
                            ' after; with none, the memorandum is flagged alone in the Else
                            ' branch. On both paths a memorandum update that changes no row sets
                            ' Failed.
                            If DocID.Trim.Length > 0 Then

                                If con.ExecuteNonQuery(cmd) > 0 Then

                                    cmd = New OleDb.OleDbCommand
                                    cmd.CommandType = CommandType.Text
                                    cmd.CommandText = "Update Assessment_MEMORANDUM Set IsLatest = @IsLatest Where Id in (" & AssID & ")"
                                    cmd.Parameters.Add(AddParameter("@IsLatest", IsLatest, OleDb.OleDbType.Integer))


                                    If con.ExecuteNonQuery(cmd) = 0 Then
                                        webex.Message = "Failed"
                                    End If
                                Else
                                    webex.Message = "Failed"

                                End If

                            Else

                                ' Same memorandum update as the document path, reached when DocID
                                ' is empty.
                                cmd = New OleDb.OleDbCommand
                                cmd.CommandType = CommandType.Text
                                cmd.CommandText = "Update Assessment_MEMORANDUM Set IsLatest = @IsLatest Where Id in (" & AssID & ")"
                                cmd.Parameters.Add(AddParameter("@IsLatest", IsLatest, OleDb.OleDbType.Integer))
                                If con.ExecuteNonQuery(cmd) = 0 Then
                                    webex.Message = "Failed"
                                End If


                            End If

                        Else
                            webex.Message = "Failed"
                        End If
                    Else
                        webex.Message = "Failed"
                    End If
                End If
            End If

        Catch ex As Exception
            webex.Message = "Failed"
            webex.DatabaseError = ex.Message
        Finally
            ' The outcome string, not the Boolean, decides the transaction: "Success" commits, and
            ' anything else, including an exception, rolls back and makes the function return
            ' False.
            If webex.Message = "Success" Then
                con.Commit()
            Else
                con.RollBack()
                Success = False
            End If
            ' Close runs on every path, so no connection stays open after the call.
            con.Close()
            con = Nothing
        End Try
        Return Success
    End Function

    ''' <summary>
    ''' Returns the highest RevisedSr among memoranda still marked latest for the assessee and
    ''' half-year, or 0 when the connection does not open or any step throws.
    ''' </summary>
    Public Function GetMaxRevised_SR(ByVal AssesseeForFyearID As Integer, ByVal Period As String) As Integer


        Dim con As New ConClass(mdl_dbname)
        Dim result As Integer = 0
        Dim cmd As OleDb.OleDbCommand
        Try

            If con.Open = True Then
                cmd = New OleDb.OleDbCommand
                cmd.CommandType = CommandType.Text
                ' Only the fixed half-year label from MonthPeriod reaches the SQL, not the month
                ' list itself.
                cmd.CommandText = "Select MAX(RevisedSr)From Assessment_MEMORANDUM Where  AssesseeForFyearID = " & AssesseeForFyearID & _
                                  " and FlagC1= '" & MonthPeriod(Period) & "' And IsLatest = 1"
                ' ExecuteScalar's result is stored in an Integer; any failure in the query or the
                ' conversion lands in the Catch below.
                result = con.ExecuteScalar(cmd)

            End If

        Catch ex As Exception
            ' Any exception gives 0, the same value as when the connection does not open.
            result = 0
        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Builds a typed OleDb parameter; with this provider the name does not select a placeholder,
    ''' the order in which parameters are added does.
    ''' </summary>
    Private Function AddParameter(ByVal PName As String, _
                                  ByVal PValue As Object, ByVal PDBType As OleDb.OleDbType) As OleDb.OleDbParameter
        'Add A Parameter To A Command Object 
        Dim Prm As New OleDb.OleDbParameter(PName, PDBType)
        Prm.Value = PValue
        Return Prm
    End Function

    ''' <summary>
    ''' Filters a comma-separated id list one character at a time. Letters, quotes, minus signs and
    ''' dots are dropped, so "10, 11;12" becomes "10, 1112". Nothing in gives Nothing out.
    ''' </summary>
    Private Function SafeIdList(ByVal Value As String) As String
        'Keep only digits, commas and spaces of a list of ids
        If Value Is Nothing Then
            Return Nothing
        End If
        Dim sb As New System.Text.StringBuilder
        For Each ch As Char In Value
            ' Spaces are kept, so a list with spaces no longer matches the exact strings that
            ' MonthPeriod compares against.
            If (ch >= "0"c AndAlso ch <= "9"c) OrElse ch = ","c OrElse ch = " "c Then
                sb.Append(ch)
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Inserts one entity row and returns its new id, or 0. GetInsertQuery fills cmd from the
    ''' entity, and when it returns False nothing runs. The work happens on the caller's connection
    ''' and nothing is committed here; the caller's Finally decides.
    ''' </summary>
    Private Function InsertTable(ByVal objEntity As Entity.Entity_BaseClass, ByRef con As ConClass, ByVal TableName As String) As Integer

        Dim cmd As New OleDb.OleDbCommand
        Dim lastInsertedID As Integer = 0

        If GetInsertQuery(objEntity, cmd, TableName) Then

            If con.ExecuteNonQuery(cmd) > 0 Then

                ' The new id is read only after the insert reported at least one row.
                lastInsertedID = GetNewInsertedID(con, TableName)

                ' Unlike the other zero cases, a missing id after a successful insert writes
                ' "Failed" and a text into webex, so webex must already be set by the calling
                ' method.
                If lastInsertedID = 0 Then
                    webex.DatabaseError = "Invalid Inserted ID of " & TableName
                    webex.Message = "Failed"
                End If

            End If

        End If

        cmd = Nothing

        Return lastInsertedID

    End Function
    ''' <summary>
    ''' Inserts a row whose id nobody needs and returns the affected row count, or 0 when
    ''' GetInsertQuery declines. It never writes to webex, so callers set Message from the count.
    ''' </summary>
    Private Function InsertTable1(ByVal objEntity As Entity.Entity_BaseClass, ByRef con As ConClass, ByVal TableName As String) As Integer

        Dim cmd As New OleDb.OleDbCommand
        Dim RowsInserted As Integer = 0

        If GetInsertQuery(objEntity, cmd, TableName) Then

            ' ExecuteNonQuery's count is returned as it is; callers treat anything above 0 as
            ' success.
            RowsInserted = con.ExecuteNonQuery(cmd)

        End If

        cmd = Nothing

        Return RowsInserted

    End Function
    ''' <summary>
    ''' Saves edits to an existing return in one transaction. Heads with ID above 0 are updated and
    ''' those with ID 0 are inserted, each with the attribute row at its own index. Challans,
    ''' documents and the memorandum follow the same commit rule as Insert.
    ''' </summary>
    Public Function Update(ByVal alist_AllheadsData As ArrayList, ByVal alist_AssessMemorandom As ArrayList, _
                            ByVal alist_HeadsAttributesData As ArrayList, ByVal alist_AdvPayment_ChallanDetail As ArrayList, _
                           ByVal alist_Document_Details As ArrayList, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean

        Dim con As New ConClass(mdl_dbname)
        Dim AdvPayment_ChallanDetail As Entity.AdvPayment_ChallanDetail
        Dim AllHeadsAttributeData As Entity.AllServiceAttributesData
        Dim AllheadsData As Entity.AllServiceData
        Dim Document_Details As Entity.Document_Details
        Dim cmd As OleDb.OleDbCommand
        Dim Success As Boolean = True
        ' i walks the attribute list once per head; j walks the challan list only for heads with
        ' AllHeadsID 120, 201 or 179, as in Insert.
        Dim i As Integer = 0
        Dim j As Short = 0

        Try
            webex = Webexeption
            webex.Message = "Failed"

            If con.Open Then
                If con.BeginTransaction Then

                    Dim en As IEnumerator = alist_AllheadsData.GetEnumerator

                    Dim HeadID As Integer

                    While en.MoveNext

                        AllheadsData = en.Current
                        ' Read before i moves, so head n pairs with attribute row n; the attribute
                        ' list must be at least as long as the head list even on paths that never
                        ' use the row.
                        AllHeadsAttributeData = alist_HeadsAttributesData.Item(i)

                        i = i + 1
                        cmd = New OleDb.OleDbCommand

                        ' These heads carry a challan row, and attribute rows are not touched on
                        ' this path. An existing head (ID above 0) is updated first, then its
                        ' challan is updated or inserted by the challan's own Id; a new head is
                        ' inserted first and its fresh id goes into the challan.
                        If AllheadsData.AllHeadsID = 120 Or AllheadsData.AllHeadsID = 201 Or AllheadsData.AllHeadsID = 179 Then
                            If AllheadsData.ID > 0 Then

                                If GetUpdateQuery(AllheadsData, cmd, "AllServiceData") Then
                                    If con.ExecuteNonQuery(cmd) > 0 Then

                                        ' The challan at position j is read only after the head
                                        ' update changed a row, so a failed head update leaves j
                                        ' unchanged.
                                        AdvPayment_ChallanDetail = alist_AdvPayment_ChallanDetail.Item(j)

                                        ' A challan with Id 0 is new and gets inserted even though
                                        ' its head already exists; it keeps the AllServiceDataID
                                        ' it came with.
                                        If AdvPayment_ChallanDetail.Id > 0 Then

                                            cmd = New OleDb.OleDbCommand

                                            If GetUpdateQuery(AdvPayment_ChallanDetail, cmd, "AdvPayment_ChallanDetail") Then
                                                If con.ExecuteNonQuery(cmd) > 0 Then
                                                    webex.Message = "Success"

                                                Else
                                                    webex.Message = "Failed"

                                                End If
                                            Else
                                                webex.Message = "Failed"

                                            End If
                                        Else
                                            If InsertTable1(AdvPayment_ChallanDetail, con, "AdvPayment_ChallanDetail") > 0 Then
                                                webex.Message = "Success"

                                            Else
                                                webex.Message = "Failed"

                                            End If

                                        End If

                                        j = j + 1

                                    Else
                                        webex.Message = "Failed"

                                    End If
                                Else
                                    webex.Message = "Failed"
                                End If

                            Else

                                ' The new head id becomes the challan's AllServiceDataID; 0 means
                                ' the head insert failed and no challan is read.
                                HeadID = InsertTable(AllheadsData, con, "AllServiceData")

                                If HeadID > 0 Then

                                    AdvPayment_ChallanDetail = alist_AdvPayment_ChallanDetail.Item(j)
                                    AdvPayment_ChallanDetail.AllServiceDataID = HeadID

                                    If InsertTable1(AdvPayment_ChallanDetail, con, "AdvPayment_ChallanDetail") > 0 Then
                                        webex.Message = "Success"

                                    Else
                                        webex.Message = "Failed"

                                    End If

                                    j = j + 1

                                Else
                                    webex.Message = "Failed"

                                End If

                            End If
                        Else

                            ' Existing heads are updated here; new ones (ID 0) are inserted below.
                            If Not AllheadsData.AllHeadsID = 179 AndAlso AllheadsData.ID > 0 Then

                                If GetUpdateQuery(AllheadsData, cmd, "AllServiceData") Then

                                    If con.ExecuteNonQuery(cmd) > 0 Then

                                        webex.Message = "Success"

                                    Else
                                        webex.Message = "Failed"
                                    End If

                                Else
                                    webex.Message = "Failed"
                                End If
                            Else

                                If AllheadsData.ID > 0 Then


                                    If GetUpdateQuery(AllheadsData, cmd, "AllServiceData") Then

                                        If con.ExecuteNonQuery(cmd) > 0 Then

                                            webex.Message = "Success"

                                        Else
                                            webex.Message = "Failed"
                                        End If

                                    End If

                                Else

                                    ' A head with ID 0 is inserted, then its attribute row is
                                    ' inserted under the new id when HeadAttributesID is above 0;
                                    ' otherwise the head alone counts as success.
                                    HeadID = InsertTable(AllheadsData, con, "AllServiceData")

                                    If HeadID > 0 Then

                                        If AllHeadsAttributeData.HeadAttributesID > 0 Then
                                            AllHeadsAttributeData.AllServiceDataID = HeadID
                                            If InsertTable1(AllHeadsAttributeData, con, "AllServiceAttributesData") > 0 Then
                                                webex.Message = "Success"

                                            Else
                                                webex.Message = "Failed"

                                            End If
                                        Else

                                            webex.Message = "Success"

                                        End If
                                    Else
                                        webex.Message = "Failed"

                                    End If


                                End If
                            End If
                        End If

                        ' The loop stops at the first failed head; the steps below run only on
                        ' "Success", so Finally rolls everything back.
                        If webex.Message = "Failed" Then
                            Exit While
                        End If

                    End While

                    If webex.Message = "Success" Then
                        Dim Ien As IEnumerator = alist_Document_Details.GetEnumerator
                        While Ien.MoveNext
                            Document_Details = Ien.Current

                            ' A document with Id 0 is new and gets inserted; any other Id is
                            ' updated in place. Either kind of failure stops the loop.
                            If Document_Details.Id = 0 Then

                                If InsertTable(Document_Details, con, "Document_Details") = 0 Then
                                    webex.Message = "Failed"
                                    Exit While
                                End If
                            Else

                                ' A fresh command per update keeps parameters built by earlier
                                ' GetUpdateQuery calls out of this one.
                                cmd = New OleDb.OleDbCommand
                                If GetUpdateQuery(Document_Details, cmd, "Document_Details") Then

                                    If con.ExecuteNonQuery(cmd) = 0 Then
                                        webex.Message = "Failed"
                                        Exit While
                                    End If
                                Else
                                    webex.Message = "Failed"
                                    Exit While
                                End If
                            End If
                        End While

                    End If

                    If webex.Message = "Success" Then

                        cmd = New OleDb.OleDbCommand

                        ' Only the first memorandum entry is written, and always as an update: it
                        ' must already exist, since zero rows changed sets Failed.
                        If GetUpdateQuery(alist_AssessMemorandom.Item(0), cmd, "Assessment_MEMORANDUM") Then

                            If con.ExecuteNonQuery(cmd) > 0 Then
                                webex.Message = "Success"

                            Else
                                webex.Message = "Failed"

                            End If
                        Else
                            webex.Message = "Failed"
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
                Success = False
            End If
            con.Close()
            con = Nothing
        End Try
        Return Success
    End Function
    ''' <summary>
    ''' Loads the tables for an assessee, period and revision pair. Heads, memorandum, challan
    ''' details and documents use ReviseID, ReviseSr and IsLatest as given, while the Challan and
    ''' Challan_OtherExpense queries use a trio that may first move to a newer challan revision.
    ''' When the connection does not open or a step throws, the empty DataSet made at the start is
    ''' returned.
    ''' </summary>
    Public Function GetData(ByVal CReviseID As Integer, ByVal CReviseSr As Integer, ByVal AssesseeForFyearID As Integer, _
                            ByVal Period As String, ByVal ReviseID As Integer, ByVal ReviseSr As Integer, _
                            ByVal IsLatest As Integer) As DataSet

        Dim con As New ConClass(mdl_dbname)
        Dim cmd As OleDb.OleDbCommand
        Dim ds As New DataSet
        Dim alistQuery As New ArrayList
        Dim alistTable As New ArrayList
        ' These three start as the caller's values and change only when newer latest challans
        ' exist; they feed only the two challan queries.
        Dim MaxRevised_SR As Integer = IsLatest
        Dim RevisedRev_ID As Integer = ReviseID
        Dim RevisedRev_sr As Integer = ReviseSr

        Period = SafeIdList(Period)

        Try

            If con.Open = True Then
                cmd = New OleDb.OleDbCommand
                cmd.CommandType = CommandType.Text
                ' Challans reach the assessee through ApplicableServices, and only rows not
                ' deleted and still marked latest count toward the maximum.
                cmd.CommandText = "Select MAX(RevisedSr)From Challan Where delFlag = 0 And  ApplicableServicesID in (Select Id From ApplicableServices Where AssesseeForFyearID = " & _
                                  AssesseeForFyearID & ") And Month_QrtId in ( " & Period & ") And IsLatest = 1"
                ' DBNullConvert turns the result, which may be a database null when no challan
                ' matches, into an Integer.
                Dim maxre As Integer = UtilModule.DBNullConvert(con.ExecuteScalar(cmd), "I")

                ' Newer latest challans than the requested serial exist, so IsLatest drops to 0
                ' unless CReviseSr is that newest serial. With ReviseSr 1 and maxre 3: CReviseSr 3
                ' gives CReviseID, serial 3, latest 1; CReviseSr 2 gives CReviseID, serial 3,
                ' latest 0; CReviseSr 1 keeps ReviseID, serial 1, latest 0.
                If maxre > ReviseSr Then

                    MaxRevised_SR = 0

                    If CReviseSr > ReviseSr Then
                        RevisedRev_ID = CReviseID
                        If maxre = CReviseSr Then
                            RevisedRev_sr = CReviseSr
                            MaxRevised_SR = 1
                        Else
                            RevisedRev_sr = maxre
                        End If

                    End If

                End If

                cmd = New OleDb.OleDbCommand
                ' Heads, memorandum, challan details and documents use the caller's revision pair
                ' and IsLatest directly, not the adjusted values.
                alistQuery.Add("Select ID , AllHeadsID , Amount , MonthId , ReturnType , RevisedId , RevisedSr , IsLatest  From AllServiceData Where MonthId in ( " & Period & " ) And delFlag = 0 And AssesseeForFyearID = " & AssesseeForFyearID & " And RevisedId = " & ReviseID & " and RevisedSr= " & ReviseSr & " And IsLatest = " & IsLatest)
                alistTable.Add("AllServiceData")

                alistQuery.Add("Select ID , ServiceID , isServiceProvider , isServiceReceiver,IsAbatementClaimed    From ApplicableServices Where  AssesseeForFyearID = " & AssesseeForFyearID)
                alistTable.Add("ApplicableServices")

                alistQuery.Add("Select ID , AssesseeForFyearID , IsApplicable , Auth_Name,Place,Fil_Date,StrpName,Strp_IdNo  From Assessment_MEMORANDUM Where  AssesseeForFyearID = " & AssesseeForFyearID & " and FlagC1= '" & MonthPeriod(Period) & "' and RevisedId = " & ReviseID & " and RevisedSr= " & ReviseSr & " And IsLatest = " & IsLatest)
                alistTable.Add("Assessment_MEMORANDUM")

                alistQuery.Add("Select Id , AllServiceDataID , ChallanNo , ChallanDate ,BSRCode ,delFlag  From AdvPayment_ChallanDetail Where  AllServiceDataID in (Select ID From AllServiceData Where MonthId in ( " & Period & " ) And delFlag = 0 And AssesseeForFyearID = " & AssesseeForFyearID & " ) And  RevisedId = " & ReviseID & " and RevisedSr = " & ReviseSr & " And IsLatest = " & IsLatest)
                alistTable.Add("AdvPayment_ChallanDetail")

                alistQuery.Add("Select Id , AssesseeForFyearID , PaymentTypeID , Pay_Month ,DocumentNo ,DocumentDate  From Document_Details Where DelFlag = 0 And Pay_Month in ( " & Period & " ) And  AssesseeForFyearID = " & AssesseeForFyearID & " And RevisedId = " & ReviseID & " and RevisedSr = " & ReviseSr & " And IsLatest = " & IsLatest & " order by Pay_Month")
                alistTable.Add("Document_Details")

                alistQuery.Add("Select ID , Name  From AuthPersonDetail Where Id  = " & AssesseeForFyearID)
                alistTable.Add("AuthPersonDetail")

                alistQuery.Add("Select ID,City From Address Where Id in ( Select AddressID From AssesseeSTCAddress Where AssesseeSTCDetailID =" & AssesseeForFyearID & " )")
                alistTable.Add("Address")

                ' Left joins keep a challan even without bank, payment or tax rows, and they
                ' multiply rows: a challan with two payment rows and two tax rows appears four
                ' times.
                alistQuery.Add("SELECT Challan.Id  As ChallanId, Challan.ApplicableServicesID , Challan.ServiceType , Challan.Challan_No , BsrCode , Challan.challan_date ,Month_QrtId , Challan_PaymentDetail.Id  As PaymentDetailID ,cheque_No ,Cheque_Date , DrawnOn ,  ApplicableServices.ServiceID , ServiceTax , Edu_Cess , Higher_Edu_Cess , ServiceTax_Interest , Cess_Interest , Challan_PayModeId , Challan_TaxDetail.Id as TaxDetailId FROM (((Challan Left Join BankMaster On Challan.BSRCodeId = BankMaster.Id )  Left Join ApplicableServices On Challan.ApplicableServicesID = ApplicableServices.ID )LEFT JOIN Challan_PaymentDetail ON Challan.Id = Challan_PaymentDetail.ChallanId) LEFT JOIN Challan_TaxDetail ON Challan.Id = Challan_TaxDetail.ChallanId WHERE Challan.delFlag = 0 And  Challan.ApplicableServicesID In (Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And Challan.Month_QrtId in ( " & Period & " ) and Challan.RevisedId = " & RevisedRev_ID & " And  Challan.RevisedSr =  " & RevisedRev_sr & " And Challan.IsLatest = " & MaxRevised_SR)
                alistTable.Add("Challan")

                ' Other expenses are limited to the same adjusted challan revision as the query
                ' above.
                alistQuery.Add("Select Challan_OtherExpense.Id, Other_Amt ,AllHeadID ,ChallanId ,Remarks , Month_QrtId  From Challan Left Join Challan_OtherExpense On Challan.ID = Challan_OtherExpense.ChallanId Where ChallanId in (Select Id From Challan WHERE Challan.delFlag = 0 And  Challan.ApplicableServicesID In (Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And Challan.Month_QrtId in ( " & Period & " ) and Challan.RevisedId = " & RevisedRev_ID & " And  Challan.RevisedSr =  " & RevisedRev_sr & " And Challan.IsLatest = " & MaxRevised_SR & ")")
                alistTable.Add("Challan_OtherExpense")

                ' Every bank code not marked deleted, with no filter by assessee.
                alistQuery.Add("Select Id , BsrCode From BankMaster Where delflag = 0")
                alistTable.Add("BankMaster")

                cmd.CommandType = CommandType.Text
                ' Each query in alistQuery fills the table named at the same position in
                ' alistTable, so the two lists must grow together.
                ds = con.GetDataSet(cmd, alistQuery, alistTable)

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
    ''' Makes GetData's choice of challan revision but loads only the Challan and
    ''' Challan_OtherExpense tables, so both methods give the same challan rows for the same
    ''' arguments.
    ''' </summary>
    Public Function GetDataChallanDetail(ByVal CReviseID As Integer, ByVal CReviseSr As Integer, ByVal AssesseeForFyearID As Integer, _
                            ByVal Period As String, ByVal ReviseID As Integer, ByVal ReviseSr As Integer, _
                            ByVal IsLatest As Integer) As DataSet

        Dim con As New ConClass(mdl_dbname)
        Dim cmd As OleDb.OleDbCommand
        Dim ds As New DataSet
        Dim alistQuery As New ArrayList
        Dim alistTable As New ArrayList
        Dim MaxRevised_SR As Integer = IsLatest
        Dim RevisedRev_ID As Integer = ReviseID
        Dim RevisedRev_sr As Integer = ReviseSr

        Period = SafeIdList(Period)

        Try

            If con.Open = True Then
                cmd = New OleDb.OleDbCommand
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "Select MAX(RevisedSr)From Challan Where delFlag = 0 And  ApplicableServicesID in (Select Id From ApplicableServices Where AssesseeForFyearID = " & _
                                  AssesseeForFyearID & ") And Month_QrtId in ( " & Period & ") And IsLatest = 1"
                ' Same maximum as in GetData: the highest RevisedSr among current, undeleted
                ' challans of this assessee's services in the period.
                Dim maxre As Integer = UtilModule.DBNullConvert(con.ExecuteScalar(cmd), "I")

                If maxre > ReviseSr Then

                    MaxRevised_SR = 0

                    If CReviseSr > ReviseSr Then
                        RevisedRev_ID = CReviseID
                        If maxre = CReviseSr Then
                            RevisedRev_sr = CReviseSr
                            MaxRevised_SR = 1
                        Else
                            RevisedRev_sr = maxre
                        End If

                    End If

                End If

                cmd = New OleDb.OleDbCommand

                alistQuery.Add("SELECT Challan.Id  As ChallanId, Challan.ApplicableServicesID , Challan.ServiceType , Challan.Challan_No , BsrCode , Challan.challan_date ,Month_QrtId , Challan_PaymentDetail.Id  As PaymentDetailID ,cheque_No ,Cheque_Date , DrawnOn ,  ApplicableServices.ServiceID , ServiceTax , Edu_Cess , Higher_Edu_Cess , ServiceTax_Interest , Cess_Interest , Challan_PayModeId , Challan_TaxDetail.Id as TaxDetailId FROM (((Challan Left Join BankMaster On Challan.BSRCodeId = BankMaster.Id )  Left Join ApplicableServices On Challan.ApplicableServicesID = ApplicableServices.ID )LEFT JOIN Challan_PaymentDetail ON Challan.Id = Challan_PaymentDetail.ChallanId) LEFT JOIN Challan_TaxDetail ON Challan.Id = Challan_TaxDetail.ChallanId WHERE Challan.delFlag = 0 And  Challan.ApplicableServicesID In (Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And Challan.Month_QrtId in ( " & Period & " ) and Challan.RevisedId = " & RevisedRev_ID & " And  Challan.RevisedSr =  " & RevisedRev_sr & " And Challan.IsLatest = " & MaxRevised_SR)
                alistTable.Add("Challan")

                alistQuery.Add("Select Challan_OtherExpense.Id, Other_Amt ,AllHeadID ,ChallanId ,Remarks , Month_QrtId  From Challan Left Join Challan_OtherExpense On Challan.ID = Challan_OtherExpense.ChallanId Where ChallanId in (Select Id From Challan WHERE Challan.delFlag = 0 And  Challan.ApplicableServicesID In (Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And Challan.Month_QrtId in ( " & Period & " ) and Challan.RevisedId = " & RevisedRev_ID & " And  Challan.RevisedSr =  " & RevisedRev_sr & " And Challan.IsLatest = " & MaxRevised_SR & ")")
                alistTable.Add("Challan_OtherExpense")


                cmd.CommandType = CommandType.Text
                ds = con.GetDataSet(cmd, alistQuery, alistTable)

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
    ''' Loads the assessee's applicable services alone; no period or revision applies, and a failure
    ''' yields an empty DataSet.
    ''' </summary>
    Public Function GetDataService(ByVal AssesseeForFyearID As Integer) As DataSet

        Dim con As New ConClass(mdl_dbname)
        Dim cmd As OleDb.OleDbCommand
        Dim ds As New DataSet
        Dim alistQuery As New ArrayList
        Dim alistTable As New ArrayList

        Try

            If con.Open = True Then

                cmd = New OleDb.OleDbCommand

                alistQuery.Add("Select ID , ServiceID , isServiceProvider , isServiceReceiver    From ApplicableServices Where  AssesseeForFyearID = " & AssesseeForFyearID)
                alistTable.Add("ApplicableServices")


                ds = con.GetDataSet(cmd, alistQuery, alistTable)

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
    ''' Gathers the tables for one revision pair of an assessee and period with no IsLatest filter,
    ''' so rows already flagged as not latest are included.
    ''' </summary>
    Public Function GetDataGenXml(ByVal AssesseeForFyearID As Integer, ByVal Period As String, ByVal ReviseId As Integer, ByVal ReviseSr As Integer) As DataSet

        Dim con As New ConClass(mdl_dbname)
        Dim cmd As OleDb.OleDbCommand
        Dim ds As New DataSet
        Dim alistQuery As New ArrayList
        Dim alistTable As New ArrayList

        Period = SafeIdList(Period)

        Try

            If con.Open = True Then

                cmd = New OleDb.OleDbCommand

                ' The premises row is found through the AssesseeForFyear record, not through a
                ' premises id.
                alistQuery.Add("Select ID , LTU_CITY , PREMISES_CODE , Is_LARGE_TAXPAYER , STC_NUMBER , IsInputServiceDistributor From AssesseeSTCDetail Where Id in ( select AssesseeSTCDetailID from AssesseeForFyear Where  Id = " & AssesseeForFyearID & ")")
                alistTable.Add("AssesseeSTCDetail")

                alistQuery.Add("Select ID , ServiceID , AssesseeForFyearID , isServiceProvider , isServiceReceiver , isServiceToBeProvided , isBENEFIT_EXEMPTION_NOTIFICATION , NOTIFICATION_NUMBER , NOTIFICATION_SNO , isPROVISIONALLY_ASSESSED , PA_ORDER_NO  ,IsAbatementClaimed From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID)
                alistTable.Add("ApplicableServices")

                ' Only notification numbers not marked deleted, for any of the assessee's
                ' services.
                alistQuery.Add("Select ID , ApplicableServicesID , NotifcationNo , NotifcationYear From ExemptionNotificationNo Where DelFlag = 0 and ApplicableServicesID in ( Select ID From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ")")
                alistTable.Add("ExemptionNotificationNo")


                ' AllHeadsData takes every row up to the requested pair, highest RevisedSr first;
                ' with ReviseSr 2, rows of serial 2 come before those of serial 1.
                alistQuery.Add("Select ID , ApplicableServicesID , AllHeadsID , Amount , MonthId ,ServiceType From AllHeadsData Where MonthId in ( " & Period & " ) And delFlag = 0 And ApplicableServicesID in ( Select ID From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And RevisedId <=" & ReviseId & " And RevisedSr <=" & ReviseSr & " order by RevisedSr desc")
                alistTable.Add("AllHeadsData")

                ' The other tables match the revision pair exactly.
                alistQuery.Add("Select Id , AllServiceDataID , ChallanNo , ChallanDate ,BSRCode ,delFlag  From AdvPayment_ChallanDetail Where  AllServiceDataID in (Select ID From AllServiceData Where  MonthId in ( " & Period & " ) And delFlag = 0 And AssesseeForFyearID = " & AssesseeForFyearID & " )And  RevisedId = " & ReviseId & " and RevisedSr = " & ReviseSr)
                alistTable.Add("AdvPayment_ChallanDetail")

                alistQuery.Add("Select ID , AllHeadsID , Amount , MonthId  From AllServiceData Where MonthId in ( " & Period & " ) And delFlag = 0 And AssesseeForFyearID = " & AssesseeForFyearID & " And RevisedId = " & ReviseId & " and RevisedSr= " & ReviseSr)
                alistTable.Add("AllServiceData")

                alistQuery.Add("Select ID , AssesseeForFyearID , IsApplicable , Auth_Name,Place,Fil_Date,StrpName,Strp_IdNo  From Assessment_MEMORANDUM Where  AssesseeForFyearID = " & AssesseeForFyearID & " and FlagC1= '" & MonthPeriod(Period) & "' and RevisedId = " & ReviseId & " and RevisedSr= " & ReviseSr)
                alistTable.Add("Assessment_MEMORANDUM")

                alistQuery.Add("Select Id , AssesseeForFyearID , PaymentTypeID , Pay_Month ,DocumentNo ,DocumentDate  From Document_Details Where DelFlag = 0 And Pay_Month in ( " & Period & " ) And  AssesseeForFyearID = " & AssesseeForFyearID & " and RevisedId = " & ReviseId & " and RevisedSr = " & ReviseSr & " order by Pay_Month ")
                alistTable.Add("Document_Details")

                ' Same left-join challan query as GetData, filtered by the caller's pair with no
                ' IsLatest condition.
                alistQuery.Add("SELECT Challan.Id  As ChallanId, Challan.ApplicableServicesID , Challan.ServiceType , Challan.Challan_No , BsrCode , Challan.challan_date ,Month_QrtId , Challan_PaymentDetail.Id  As PaymentDetailID ,cheque_No ,Cheque_Date , DrawnOn ,  ApplicableServices.ServiceID , ServiceTax , Edu_Cess , Higher_Edu_Cess , ServiceTax_Interest , Cess_Interest , Challan_PayModeId , Challan_TaxDetail.Id as TaxDetailId FROM (((Challan Left Join BankMaster On Challan.BSRCodeId = BankMaster.Id )  Left Join ApplicableServices On Challan.ApplicableServicesID = ApplicableServices.ID )LEFT JOIN Challan_PaymentDetail ON Challan.Id = Challan_PaymentDetail.ChallanId) LEFT JOIN Challan_TaxDetail ON Challan.Id = Challan_TaxDetail.ChallanId WHERE Challan.delFlag = 0 And  Challan.ApplicableServicesID In (Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And Challan.Month_QrtId in ( " & Period & " ) and Challan.RevisedId = " & ReviseId & " And  Challan.RevisedSr =  " & ReviseSr)
                alistTable.Add("Challan")

                alistQuery.Add("Select Challan_OtherExpense.Id, Other_Amt ,AllHeadID ,ChallanId ,Remarks , Month_QrtId  From Challan Left Join Challan_OtherExpense On Challan.ID = Challan_OtherExpense.ChallanId Where ChallanId in (Select Id From Challan WHERE Challan.delFlag = 0 And  Challan.ApplicableServicesID In (Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And Challan.Month_QrtId in ( " & Period & " ) and Challan.RevisedId = " & ReviseId & " And  Challan.RevisedSr =  " & ReviseSr & ")")
                alistTable.Add("Challan_OtherExpense")

                cmd.CommandType = CommandType.Text
                ds = con.GetDataSet(cmd, alistQuery, alistTable)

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
    ''' Removes a document row for good, not by setting DelFlag. A deleted row sets Message to
    ''' "Success" and commits; zero rows deleted sets Failed and rolls back.
    ''' </summary>
    Public Function DeleteDoc(ByVal id As Integer, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean

        ' Stays True unless Finally sees a Message other than "Success".
        Dim cmd As OleDb.OleDbCommand
        Dim Success As Boolean = True
        Dim con As New ConClass(mdl_dbname)

        Try
            webex = Webexeption
            webex.Message = "Failed"

            If con.Open Then

                If con.BeginTransaction Then

                    cmd = New OleDb.OleDbCommand

                    cmd.CommandType = CommandType.Text

                    ' Matches on the row id alone; no assessee or revision check applies.
                    cmd.CommandText = "Delete From Document_Details Where id =" & id
                    ' Zero rows deleted and an exception both end in rollback and False, because
                    ' only "Success" commits.
                    If con.ExecuteNonQuery(cmd) = 0 Then
                        webex.Message = "Failed"
                    Else
                        webex.Message = "Success"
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
                Success = False
            End If
            con.Close()
            con = Nothing
        End Try
        Return Success
    End Function
    ''' <summary>
    ''' Counts every memorandum row in the file, across assessees, periods and revisions, including
    ''' rows no longer marked latest; gives 0 when the connection does not open or the query throws.
    ''' </summary>
    Public Function RecordCountForDemo() As Integer


        Dim cmd As OleDb.OleDbCommand
        Dim con As New ConClass(mdl_dbname)
        Dim ds As New DataSet
        Dim list As New ArrayList
        Dim list1 As New ArrayList


        Dim x As Integer = 0
        Try

            If con.Open = True Then

                cmd = New OleDb.OleDbCommand
                cmd.CommandType = CommandType.Text

                cmd.CommandText = "Select count(ID) from Assessment_MEMORANDUM"
                x = UtilModule.DBNullConvert(con.ExecuteScalar(cmd), "I")


            End If

        Catch ex As Exception
        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return x

    End Function

    ''' <summary>
    ''' Loads the tables for a period by serial only: RevisedId and IsLatest are not filtered, so
    ''' rows with any revision id that share RevisedSr appear.
    ''' </summary>
    Public Function GetDataRevise(ByVal AssesseeForFyearID As Integer, ByVal Period As String, ByVal RevisedSr As Integer) As DataSet


        Dim con As New ConClass(mdl_dbname)
        Dim cmd As OleDb.OleDbCommand
        Dim ds As New DataSet
        Dim alistQuery As New ArrayList
        Dim alistTable As New ArrayList

        Period = SafeIdList(Period)

        Try

            If con.Open = True Then

                cmd = New OleDb.OleDbCommand

                ' Unlike GetData, the heads of every revision id with this serial are returned,
                ' together with their IsLatest values.
                alistQuery.Add("Select ID , AllHeadsID , Amount , MonthId , ReturnType , RevisedId , RevisedSr , IsLatest   From AllServiceData Where MonthId in ( " & Period & " ) And delFlag = 0 And AssesseeForFyearID = " & AssesseeForFyearID & " and RevisedSr = " & RevisedSr & "")
                alistTable.Add("AllServiceData")

                alistQuery.Add("Select ID , ServiceID , isServiceProvider , isServiceReceiver,IsAbatementClaimed    From ApplicableServices Where  AssesseeForFyearID = " & AssesseeForFyearID)
                alistTable.Add("ApplicableServices")

                alistQuery.Add("Select ID , AssesseeForFyearID , IsApplicable , Auth_Name,Place,Fil_Date,StrpName,Strp_IdNo  From Assessment_MEMORANDUM Where  AssesseeForFyearID = " & AssesseeForFyearID & " and FlagC1= '" & MonthPeriod(Period) & "' and RevisedSr = " & RevisedSr & "")
                alistTable.Add("Assessment_MEMORANDUM")

                alistQuery.Add("Select Id , AllServiceDataID , ChallanNo , ChallanDate ,BSRCode ,delFlag  From AdvPayment_ChallanDetail Where  AllServiceDataID in (Select ID From AllServiceData Where MonthId in ( " & Period & " ) And delFlag = 0 And AssesseeForFyearID = " & AssesseeForFyearID & " ) and RevisedSr = " & RevisedSr & "")
                alistTable.Add("AdvPayment_ChallanDetail")

                alistQuery.Add("Select Id , AssesseeForFyearID , PaymentTypeID , Pay_Month ,DocumentNo ,DocumentDate  From Document_Details Where DelFlag = 0 And Pay_Month in ( " & Period & " ) And  AssesseeForFyearID = " & AssesseeForFyearID & " and RevisedSr = " & RevisedSr & " order by Pay_Month")
                alistTable.Add("Document_Details")

                alistQuery.Add("Select ID , Name  From AuthPersonDetail Where Id  = " & AssesseeForFyearID)
                alistTable.Add("AuthPersonDetail")

                alistQuery.Add("Select ID,City From Address Where Id in ( Select AddressID From AssesseeSTCAddress Where AssesseeSTCDetailID =" & AssesseeForFyearID & " )")
                alistTable.Add("Address")

                ' Challans here carry no revision filter at all, so every undeleted challan of the
                ' assessee's services in the period is returned.
                alistQuery.Add("SELECT Challan.Id  As ChallanId, Challan.ApplicableServicesID , Challan.ServiceType , Challan.Challan_No , BsrCode , Challan.challan_date ,Month_QrtId , Challan_PaymentDetail.Id  As PaymentDetailID ,cheque_No ,Cheque_Date , DrawnOn ,  ApplicableServices.ServiceID , ServiceTax , Edu_Cess , Higher_Edu_Cess , ServiceTax_Interest , Cess_Interest , Challan_PayModeId , Challan_TaxDetail.Id as TaxDetailId FROM (((Challan Left Join BankMaster On Challan.BSRCodeId = BankMaster.Id )  Left Join ApplicableServices On Challan.ApplicableServicesID = ApplicableServices.ID )LEFT JOIN Challan_PaymentDetail ON Challan.Id = Challan_PaymentDetail.ChallanId) LEFT JOIN Challan_TaxDetail ON Challan.Id = Challan_TaxDetail.ChallanId WHERE Challan.delFlag = 0 And  Challan.ApplicableServicesID In (Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And Challan.Month_QrtId in ( " & Period & " )  ")
                alistTable.Add("Challan")

                alistQuery.Add("Select Challan_OtherExpense.Id, Other_Amt ,AllHeadID ,ChallanId ,Remarks , Month_QrtId  From Challan Left Join Challan_OtherExpense On Challan.ID = Challan_OtherExpense.ChallanId Where ChallanId in (Select Id From Challan WHERE Challan.delFlag = 0 And  Challan.ApplicableServicesID In (Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And Challan.Month_QrtId in ( " & Period & " ))")
                alistTable.Add("Challan_OtherExpense")

                alistQuery.Add("Select Id , BsrCode From BankMaster Where delflag = 0")
                alistTable.Add("BankMaster")


                cmd.CommandType = CommandType.Text
                ds = con.GetDataSet(cmd, alistQuery, alistTable)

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
    ''' Sets IsLatest to 0 on one row per entity, across heads, memoranda, challan details and
    ''' documents, by each entity's id. Entities with id 0 are skipped. Any update that changes a
    ''' row sets "Success", a row left unchanged never sets "Failed", and all four lists are walked
    ''' in full before Finally decides.
    ''' </summary>
    Public Function Updaterevice(ByVal alist_AllheadsData As ArrayList, ByVal alist_AssessMemorandom As ArrayList, _
                           ByVal alist_AdvPayment_ChallanDetail As ArrayList, _
                           ByVal alist_Document_Details As ArrayList, ByVal alist_Challan As ArrayList, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean

        Dim con As New ConClass(mdl_dbname)
        Dim AdvPayment_ChallanDetail As Entity.AdvPayment_ChallanDetail
        Dim AllheadsData As Entity.AllServiceData
        Dim Assessment_MEMORANDUM As Entity.Assessment_MEMORANDUM
        Dim Document_Details As Entity.Document_Details
        Dim cmd As OleDb.OleDbCommand
        Dim Success As Boolean = True

        Try
            webex = Webexeption
            webex.Message = "Failed"

            If con.Open Then
                If con.BeginTransaction Then

                    Dim en As IEnumerator = alist_AllheadsData.GetEnumerator

                    While en.MoveNext

                        AllheadsData = en.Current

                        cmd = New OleDb.OleDbCommand

                        ' Only entities with an id above 0 can match a stored row; others are
                        ' passed over without touching Message.
                        If AllheadsData.ID > 0 Then

                            cmd.CommandType = CommandType.Text
                            cmd.CommandText = "Update AllServiceData set IsLatest=0 where id =" & AllheadsData.ID
                            If con.ExecuteNonQuery(cmd) > 0 Then
                                webex.Message = "Success"

                            End If
                        End If
                    End While

                    Dim MEi As IEnumerator = alist_AssessMemorandom.GetEnumerator
                    Dim AssessID As Integer

                    While MEi.MoveNext

                        Assessment_MEMORANDUM = MEi.Current
                        AssessID = Assessment_MEMORANDUM.ID


                        ' Memoranda follow the same rule as heads: id 0 is skipped and a changed
                        ' row sets "Success".
                        If AssessID > 0 Then

                            cmd = New OleDb.OleDbCommand
                            cmd.CommandType = CommandType.Text
                            cmd.CommandText = "Update Assessment_MEMORANDUM set IsLatest=0 where id =" & AssessID
                            If con.ExecuteNonQuery(cmd) > 0 Then
                                webex.Message = "Success"
                            End If

                        End If

                    End While


                    Dim APi As IEnumerator = alist_AdvPayment_ChallanDetail.GetEnumerator

                    While APi.MoveNext

                        AdvPayment_ChallanDetail = APi.Current

                        ' Challan rows are flagged one statement per id, in list order.
                        If AdvPayment_ChallanDetail.Id > 0 Then

                            cmd = New OleDb.OleDbCommand
                            cmd.CommandType = CommandType.Text
                            cmd.CommandText = "Update AdvPayment_ChallanDetail set IsLatest=0 where id =" & AdvPayment_ChallanDetail.Id
                            If con.ExecuteNonQuery(cmd) > 0 Then
                                webex.Message = "Success"
                            End If

                        End If
                    End While

                    Dim Doci As IEnumerator = alist_Document_Details.GetEnumerator

                    While Doci.MoveNext

                        Document_Details = Doci.Current

                        ' Documents end the sequence; a changed row here still leaves "Success"
                        ' even if every earlier list changed nothing.
                        If Document_Details.Id > 0 Then

                            cmd = New OleDb.OleDbCommand
                            cmd.CommandType = CommandType.Text
                            cmd.CommandText = "Update Document_Details set IsLatest=0 where id =" & Document_Details.Id
                            If con.ExecuteNonQuery(cmd) > 0 Then
                                webex.Message = "Success"
                            End If

                        End If
                    End While
                End If

            End If


        Catch ex As Exception
            webex.Message = "Failed"
            webex.DatabaseError = ex.Message
        Finally

            ' When no row was updated at all, Message stays "Failed" and the call rolls back.
            If webex.Message = "Success" Then
                con.Commit()
            Else
                con.RollBack()
                Success = False
            End If
            con.Close()
            con = Nothing
        End Try
        Return Success
    End Function
    ''' <summary>
    ''' Loads the report tables for one revision pair and one premises. Tables tied to the assessee
    ''' use AssesseeForFyearID, while the AssesseeSTCDetail, Address, AuthPersonDetail, Mobile and
    ''' Telephone rows are reached through Premiseid via the AssesseeSTC link tables.
    ''' </summary>
    Public Function GetReportData(ByVal ReviseID As Integer, ByVal ReviseSr As Integer, ByVal AssesseeForFyearID As Integer, ByVal Period As String, ByVal Premiseid As Integer) As DataSet


        Dim con As New ConClass(mdl_dbname)
        Dim cmd As OleDb.OleDbCommand
        Dim ds As New DataSet
        Dim alistQuery As New ArrayList
        Dim alistTable As New ArrayList

        Period = SafeIdList(Period)

        Try

            If con.Open = True Then

                cmd = New OleDb.OleDbCommand

                ' Heads, memorandum, documents, challan details and challans all match the
                ' revision pair exactly, with no IsLatest condition.
                alistQuery.Add("Select ID,AssesseeForFyearID,AllHeadsID,Amount,MonthId  From AllServiceData Where MonthId in ( " & Period & " ) And delFlag = 0 And AssesseeForFyearID = " & AssesseeForFyearID & " And RevisedId = " & ReviseID & " and RevisedSr= " & ReviseSr)
                alistTable.Add("AllServiceData")

                alistQuery.Add("Select Id,AssesseeForFyearID,ServiceID,isServiceProvider,isServiceReceiver,isServiceToBeProvided,isBENEFIT_EXEMPTION_NOTIFICATION,NOTIFICATION_NUMBER,NOTIFICATION_SNO,isPROVISIONALLY_ASSESSED,PA_ORDER_NO,IsAbatementClaimed From ApplicableServices Where  AssesseeForFyearID = " & AssesseeForFyearID)
                alistTable.Add("ApplicableServices")

                alistQuery.Add("Select ID,ApplicableServicesID,NotifcationNo,NotifcationYear  From ExemptionNotificationNo Where  ApplicableServicesID in (Select Id  From ApplicableServices Where  AssesseeForFyearID = " & AssesseeForFyearID & ")")
                alistTable.Add("ExemptionNotificationNo")

                alistQuery.Add("Select ID , AssesseeForFyearID , IsApplicable , Auth_Name,Place,Fil_Date,StrpName,Strp_IdNo , RevisedSr From Assessment_MEMORANDUM Where  AssesseeForFyearID = " & AssesseeForFyearID & " and FlagC1= '" & MonthPeriod(Period) & "' and RevisedId = " & ReviseID & " and RevisedSr= " & ReviseSr)
                alistTable.Add("Assessment_MEMORANDUM")

                ' Head history up to the requested pair, highest RevisedSr first, as in
                ' GetDataGenXml.
                alistQuery.Add("Select ID,ApplicableServicesID,AllHeadsID,Amount,MonthId,ServiceType  From AllHeadsData Where ApplicableServicesID in (Select Id from ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And MonthId in ( " & Period & " ) And RevisedId <=" & ReviseID & " And RevisedSr <=" & ReviseSr & " order by RevisedSr desc")
                alistTable.Add("AllHeadsData")

                alistQuery.Add("Select Id,AssesseeForFyearID,PaymentTypeID,Pay_Month,DocumentNo,DocumentDate  From Document_Details Where  Pay_Month in ( " & Period & " ) And  AssesseeForFyearID = " & AssesseeForFyearID & " and RevisedId = " & ReviseID & " and RevisedSr = " & ReviseSr & " order by Pay_Month ")
                alistTable.Add("Document_Details")

                alistQuery.Add("Select ChallanNo,ChallanDate,BSRCode,AllServiceDataID  From AdvPayment_ChallanDetail where AllServiceDataID in (Select ID From AllServiceData Where MonthId in ( " & Period & " ) And delFlag = 0 And AssesseeForFyearID = " & AssesseeForFyearID & " )And  RevisedId = " & ReviseID & " and RevisedSr = " & ReviseSr)
                alistTable.Add("AdvPayment_ChallanDetail")

                ' The premises row is read by Premiseid directly, while the link tables below map
                ' the same id to contact rows.
                alistQuery.Add("Select ID,Is_LARGE_TAXPAYER,PREMISES_CODE,STC_NUMBER,IsInputServiceDistributor,LTU_CITY From AssesseeSTCDetail  Where Id = " & Premiseid)
                alistTable.Add("AssesseeSTCDetail")

                alistQuery.Add("Select ID,HouseNo,Building,Area,City,Pin,StateId,email From Address Where Id in ( Select AddressID From AssesseeSTCAddress Where AssesseeSTCDetailID = " & Premiseid & ")")
                alistTable.Add("Address")

                alistQuery.Add("Select id,Name From AuthPersonDetail Where Id in ( Select AuthPersonDetailId From AssesseeSTCAuthPerson Where AssesseeSTCDetailID = " & Premiseid & ")")
                alistTable.Add("AuthPersonDetail")

                alistQuery.Add("Select id,mobilenumber From Mobile Where Id in ( Select MobileID From AssesseeSTCMobile Where AssesseeSTCDetailID = " & Premiseid & ")")
                alistTable.Add("Mobile")

                alistQuery.Add("Select id,Std,phone From Telephone Where Id in ( Select TelephoneID From AssesseeSTCTelephone Where AssesseeSTCDetailID = " & Premiseid & ")")
                alistTable.Add("Telephone")

                alistQuery.Add("SELECT Challan.Id  As ChallanId, Challan.ApplicableServicesID , Challan.ServiceType , Challan.Challan_No , BsrCode , Challan.challan_date ,Month_QrtId , Challan_PaymentDetail.Id  As PaymentDetailID ,cheque_No ,Cheque_Date , DrawnOn ,  ApplicableServices.ServiceID , ServiceTax , Edu_Cess , Higher_Edu_Cess , ServiceTax_Interest , Cess_Interest , Challan_PayModeId , Challan_TaxDetail.Id as TaxDetailId FROM (((Challan Left Join BankMaster On Challan.BSRCodeId = BankMaster.Id )  Left Join ApplicableServices On Challan.ApplicableServicesID = ApplicableServices.ID )LEFT JOIN Challan_PaymentDetail ON Challan.Id = Challan_PaymentDetail.ChallanId) LEFT JOIN Challan_TaxDetail ON Challan.Id = Challan_TaxDetail.ChallanId WHERE Challan.delFlag = 0 And  Challan.ApplicableServicesID In (Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And Challan.Month_QrtId in ( " & Period & " ) and Challan.RevisedId = " & ReviseID & " And  Challan.RevisedSr =  " & ReviseSr)
                alistTable.Add("Challan")

                alistQuery.Add("Select Challan_OtherExpense.Id, Other_Amt ,AllHeadID ,ChallanId ,Remarks , Month_QrtId  From Challan Left Join Challan_OtherExpense On Challan.ID = Challan_OtherExpense.ChallanId Where ChallanId in (Select Id From Challan WHERE Challan.delFlag = 0 And  Challan.ApplicableServicesID In (Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And Challan.Month_QrtId in ( " & Period & " ) and Challan.RevisedId = " & ReviseID & " And  Challan.RevisedSr =  " & ReviseSr & ")")
                alistTable.Add("Challan_OtherExpense")

                cmd.CommandType = CommandType.Text
                ds = con.GetDataSet(cmd, alistQuery, alistTable)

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
    ''' Loads a subset of GetReportData's tables: the same head, memorandum, premises, address,
    ''' AuthPersonDetail, Mobile and Telephone queries, without services, exemption notifications,
    ''' head history, documents, challan details or challans.
    ''' </summary>
    Public Function GetReportDataISDonly(ByVal ReviseID As Integer, ByVal ReviseSr As Integer, ByVal AssesseeForFyearID As Integer, ByVal Period As String, ByVal Premiseid As Integer) As DataSet


        Dim con As New ConClass(mdl_dbname)
        Dim cmd As OleDb.OleDbCommand
        Dim ds As New DataSet
        Dim alistQuery As New ArrayList
        Dim alistTable As New ArrayList

        Period = SafeIdList(Period)

        Try

            If con.Open = True Then

                cmd = New OleDb.OleDbCommand

                ' Heads for the exact revision pair, with no IsLatest condition.
                alistQuery.Add("Select ID,AssesseeForFyearID,AllHeadsID,Amount,MonthId  From AllServiceData Where MonthId in ( " & Period & " ) And delFlag = 0 And AssesseeForFyearID = " & AssesseeForFyearID & " And RevisedId = " & ReviseID & " and RevisedSr= " & ReviseSr)
                alistTable.Add("AllServiceData")

                alistQuery.Add("Select ID , AssesseeForFyearID , IsApplicable , Auth_Name,Place,Fil_Date,StrpName,Strp_IdNo , RevisedSr From Assessment_MEMORANDUM Where  AssesseeForFyearID = " & AssesseeForFyearID & " and FlagC1= '" & MonthPeriod(Period) & "' and RevisedId = " & ReviseID & " and RevisedSr= " & ReviseSr)
                alistTable.Add("Assessment_MEMORANDUM")

                alistQuery.Add("Select ID,Is_LARGE_TAXPAYER,PREMISES_CODE,STC_NUMBER,IsInputServiceDistributor,LTU_CITY From AssesseeSTCDetail  Where Id = " & Premiseid)
                alistTable.Add("AssesseeSTCDetail")

                alistQuery.Add("Select ID,HouseNo,Building,Area,City,Pin,StateId,email From Address Where Id in ( Select AddressID From AssesseeSTCAddress Where AssesseeSTCDetailID = " & Premiseid & ")")
                alistTable.Add("Address")

                alistQuery.Add("Select id,Name From AuthPersonDetail Where Id in ( Select AuthPersonDetailId From AssesseeSTCAuthPerson Where AssesseeSTCDetailID = " & Premiseid & ")")
                alistTable.Add("AuthPersonDetail")

                alistQuery.Add("Select id,mobilenumber From Mobile Where Id in ( Select MobileID From AssesseeSTCMobile Where AssesseeSTCDetailID = " & Premiseid & ")")
                alistTable.Add("Mobile")

                alistQuery.Add("Select id,Std,phone From Telephone Where Id in ( Select TelephoneID From AssesseeSTCTelephone Where AssesseeSTCDetailID = " & Premiseid & ")")
                alistTable.Add("Telephone")

                cmd.CommandType = CommandType.Text
                ds = con.GetDataSet(cmd, alistQuery, alistTable)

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
    ''' Maps an exact month list to a half-year label: "4,5,6,7,8,9" gives "H1" and "10,11,12,1,2,3"
    ''' gives "H2". Any other text, including the same months with spaces or in another order, falls
    ''' off the end and returns Nothing.
    ''' </summary>
    Public Function MonthPeriod(ByVal Period As String) As String
        If Period = "4,5,6,7,8,9" Then
            Return "H1"

        ElseIf Period = "10,11,12,1,2,3" Then
            Return "H2"
        End If
    End Function

#Region "IDisposable Support"
    ''' <summary>
    ''' Set once Dispose has run; the fields hold no connection or handle, so disposing changes
    ''' nothing else.
    ''' </summary>
    Private disposedValue As Boolean = False ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The disposing branch is empty, so a first and a repeated call differ only in the flag.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
