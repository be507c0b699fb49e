''' <summary>Detail entries, abatement claims and Cenvat credit bills of a company's service 1 (year row 1).</summary>
Public Class DetailEntryTests

    ''' <summary>
    ''' xUnit builds a new instance of this class for each Fact, so every test gets its own Facade
    ''' and, through the next field, its own company. The exact row lists and zero counts asserted
    ''' below depend on that.
    ''' </summary>
    Private ReadOnly Facade As New GetRemotClassObject
    ''' <summary>
    ''' Filled in by a field initializer, so it is set before any test body runs. Every insert, read
    ''' and delete below passes it, except the failure checks, which pass NoCompany instead.
    ''' </summary>
    Private ReadOnly Comp As Integer = NewCompany(Facade)
    ''' <summary>
    ''' Months passed to every read. The helpers below write months 4, 5 and 6, which all fall
    ''' inside this list, so each saved entry is found.
    ''' </summary>
    Private Const Period As String = "4,5,6,7,8,9"

    ''' <summary>
    ''' Leaves every Id at its default, so the insert adds new rows rather than updating. Party name
    ''' and bill number come from the amount, and that is how the tests tell the rows apart. For
    ''' example, Gross(100, 2) gives "Party 100" and "B100", with service 1, head 47 and month 4.
    ''' </summary>
    Private Shared Function Gross(ByVal amount As Double, ByVal entryType As Integer) As Entity.GrAmt_ServiceProvied
        Dim g As New Entity.GrAmt_ServiceProvied
        g.PartyMaster.PartyName = "Party " & amount
        g.BillMaster.BillNo = "B" & amount
        g.ServiceDetail.ApplicableServicesID = 1 : g.ServiceDetail.SeviceType = 1 : g.ServiceDetail.EntrytypeID = entryType
        g.AllHeadsData.AllHeadsID = 47 : g.AllHeadsData.Amount = amount : g.AllHeadsData.MonthId = 4
        g.GrossAmt_BillDetail.MonthId = 4
        Return g
    End Function

    Private Shared Function Cenvat(ByVal amount As Double) As Entity.CenvatCredit_BillDetailS
        Dim c As New Entity.CenvatCredit_BillDetailS
        c.PartyMaster.PartyName = "Supplier" : c.PartyMaster.ExciseRegnNo = "ER" & amount
        c.ExcisedutyID.Amount = amount / 10 : c.PEducessId.Amount = 2 : c.HSEduCessId.Amount = 1
        c.CenvatCredit_BillDetail.Amount = amount : c.CenvatCredit_BillDetail.AssesseeForFyearID = 1
        c.CenvatCredit_BillDetail.EntrytypeID = 5 : c.CenvatCredit_BillDetail.MonthId = 5 : c.CenvatCredit_BillDetail.Remarks = "r"
        Return c
    End Function

    ''' <summary>
    ''' Written as entry type 4 in month 6, which is what the abatement reads ask for. The taxable
    ''' amount is a third of the gross, so Claim(1000) gives a gross of 1000 and a taxable amount of
    ''' about 333.33.
    ''' </summary>
    Private Shared Function Claim(ByVal amount As Double) As Entity.Abatment_Amount
        Dim a As New Entity.Abatment_Amount
        a.ServiceDetail.ApplicableServicesID = 1 : a.ServiceDetail.SeviceType = 1 : a.ServiceDetail.EntrytypeID = 4
        a.AllHeadsData.AllHeadsID = 47 : a.AllHeadsData.Amount = amount : a.AllHeadsData.MonthId = 6
        a.AbatmentClaim.GrossAmount = amount : a.AbatmentClaim.TaxableAmount = amount / 3
        Return a
    End Function

    ''' <summary>An entry that points at the rows of one line that Bills read.</summary>
    Private Shared Function Saved(ByVal r As DataRow) As Entity.GrAmt_ServiceProvied
        Dim g As New Entity.GrAmt_ServiceProvied
        g.PartyMaster.Id = r("PartyID") : g.BillMaster.Id = r("BillID") : g.ReceiptMaster.Id = r("RepID")
        g.ServiceDetail.Id = r("serviceID") : g.AllHeadsData.Id = r("AllheadId") : g.GrossAmt_BillDetail.Id = r("GrossID")
        Return g
    End Function

    ''' <summary>
    ''' Reads service 1, year row 1 and head 47 of Comp over Period. It returns the ServiceDetail
    ''' rows, whose Pname, amount and Id columns the tests check.
    ''' </summary>
    Private Function Bills(ByVal entryType As Integer) As DataRowCollection
        Return Facade.DetailEntry_DALCGetData(1, 1, Period, entryType, 47, Comp).Tables("ServiceDetail").Rows
    End Function

    <Fact>
    Public Sub GrossBillEntriesAreWrittenReadAndDeleted()
        Assert.True(Facade.DetailEntry_DALC_Insert(New ArrayList From {Gross(100, 2), Gross(250, 2)}, Comp, New BrasatiaException.BrasatiaException))
        Dim rows As DataRowCollection = Bills(2)
        ' The rows come back in the order they were inserted, first "Party 100" and then "Party
        ' 250", so rows(0) and rows(1) can be picked by position.
        Assert.Equal({"Party 100", "Party 250"}, rows.Cast(Of DataRow).Select(Function(r) r("Pname")))
        Assert.Equal(250.0, rows(1)("amount"))
        Dim gone As Entity.GrAmt_ServiceProvied = Saved(rows(0)), kept As Entity.GrAmt_ServiceProvied = Saved(rows(1))
        ' A wrong bill id stops the second entry after its party row: the whole batch stays.
        gone.BillMaster.Id = 0
        Assert.False(Facade.DetailEntry_DALC_Delete(New ArrayList From {kept, gone}, Comp, New BrasatiaException.BrasatiaException))
        Assert.Equal({"Party 100", "Party 250"}, Bills(2).Cast(Of DataRow).Select(Function(r) r("Pname")))
        ' Puts the true bill id back, so the next deletes fail or succeed only because of the
        ' company passed.
        gone.BillMaster.Id = rows(0)("BillID")
        Assert.False(Facade.DetailEntry_DALC_Delete(New ArrayList From {gone}, NoCompany, Done()))
        Assert.False(Facade.DetailEntry_DALC_Insert(New ArrayList From {Gross(1, 2)}, NoCompany, Done()))
        ' The first delete succeeds. Repeating it with the same Ids returns False, because those
        ' rows are already gone.
        Assert.True(Facade.DetailEntry_DALC_Delete(New ArrayList From {gone}, Comp, New BrasatiaException.BrasatiaException))
        Assert.False(Facade.DetailEntry_DALC_Delete(New ArrayList From {gone}, Comp, New BrasatiaException.BrasatiaException))
        Assert.Equal("Party 250", Bills(2)(0)("Pname"))
        Assert.Equal(1, Bills(2).Count)
    End Sub

    <Fact>
    Public Sub AnEntryWithIdZeroIsInsertedAndOneWithAnIdIsUpdated()
        Facade.DetailEntry_DALC_Insert(New ArrayList From {Gross(100, 2)}, Comp, New BrasatiaException.BrasatiaException)
        Dim r As DataRow = Bills(2)(0)
        ' Gross(120, 2) gets the Ids of the saved row, so it takes the update path. Gross(300, 2)
        ' keeps Id 0 and is inserted in the same batch.
        Dim edit As Entity.GrAmt_ServiceProvied = Gross(120, 2)
        edit.PartyMaster.Id = r("PartyID") : edit.BillMaster.Id = r("BillID") : edit.ReceiptMaster.Id = r("RepID")
        edit.ServiceDetail.Id = r("serviceID") : edit.AllHeadsData.Id = r("AllheadId") : edit.GrossAmt_BillDetail.Id = r("GrossID")
        Assert.True(Facade.DetailEntry_DALC_Insert(New ArrayList From {edit, Gross(300, 2)}, Comp, New BrasatiaException.BrasatiaException))
        ' Two amounts, 120 and 300, rather than three rows. This shows the first entry was
        ' rewritten instead of being added again.
        Assert.Equal({120.0, 300.0}, Bills(2).Cast(Of DataRow).Select(Function(x) CDbl(x("amount"))))
        ' The GrossID is unchanged, which confirms an update in place and not a delete followed by
        ' an insert.
        Assert.Equal(r("GrossID"), Bills(2)(0)("GrossID"))
    End Sub

    <Fact>
    Public Sub DocumentEntriesAreWrittenReadAndDeletedByTheirBillDetailId()
        ' The DocEntry1 methods take no exception argument. They are checked on entry type 3,
        ' which the gross-bill reads at entry type 2 do not see.
        Assert.False(Facade.DetailEntry_DALC_InsertDocEntry1(New ArrayList From {Gross(10, 3)}, NoCompany))
        Assert.True(Facade.DetailEntry_DALC_InsertDocEntry1(New ArrayList From {Gross(10, 3), Gross(20, 3)}, Comp))
        Dim rows As DataRowCollection = Facade.DetailEntry_DALCGetDataDocEntry1(1, 1, Period, 3, 47, Comp).Tables(0).Rows
        Assert.Equal({10.0, 20.0}, rows.Cast(Of DataRow).Select(Function(x) CDbl(x("amount"))))
        ' This delete needs only the GrossID of the row. A second call with the same id returns
        ' False.
        Assert.True(Facade.DetailEntry_DALC_DeleteDocEntry1(rows(0)("GrossID"), Comp))
        Assert.False(Facade.DetailEntry_DALC_DeleteDocEntry1(rows(0)("GrossID"), Comp))
        Assert.Equal(20.0, Facade.DetailEntry_DALCGetDataDocEntry1(1, 1, Period, 3, 47, Comp).Tables(0).Rows.Cast(Of DataRow).Single()("amount"))
    End Sub

    <Fact>
    Public Sub AbatementClaimsAreWrittenReadAndDeleted()
        ' The same list is passed first to the failing NoCompany call and then to the successful
        ' Comp call.
        Dim list As New ArrayList From {Claim(1000), Claim(2000)}
        Assert.False(Facade.DetailEntry_DALC_InsertAbatment(list, NoCompany, Done()))
        Assert.True(Facade.DetailEntry_DALC_InsertAbatment(list, Comp, New BrasatiaException.BrasatiaException))
        Dim rows As DataRowCollection = Facade.DetailEntry_DALC_GetDataAbatment(1, 1, Period, 4, 47, Comp).Tables("AbatmentClaim").Rows
        Assert.Equal({1000.0, 2000.0}, rows.Cast(Of DataRow).Select(Function(x) CDbl(x("GrossAmount"))))
        ' Deleting a claim takes three ids from its row: the head row, the service row and the
        ' abatement row. A repeat call with them returns False.
        Assert.True(Facade.DetailEntry_DALC_DeleteAbatment(rows(0)("AllheadiD"), rows(0)("serviceID"), rows(0)("abtid"), Comp, New BrasatiaException.BrasatiaException))
        Assert.False(Facade.DetailEntry_DALC_DeleteAbatment(rows(0)("AllheadiD"), rows(0)("serviceID"), rows(0)("abtid"), Comp, New BrasatiaException.BrasatiaException))
        Assert.False(Facade.DetailEntry_DALC_DeleteAbatment(rows(1)("AllheadiD"), rows(1)("serviceID"), rows(1)("abtid"), NoCompany, Done()))
        Assert.Equal(1, Facade.DetailEntry_DALC_GetDataAbatment(1, 1, Period, 4, 47, Comp).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub CenvatCreditBillsAreWrittenReadAndDeleted()
        Assert.True(Facade.CenvatCredit_DALC_Insert(New ArrayList From {Cenvat(500), Cenvat(1000)}, Comp, New BrasatiaException.BrasatiaException))
        Dim rows As DataRowCollection = Facade.Cenvat_GetDataCenvat(1, Period, 5, Comp).Tables("CenvateData").Rows
        Assert.Equal({"ER500", "ER1000"}, rows.Cast(Of DataRow).Select(Function(x) x("ExciseRegnNo")))
        ' rows(1) is Cenvat(1000), so its excise amount is 1000 / 10 = 100.
        Assert.Equal(100.0, rows(1)("ExciseAmount"))
        Assert.True(Facade.Cenvate_DALC_DeleteCenvat(rows(0)("CenvatID"), Comp, New BrasatiaException.BrasatiaException))
        Assert.False(Facade.Cenvate_DALC_DeleteCenvat(rows(0)("CenvatID"), Comp, New BrasatiaException.BrasatiaException))
        Assert.False(Facade.Cenvate_DALC_DeleteCenvat(rows(1)("CenvatID"), NoCompany, Done()))
        Assert.False(Facade.CenvatCredit_DALC_Insert(New ArrayList From {Cenvat(1)}, NoCompany, Done()))
        ' Only the second bill remains after the successful delete and the two NoCompany failures.
        Assert.Equal(1, Facade.Cenvat_GetDataCenvat(1, Period, 5, Comp).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub AFailedPartRollsTheWholeBatchBack()
        Assert.False(Facade.DetailEntry_DALC_Insert(New ArrayList From {Gross(100, 2), "not an entry"}, Comp, New BrasatiaException.BrasatiaException))
        Assert.Equal(0, Bills(2).Count)
        Dim bad As Entity.CenvatCredit_BillDetailS = Cenvat(20)
        bad.CenvatCredit_BillDetail.Remarks = Nothing
        Assert.False(Facade.CenvatCredit_DALC_Insert(New ArrayList From {Cenvat(10), bad}, Comp, New BrasatiaException.BrasatiaException))
        ' An entry whose first row fails, or whose row to update is missing, fails the batch too.
        Dim noParty As Entity.GrAmt_ServiceProvied = Gross(200, 2), noSupplier As Entity.CenvatCredit_BillDetailS = Cenvat(30)
        noParty.PartyMaster.PartyName = Nothing : noSupplier.PartyMaster.PartyName = Nothing
        ' The failing entry sits between two good ones, so both rolling back the first entry and
        ' stopping before the last one are covered.
        Assert.False(Facade.DetailEntry_DALC_Insert(New ArrayList From {Gross(150, 2), noParty, Gross(300, 2)}, Comp, New BrasatiaException.BrasatiaException))
        Assert.False(Facade.DetailEntry_DALC_InsertDocEntry1(New ArrayList From {Gross(150, 2), noParty, Gross(300, 2)}, Comp))
        Assert.False(Facade.CenvatCredit_DALC_Insert(New ArrayList From {Cenvat(25), noSupplier, Cenvat(40)}, Comp, New BrasatiaException.BrasatiaException))
        Dim noClaim As Entity.Abatment_Amount = Claim(500)
        ' Clearing ReturnType makes the middle claim of this batch fail.
        noClaim.AllHeadsData.ReturnType = Nothing
        Assert.False(Facade.DetailEntry_DALC_InsertAbatment(New ArrayList From {Claim(400), noClaim, Claim(600)}, Comp, New BrasatiaException.BrasatiaException))
        Dim lostParty As Entity.GrAmt_ServiceProvied = Gross(400, 2), lostSupplier As Entity.CenvatCredit_BillDetailS = Cenvat(50)
        ' A nonzero Id sends these entries down the update path instead of the insert path.
        lostParty.PartyMaster.Id = 9999 : lostSupplier.PartyMaster.Id = 9999
        Assert.False(Facade.DetailEntry_DALC_Insert(New ArrayList From {Gross(350, 2), lostParty, Gross(500, 2)}, Comp, New BrasatiaException.BrasatiaException))
        Assert.False(Facade.CenvatCredit_DALC_Insert(New ArrayList From {lostSupplier}, Comp, New BrasatiaException.BrasatiaException))
        ' All three reads are empty after every failed batch in this test, including entries that
        ' came before the failing one.
        Assert.Equal(0, Bills(2).Count)
        Assert.Equal(0, Facade.DetailEntry_DALC_GetDataAbatment(1, 1, Period, 4, 47, Comp).Tables(0).Rows.Count)
        Assert.Equal(0, Facade.Cenvat_GetDataCenvat(1, Period, 5, Comp).Tables(0).Rows.Count)
    End Sub

End Class
