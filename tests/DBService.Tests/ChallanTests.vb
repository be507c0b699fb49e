''' <summary>Banks and challans for a premise with one service of a new taxpayer.</summary>
Public Class ChallanTests

    Private ReadOnly Facade As New GetRemotClassObject
    ''' <summary>
    ''' The new company's Id, passed to every facade call to pick that company's database file.
    ''' </summary>
    Private ReadOnly Comp As Integer
    ' A new company file numbers its rows from 1: premise, year row and service are all Id 1.
    Private Const YearRow As Integer = 1

    ''' <summary>
    ''' xUnit runs this before each test, so every test starts from its own new company file; the
    ''' premise parts go as premise, year row, then each stand-alone row followed by its link row.
    ''' </summary>
    Public Sub New()
        Comp = NewCompany(Facade)
        Dim prem As New ArrayList From {New Entity.AssesseeSTCDetail With {.STC_NUMBER = "STC1", .CommissionName = "Delhi"}, New Entity.AssesseeForFyear With {.Fyear = 2010}, New Entity.Address With {.City = "Delhi"}, New Entity.AssesseeSTCAddress, New Entity.Telephone With {.phone = "555"}, New Entity.AssesseeSTCTelephone, New Entity.Mobile, New Entity.AssesseeSTCMobile, New Entity.AuthPersonDetail, New Entity.AssesseeSTCAuthPerson, New Entity.EfilingloginDetail, New Entity.AssesseeSTCefilingDetails}
        ' The service with ServiceID 5 becomes ApplicableServices row 1, which the challans below
        ' name through ApplicableServicesID = 1.
        Assert.True(Facade.Permisses_Insert(prem, New ArrayList From {New Entity.ApplicableServices With {.ServiceID = 5}}, Comp, New BrasatiaException.BrasatiaException))
    End Sub

    Private Function AddBank(ByVal code As String) As Integer
        Assert.True(Facade.BankMaster_Insert(New ArrayList From {New Entity.BankMaster With {.BsrCode = code}}, Comp, New BrasatiaException.BrasatiaException))
        ' The insert reports only success, so the new bank's Id is found by looking its code up in
        ' the list.
        Return Facade.BankMaster_GetBankMaster(Comp).Tables("BankMaster").Select("BsrCode = '" & code & "'")(0)("Id")
    End Function

    Private Function Challan(ByVal no As String, ByVal month As Integer, Optional ByVal sr As Integer = 0) As Entity.ChallanDetail
        Dim c As New Entity.ChallanDetail
        ' BSRCodeId 1 is the first bank added; RevisedSr 0 marks a challan of the first entry, so
        ' Challan("201", 4, 1) is a month 4 challan at revision serial 1.
        c.Challan = New Entity.Challan With {.ApplicableServicesID = 1, .Challan_No = no, .BSRCodeId = 1, .Month_QrtId = month, .RevisedSr = sr}
        c.PaymentDetail.cheque_No = "Q" & no
        c.TaxDetail.ServiceTax = 100
        ' Each challan gets one payment row, a service tax of 100 and one other expense of 5 under
        ' head 120, which the read tests check against.
        c.OtherExpense.Add(New Entity.Challan_OtherExpense With {.Other_Amt = 5, .AllHeadID = 120})
        Return c
    End Function

    Private Function Insert(ByVal ParamArray cs() As Entity.ChallanDetail) As Boolean
        Return Facade.Challan_Insert(New ArrayList(cs), Comp, New BrasatiaException.BrasatiaException)
    End Function

    <Fact>
    Public Sub AddedBanksAreListedAndEdited()
        AddBank("0510001")
        Dim id As Integer = AddBank("0510002")
        Assert.True(Facade.BankMaster_Update(New ArrayList From {New Entity.BankMaster With {.Id = id, .BsrCode = "0510003"}}, Comp, New BrasatiaException.BrasatiaException))
        ' The edited bank keeps its place in the list with its new code, and the first bank is
        ' untouched.
        Assert.Equal({"0510001", "0510003"}, Facade.BankMaster_GetBankMaster(Comp).Tables("BankMaster").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("BsrCode"))))
        ' Against NoCompany each call reports False instead of throwing.
        Assert.False(Facade.BankMaster_Insert(New ArrayList From {New Entity.BankMaster With {.BsrCode = "0510004"}}, NoCompany, Done()))
        Assert.False(Facade.BankMaster_Update(New ArrayList From {New Entity.BankMaster With {.Id = id, .BsrCode = "0510004"}}, NoCompany, Done()))
    End Sub

    <Fact>
    Public Sub BsrCheckFindsATakenCodeButNotTheBankItself()
        Dim id As Integer = AddBank("0510001")
        Dim other As Integer = AddBank("0510002")
        ' Spaces around the code are ignored; with a bank Id given, that bank's own code is not
        ' counted, but another bank's is.
        Assert.True(Facade.BSRCOde_CheckExits(" 0510001 ", Comp))
        Assert.False(Facade.BSRCOde_CheckExits("0510009", Comp))
        Assert.False(Facade.BSRCOde_CheckExits("0510001", id, Comp))
        Assert.True(Facade.BSRCOde_CheckExits("0510001", other, Comp))
    End Sub

    <Fact>
    Public Sub ADeletedBankLeavesTheListsAndFreesItsCode()
        Dim id As Integer = AddBank("0510001")
        Assert.True(Facade.BankMaster_DeleteBankMaster(id, Comp, New BrasatiaException.BrasatiaException))
        Assert.Empty(Facade.BankMaster_GetBankMaster(Comp).Tables("BankMaster").Rows)
        ' The challan master data carries its own bank list, and the deleted bank has left it too.
        Assert.Empty(Facade.Challan_GetDataChallanMas(YearRow, Comp).Tables("BankMaster").Rows)
        Assert.False(Facade.BSRCOde_CheckExits("0510001", Comp))
        ' Deleting an Id that has no row reports False.
        Assert.False(Facade.BankMaster_DeleteBankMaster(99, Comp, New BrasatiaException.BrasatiaException))
        Assert.False(Facade.BankMaster_DeleteBankMaster(id, NoCompany, Done()))
    End Sub

    <Fact>
    Public Sub ChallansAreEnteredWithTheirRowsAndRead()
        AddBank("0510001")
        Assert.True(Insert(Challan("101", 4), Challan("102", 5)))
        ' The third argument is the revision serial and the months go as one comma-separated
        ' string; both challans, of months 4 and 5, come back.
        Dim ds As DataSet = Facade.Challan_GetDataChallan(YearRow, 0, 0, "4,5,6", Comp)
        Assert.Equal(2, ds.Tables("Challan").Rows.Count)
        ' The bank's code and the tax amount arrive on the challan rows, so the read joins each
        ' challan with its bank and tax detail.
        Assert.Equal("0510001", ds.Tables("FullChallanDetail").Rows(0)("BsrCode"))
        Assert.Equal(100.0, ds.Tables("Challan").Rows(0)("ServiceTax"))
        Assert.Equal(2, ds.Tables("Challan_OtherExpense").Rows.Count)
        ' The list for month 5 alone holds only challan 102.
        Assert.Equal("102", Facade.Challan_GetDataChallanList(YearRow, 5, Comp).Tables("Challan").Rows(0)("Challan_No"))
        Assert.Equal(5, Facade.Challan_GetDataChallanMas(YearRow, Comp).Tables("ApplicableServices").Rows(0)("ServiceID"))
        Assert.False(Facade.Challan_Insert(New ArrayList From {Challan("103", 6)}, NoCompany, Done()))
    End Sub

    <Fact>
    Public Sub TheLongerInsertMarksTheEarlierRevisionNotLatest()
        Assert.True(Insert(Challan("101", 4), Challan("102", 5)))
        Assert.Equal(2, Facade.Challan_CheckRecordExist(YearRow, 0, 0, "4,5,6", Comp))
        Assert.Equal(0, Facade.Challan_GetMaxRevised_SR(YearRow, "4,5,6", Comp))
        ' Before this revision the first entry counts two challans at serial 0; after it, one
        ' challan counts at serial 1 and the highest serial rises from 0 to 1.
        Assert.True(Facade.Challan_Insert(YearRow, 0, 0, "4,5,6", New ArrayList From {Challan("201", 4, 1)}, Comp, New BrasatiaException.BrasatiaException))
        Assert.Equal(1, Facade.Challan_CheckRecordExist(YearRow, 0, 1, "4,5,6", Comp))
        Assert.Equal(1, Facade.Challan_GetMaxRevised_SR(YearRow, "4,5,6", Comp))
        Assert.False(Facade.Challan_Insert(YearRow, 0, 1, "4,5,6", New ArrayList From {Challan("202", 4, 2)}, NoCompany, Done()))
    End Sub

    <Fact>
    Public Sub AFailedChallanRollsBackTheBatch()
        Dim bad As Entity.ChallanDetail = Challan("102", 5)
        ' A Nothing challan number makes the second write fail after the first has gone through.
        bad.Challan.Challan_No = Nothing
        Dim ex As New BrasatiaException.BrasatiaException
        Assert.False(Facade.Challan_Insert(New ArrayList From {Challan("101", 4), bad}, Comp, ex))
        Assert.Equal("Failed", ex.Message)
        ' No challan is left at serial 0, so the first one's rows were rolled back along with the
        ' failed second.
        Assert.Equal(0, Facade.Challan_CheckRecordExist(YearRow, 0, 0, "4,5", Comp))
    End Sub

    <Fact>
    Public Sub EditingAChallanUpdatesItsRowsAndAddsANewExpense()
        Assert.True(Insert(Challan("101", 4)))
        Dim c As Entity.ChallanDetail = Challan("101A", 4)
        ' In a new file the first challan and each of its parts have Id 1, so these Ids make the
        ' update hit those rows.
        c.Challan.Id = 1 : c.PaymentDetail.Id = 1 : c.TaxDetail.Id = 1
        c.PaymentDetail.ChallanId = 1 : c.TaxDetail.ChallanId = 1 : c.TaxDetail.ServiceTax = 250
        c.OtherExpense(0).Id = 1 : c.OtherExpense(0).ChallanId = 1
        ' This expense has Id 0, and the two expense rows read back show it was inserted while
        ' expense 1 was updated.
        c.OtherExpense.Add(New Entity.Challan_OtherExpense With {.ChallanId = 1, .Other_Amt = 7, .AllHeadID = 201})
        Assert.True(Facade.Challan_Update(New ArrayList From {c}, Comp, New BrasatiaException.BrasatiaException))
        Dim ds As DataSet = Facade.Challan_GetDataChallan(YearRow, 0, 0, "4", Comp)
        Assert.Equal("101A", ds.Tables("Challan").Rows(0)("Challan_No"))
        Assert.Equal(250.0, ds.Tables("Challan").Rows(0)("ServiceTax"))
        Assert.Equal(2, ds.Tables("Challan_OtherExpense").Rows.Count)
        Assert.False(Facade.Challan_Update(New ArrayList From {c}, NoCompany, Done()))
    End Sub

    <Fact>
    Public Sub PrintDataCarriesTheChallanAndItsPremise()
        Assert.True(Insert(Challan("101", 4)))
        ' The print data brings the challan with its tax and expense rows, and the premise's
        ' details, address and telephone in tables of their own.
        Dim ds As DataSet = Facade.Challan_GetChallanReportData(1, 1, Comp)
        Assert.Equal(100.0, ds.Tables("Challan").Rows(0)("ServiceTax"))
        Assert.Single(ds.Tables("Challan_OtherExpense").Rows)
        Assert.Equal("STC1", ds.Tables("AssesseeSTCDetail").Rows(0)("STC_NUMBER"))
        Assert.Equal("Delhi", ds.Tables("Address").Rows(0)("City"))
        Assert.Equal("555", ds.Tables("Telephone").Rows(0)("phone"))
    End Sub

    <Fact>
    Public Sub DeletingAChallanRemovesItsChildRows()
        Assert.True(Insert(Challan("101", 4), Challan("102", 4)))
        ' Deleting challan 1 removes its expense rows too, while challan 2 of the same month stays
        ' and still counts.
        Assert.True(Facade.Challan_DeleteChallan(1, Comp, New BrasatiaException.BrasatiaException))
        Dim ds As DataSet = Facade.Challan_GetChallanReportData(1, 1, Comp)
        Assert.Empty(ds.Tables("Challan").Rows)
        Assert.Empty(ds.Tables("Challan_OtherExpense").Rows)
        Assert.Equal(1, Facade.Challan_CheckRecordExist(YearRow, 0, 0, "4", Comp))
        Assert.False(Facade.Challan_DeleteChallan(99, Comp, New BrasatiaException.BrasatiaException))
        Assert.False(Facade.Challan_DeleteChallan(2, NoCompany, Done()))
    End Sub

End Class
