''' <summary>Returns, per-service heads and revisions.</summary>
Public Class ReturnTests

    Private Const H1 As String = "4,5,6,7,8,9", H2 As String = "10,11,12,1,2,3"
    Private ReadOnly Facade As New GetRemotClassObject
    Private ReadOnly Comp As Integer
    ''' <summary>
    ''' The four tables whose row counts most tests compare, in this order.
    ''' </summary>
    Private Shared ReadOnly Parts() As String = {"AllServiceData", "Assessment_MEMORANDUM", "AdvPayment_ChallanDetail", "Document_Details"}

    ''' <summary>A company whose premise, year row (AssesseeForFyearID) and service are all Id 1.</summary>
    Public Sub New()
        Comp = NewCompany(Facade)
        Dim prem As New ArrayList From {New Entity.AssesseeSTCDetail, New Entity.AssesseeForFyear With {.Fyear = 2008}, New Entity.Address, New Entity.AssesseeSTCAddress, New Entity.Telephone, New Entity.AssesseeSTCTelephone, New Entity.Mobile, New Entity.AssesseeSTCMobile, New Entity.AuthPersonDetail, New Entity.AssesseeSTCAuthPerson, New Entity.EfilingloginDetail, New Entity.AssesseeSTCefilingDetails}
        ' Each instance registers its own company, so every test starts with this one premise,
        ' year 2008 and service 5.
        Assert.True(Facade.Permisses_Insert(prem, New ArrayList From {New Entity.ApplicableServices With {.ServiceID = 5}}, Comp, NewOutcome()))
    End Sub

    ''' <summary>Heads 47 and 120 (with a challan, unless told), a memorandum (unless told), two documents as revision (id, sr); prevId -1: an original.</summary>
    Private Function Save(ByVal period As String, ByVal id As Integer, ByVal sr As Integer, ByVal prevId As Integer, ByVal prevSr As Integer, Optional ByVal challan As Boolean = True, Optional ByVal memorandum As Boolean = True) As Boolean
        ' m is the first month of the period, 4 for H1 and 10 for H2. t is "o" for serial 0 and
        ' "r" for any other serial.
        Dim m As Integer = CInt(period.Split(","c)(0)), t As String = If(sr = 0, "o", "r")
        ' challan:=False only changes the second head from 120 to 48. The challan list below is
        ' passed either way.
        Dim heads As New ArrayList From {New Entity.AllServiceData With {.AssesseeForFyearID = 1, .AllHeadsID = 47, .Amount = 100, .MonthId = m, .ReturnType = t, .RevisedId = id, .RevisedSr = sr}, New Entity.AllServiceData With {.AssesseeForFyearID = 1, .AllHeadsID = If(challan, 120, 48), .Amount = 12, .MonthId = m, .ReturnType = t, .RevisedId = id, .RevisedSr = sr}}
        ' FlagC1 is "H1" only when the period text equals H1; any other text gives "H2".
        Dim memo As New ArrayList From {New Entity.Assessment_MEMORANDUM With {.AssesseeForFyearID = 1, .FlagC1 = If(period = H1, "H1", "H2"), .ReturnType = t, .RevisedId = id, .RevisedSr = sr}}
        If Not memorandum Then memo.Clear()
        ' Two documents, for months m and m + 1; for H1 these are 4 and 5.
        Dim docs As New ArrayList From {New Entity.Document_Details With {.AssesseeForFyearID = 1, .Pay_Month = m, .DocumentNo = "D1", .RevisedId = id, .RevisedSr = sr}, New Entity.Document_Details With {.AssesseeForFyearID = 1, .Pay_Month = m + 1, .DocumentNo = "D2", .RevisedId = id, .RevisedSr = sr}}
        ' prevId and prevSr name the revision this save replaces. The last list is passed empty.
        Return Facade.St3Returns_Insert(1, period, prevId, prevSr, heads, New ArrayList From {New Entity.AllServiceAttributesData With {.HeadAttributesID = 3}, New Entity.AllServiceAttributesData},
            memo, New ArrayList From {New Entity.AdvPayment_ChallanDetail With {.ChallanNo = "C1", .RevisedId = id, .RevisedSr = sr}}, docs, New ArrayList, Comp, NewOutcome())
    End Function

    Private Shared Function NewOutcome() As BrasatiaException.BrasatiaException
        Return New BrasatiaException.BrasatiaException
    End Function

    Private Function Read(ByVal period As String, ByVal id As Integer, ByVal sr As Integer, ByVal latest As Integer) As DataSet
        Return Facade.St3Returns_GetData(id, sr, 1, Comp, period, id, sr, latest)
    End Function

    Private Shared Function Counts(ByVal ds As DataSet, ParamArray tables() As String) As Integer()
        Return tables.Select(Function(n) ds.Tables(n).Rows.Count).ToArray
    End Function

    <Fact>
    Public Sub SavingAReturnWritesHeadsChallanMemorandumAndDocuments()
        Assert.False(Save(H1, 0, 0, -1, 0, memorandum:=False))
        Assert.Equal({0, 0, 0, 0}, Counts(Read(H1, 0, 0, 1), Parts))
        Assert.True(Save(H1, 0, 0, -1, 0))
        ' Two heads, one memorandum, one challan and two documents: everything the Save helper
        ' wrote.
        Assert.Equal({2, 1, 1, 2}, Counts(Read(H1, 0, 0, 1), Parts))
        Dim none As New ArrayList
        Assert.False(Facade.St3Returns_Insert(1, H1, -1, 0, none, none, none, none, none, none, NoCompany, Done()))
    End Sub

    <Fact>
    Public Sub TheOtherReadsOfAReturnFindItsRows()
        Save(H1, 0, 0, -1, 0)
        Assert.Equal(1, Facade.St3Returns_GetDataService(1, Comp).Tables("ApplicableServices").Rows.Count)
        ' The advance-payment challan was written to AdvPayment_ChallanDetail, and these two
        ' tables have no rows for the return.
        Assert.Equal({0, 0}, Counts(Facade.St3Returns_GetDataChallanDetail(0, 0, 1, Comp, H1, 0, 0, 1), "Challan", "Challan_OtherExpense"))
        Assert.Equal({2, 1, 1, 2}, Counts(Facade.St3Returns_GetReportData(0, 0, 1, Comp, H1, 1), Parts))
        Assert.Equal({2, 1, 1}, Counts(Facade.St3Returns_GetReportDataISDOnly(0, 0, 1, Comp, H1, 1), "AllServiceData", "Assessment_MEMORANDUM", "AssesseeSTCDetail"))
        Assert.Equal({2, 1, 1, 2}, Counts(Facade.St3Returns_GetDataGenXml(1, Comp, H1, 0, 0), Parts))
    End Sub

    <Fact>
    Public Sub EditingAReturnUpdatesItsRows()
        Save(H1, 0, 0, -1, 0)
        Dim ds As DataSet = Read(H1, 0, 0, 1), heads As New ArrayList
        For Each r As DataRow In ds.Tables("AllServiceData").Rows
            ' Each head keeps the Id of its saved row, so the update rewrites it to an amount of
            ' 5.
            heads.Add(New Entity.AllServiceData With {.Id = r("ID"), .AssesseeForFyearID = 1, .AllHeadsID = r("AllHeadsID"), .Amount = 5, .MonthId = 4, .ReturnType = "o"})
        Next
        Dim ch As DataRow = ds.Tables("AdvPayment_ChallanDetail").Rows(0), memo As New Entity.Assessment_MEMORANDUM With {.Id = ds.Tables("Assessment_MEMORANDUM").Rows(0)("ID"), .AssesseeForFyearID = 1, .FlagC1 = "H1", .ReturnType = "o", .Place = "Pune"}
        Dim doc As New Entity.Document_Details With {.Id = ds.Tables("Document_Details").Rows(0)("Id"), .AssesseeForFyearID = 1, .Pay_Month = 4, .DocumentNo = "D9"}
        Dim attrs As New ArrayList From {New Entity.AllServiceAttributesData, New Entity.AllServiceAttributesData, New Entity.AllServiceAttributesData With {.HeadAttributesID = 3}}
        Dim challans As New ArrayList From {New Entity.AdvPayment_ChallanDetail With {.Id = ch("Id"), .AllServiceDataID = ch("AllServiceDataID"), .ChallanNo = "C9"}}
        ' Without its memorandum the edit is not saved at all.
        Assert.False(Facade.St3Returns_Update(heads, New ArrayList, attrs, challans, New ArrayList From {doc}, Comp, NewOutcome()))
        ' The amount is still 100, so not even the heads of the failed edit were kept.
        Assert.Equal(100.0, Read(H1, 0, 0, 1).Tables("AllServiceData").Rows(0)("Amount"))
        ' A head with Id 0 is a new one.
        heads.Add(New Entity.AllServiceData With {.AssesseeForFyearID = 1, .AllHeadsID = 48, .Amount = 7, .MonthId = 4, .ReturnType = "o"})
        Assert.True(Facade.St3Returns_Update(heads, New ArrayList From {memo}, attrs, challans, New ArrayList From {doc}, Comp, NewOutcome()))
        ds = Read(H1, 0, 0, 1)
        ' A single string checks the three head amounts (5, 5 and 7), the challan number, the
        ' place and the document number together.
        Assert.Equal("5 5 7 C9 Pune D9", String.Join(" ", ds.Tables("AllServiceData").Rows(0)("Amount"), ds.Tables("AllServiceData").Rows(1)("Amount"), ds.Tables("AllServiceData").Rows(2)("Amount"), ds.Tables("AdvPayment_ChallanDetail").Rows(0)("ChallanNo"), ds.Tables("Assessment_MEMORANDUM").Rows(0)("Place"), ds.Tables("Document_Details").Rows(0)("DocumentNo")))
        Assert.False(Facade.St3Returns_Update(heads, New ArrayList From {memo}, attrs, challans, New ArrayList From {doc}, NoCompany, Done()))
        ' A memorandum that can't be written keeps the whole edit out.
        memo.Place = Nothing
        CType(heads(0), Entity.AllServiceData).Amount = 8
        Assert.False(Facade.St3Returns_Update(heads, New ArrayList From {memo}, attrs, challans, New ArrayList From {doc}, Comp, NewOutcome()))
        ' Still 5 and not 8, so the heads were rolled back along with the unwritable memorandum.
        Assert.Equal(5.0, Read(H1, 0, 0, 1).Tables("AllServiceData").Rows(0)("Amount"))
    End Sub

    <Fact>
    Public Sub DeletingADocumentRemovesItAndAMissingOneFails()
        Save(H1, 0, 0, -1, 0)
        ' e is reused. After the failed second delete, its Message is "Failed".
        Dim id As Integer = Read(H1, 0, 0, 1).Tables("Document_Details").Rows(0)("Id"), e = NewOutcome()
        Assert.True(Facade.St3Return_DALC_Delete(id, Comp, e))
        Assert.Equal(1, Read(H1, 0, 0, 1).Tables("Document_Details").Rows.Count)
        Assert.False(Facade.St3Return_DALC_Delete(id, Comp, e))
        Assert.Equal("Failed", e.Message)
        Assert.False(Facade.St3Return_DALC_Delete(Read(H1, 0, 0, 1).Tables("Document_Details").Rows(0)("Id"), NoCompany, Done()))
    End Sub

    <Fact>
    Public Sub TheLatestSerialAndTheMemorandumCountFollowARevision()
        Save(H1, 0, 0, -1, 0)
        Save(H1, 1, 1, 0, 0)
        ' After revision 1 replaced revision 0, the highest serial is 1.
        Assert.Equal(1, Facade.St3Returns_GetMaxRevised_SR(1, H1, Comp))
        ' Each of the two saves wrote one memorandum, so the count is 2.
        Assert.Equal(2, Facade.St3Returns_RecordCountForDemo(Comp))
    End Sub

    ''' <summary>Head 47 of service 1, month 4, as revision (sr, sr).</summary>
    Private Shared Function Head(ByVal id As Integer, ByVal amount As Double, ByVal sr As Integer) As ArrayList
        Return New ArrayList From {New Entity.AllHeadsData With {.Id = id, .ApplicableServicesID = 1, .AllHeadsID = 47, .Amount = amount, .MonthId = 4, .ServiceType = 1, .ReturnType = If(sr = 0, "o", "r"), .RevisedId = sr, .RevisedSr = sr}}
    End Function

    <Fact>
    Public Sub PerServiceHeadsAreSavedReadEditedAndRevised()
        Dim e = NewOutcome(), attrs As New ArrayList From {New Entity.AllHeadsAttributesData With {.HeadAttributesID = 2}}
        ' Two heads with one attribute row between them: neither is kept.
        Dim two As ArrayList = Head(0, 400, 0)
        two.AddRange(Head(0, 450, 0))
        ' Two heads with only one attribute row between them.
        Assert.False(Facade.St3_Services_Insert(1, 1, H1, False, 0, 0, two, attrs, Comp, e))
        Assert.Empty(Facade.St3_Services_GetData(1, 1, H1, 0, 0, Comp).Tables("AllHeadsData").Rows)
        Assert.True(Facade.St3_Services_Insert(1, 1, H1, False, 0, 0, Head(0, 500, 0), attrs, Comp, e))
        Assert.False(Facade.St3_Services_Insert(1, 1, H1, False, 0, 0, Head(0, 500, 0), attrs, NoCompany, Done()))
        Dim row As DataRow = Facade.St3_Services_GetData(1, 1, H1, 0, 0, Comp).Tables("AllHeadsData").Rows(0)
        ' The head is updated by the ID read back, from 500 to 600.
        Assert.True(Facade.St3_Services_Update(Head(row("ID"), 600, 0), Comp, e))
        Assert.False(Facade.St3_Services_Update(Head(row("ID"), 650, 0), NoCompany, Done()))
        ' An item that is no head, after one that updated: the update is not kept.
        Dim stray As ArrayList = Head(row("ID"), 650, 0)
        stray.Add("no head")
        Assert.False(Facade.St3_Services_Update(stray, Comp, e))
        ' Swaps the stray string for a head with Id 0 and no ReturnType, which also fails.
        stray(1) = Head(0, 650, 0)(0)
        CType(stray(1), Entity.AllHeadsData).ReturnType = Nothing
        Assert.False(Facade.St3_Services_Update(stray, Comp, e))
        ' The amount is still 600, so neither failed call kept its 650.
        Assert.Equal(600.0, CDbl(Facade.St3_Services_GetData(1, 1, H1, 0, 0, Comp).Tables("AllHeadsData").Rows(0)("Amount")))
        ' The revised flag is True, with serial 1 and amount 700.
        Assert.True(Facade.St3_Services_Insert(1, 1, H1, True, 0, 0, Head(0, 700, 1), attrs, Comp, e))
        ' Each row is shown as serial:IsLatest. The original, 0:0, is no longer latest, and
        ' revision 1 is, as 1:1.
        Assert.Equal({"0:0", "1:1"}, Facade.St3_Services_GetRevisedInfo(1, 1, H1, Comp).Tables("AllHeadsData").Rows.Cast(Of DataRow).Select(Function(r) r("RevisedSr") & ":" & r("IsLatest")))
    End Sub

    <Fact>
    Public Sub RevisionRecordsAreSavedAndChecked()
        Save(H1, 0, 0, -1, 0)
        Dim revise As New ArrayList From {New Entity.Revice_Information With {.ReviceReciptNo = "R1", .AssesseeForFyearID = 1, .MonthId = "H1", .ReviceSrNo = 1}}
        Assert.False(Facade.InsertRevise(revise, NoCompany, Done()))
        Assert.True(Facade.InsertRevise(revise, Comp, NewOutcome()))
        ' One revision record and the two heads of the original return.
        Assert.Equal({1, 2}, Counts(Facade.CheckReviceData(1, Comp, H1), "Revice_Information", "AllServiceData"))
        Save(H1, 1, 1, 0, 0)
        ' Once revision 1 is saved, the memorandum read for H1 carries RevisedSr 1.
        Assert.Equal(1, CInt(Facade.Revice_GetdataRevised(1, 1, "H1", Comp).Tables("Assessment_MEMORANDUM").Rows(0)("RevisedSr")))
        Assert.Equal(1, Facade.Revice_CheckRecordExist(1, "r", 1, 1, "H1", Comp))
    End Sub

    <Fact>
    Public Sub ARevisedReturnIsReadBySerialAndMarkedNotLatest()
        Save(H1, 0, 0, -1, 0)
        Save(H1, 1, 1, 0, 0)
        Dim ds As DataSet = Facade.St3Returns_GetDataRevices(1, Comp, H1, 1)
        ' Only the Ids are copied, which is all the flagging needs.
        Dim heads As New ArrayList(ds.Tables("AllServiceData").Rows.Cast(Of DataRow).Select(Function(r) New Entity.AllServiceData With {.Id = r("ID")}).ToList)
        Dim docs As New ArrayList(ds.Tables("Document_Details").Rows.Cast(Of DataRow).Select(Function(r) New Entity.Document_Details With {.Id = r("Id")}).ToList)
        ' Lists in the wrong places fail after the heads were flagged: nothing is kept.
        Assert.False(Facade.St3Returns_UpdateRevice(heads, docs, New ArrayList, docs, New ArrayList, Comp, NewOutcome()))
        ' The revision's rows are still all latest after the failed call.
        Assert.Equal({2, 1, 2}, Counts(Read(H1, 1, 1, 1), "AllServiceData", "Assessment_MEMORANDUM", "Document_Details"))
        Assert.False(Facade.St3Returns_UpdateRevice(heads, New ArrayList, New ArrayList, docs, New ArrayList, NoCompany, Done()))
        ' The memorandum goes second and the documents fourth. On success every listed row is
        ' marked not latest.
        Assert.True(Facade.St3Returns_UpdateRevice(heads, New ArrayList From {New Entity.Assessment_MEMORANDUM With {.Id = ds.Tables("Assessment_MEMORANDUM").Rows(0)("ID")}}, New ArrayList, docs, New ArrayList, Comp, NewOutcome()))
        Assert.Equal({0, 0, 0}, Counts(Read(H1, 1, 1, 1), "AllServiceData", "Assessment_MEMORANDUM", "Document_Details"))
        Assert.Equal({2, 1, 2}, Counts(Read(H1, 1, 1, 0), "AllServiceData", "Assessment_MEMORANDUM", "Document_Details"))
    End Sub

    <Fact>
    Public Sub ARevisionMarksTheEarlierRowsNotLatestAndReadsFollowIsLatest()
        Save(H1, 0, 0, -1, 0)
        Assert.False(Save(H1, 1, 1, 5, 5)) ' no revision 5/5 to replace: all rolled back
        Assert.True(Save(H1, 1, 1, 0, 0))
        ' After the revision, the original's rows appear only when not-latest rows are asked for.
        Assert.Equal({0, 0, 0, 0}, Counts(Read(H1, 0, 0, 1), Parts))
        Assert.Equal({2, 1, 1, 2}, Counts(Read(H1, 0, 0, 0), Parts))
        Assert.Equal({2, 1, 1, 2}, Counts(Read(H1, 1, 1, 1), Parts))
        ' A return with no advance-payment challan can be revised too.
        Save(H2, 0, 0, -1, 0, challan:=False)
        Assert.True(Save(H2, 1, 1, 0, 0, challan:=False))
        ' Revising the H2 original also leaves no latest heads or memorandum for it.
        Assert.Equal({0, 0}, Counts(Read(H2, 0, 0, 1), "AllServiceData", "Assessment_MEMORANDUM"))
    End Sub

    <Fact>
    Public Sub MonthPeriodTellsH1FromH2AndNeedsTheExactList()
        Save(H2, 0, 0, -1, 0)
        Assert.Equal({2, 1}, Counts(Read(H2, 0, 0, 1), "AllServiceData", "Assessment_MEMORANDUM"))
        Assert.Equal({0, 0}, Counts(Read(H1, 0, 0, 1), "AllServiceData", "Assessment_MEMORANDUM"))
        ' The spaced list still finds both heads but not the memorandum, so only the memorandum
        ' read needs the exact period text.
        Assert.Equal({2, 0}, Counts(Read("10, 11, 12, 1, 2, 3", 0, 0, 1), "AllServiceData", "Assessment_MEMORANDUM"))
    End Sub

End Class
