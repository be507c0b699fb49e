''' <summary>
''' Exercises how a company's premises are stored and read. AddPremise registers a fresh company and
''' writes one premise: the twelve-object list from Parts plus services built by Service go to
''' Permisses_Insert as two ArrayLists, and the premise Id is read back. Tests then read the premise
''' through the Premise_ methods, edit it with Permisses_Update, and delete premises, services and
''' notifications by Id. Several tests make one service or notification fail and check that no part
''' of the premise or its edit remains. Every premise and notification uses year FY, so checks with
''' FY + 1 show the year filter at work.
''' </summary>
Public Class PremiseTests

    Private ReadOnly Facade As New GetRemotClassObject
    Private Const FY As Integer = 2012

    ' The twelve parts of a premise, in Permisses_Insert's order.
    Private Shared Function Parts() As ArrayList
        ' A new set of objects is built on each call. "ST001", "Pune" and "ef" are the values
        ' later tests read back.
        Return New ArrayList From {New Entity.AssesseeSTCDetail With {.STC_NUMBER = "ST001"}, New Entity.AssesseeForFyear With {.Fyear = FY},
            New Entity.Address With {.City = "Pune"}, New Entity.AssesseeSTCAddress, New Entity.Telephone, New Entity.AssesseeSTCTelephone,
            New Entity.Mobile, New Entity.AssesseeSTCMobile, New Entity.AuthPersonDetail, New Entity.AssesseeSTCAuthPerson,
            New Entity.EfilingloginDetail With {.LoginName = "ef"}, New Entity.AssesseeSTCefilingDetails}
    End Function

    Private Shared Function Service(ByVal serviceId As Integer, ByVal ParamArray numbers() As String) As Entity.ApplicableServices
        Dim s As New Entity.ApplicableServices With {.ServiceID = serviceId}
        For Each n In numbers : s.NOTIFICATION_NUMBERS.Add(New Entity.ExemptionNotificationNo With {.NotifcationNo = n, .NotifcationYear = FY}) : Next
        Return s
    End Function

    ' Registers a company and adds a premise to it; returns the premise's Id.
    Private Function AddPremise(ByRef comp As Integer, ByVal ParamArray services() As Entity.ApplicableServices) As Integer
        ' comp is ByRef, so the caller gets the new company's number and uses it for all later
        ' calls.
        comp = NewCompany(Facade)
        Assert.True(Facade.Permisses_Insert(Parts(), New ArrayList(services), comp, New BrasatiaException.BrasatiaException))
        ' The new company holds only this premise, so the first row of the year's list is the one
        ' just added.
        Return Facade.Premise_GetPremises(FY, comp).Tables("AssesseeSTCDetail").Rows(0)("ID")
    End Function

    <Fact>
    Public Sub AddingAPremiseWritesItsPartsServicesAndNotifications()
        Dim comp As Integer, id As Integer = AddPremise(comp, Service(5, "1/2006", "12/2003"), Service(7))
        Dim d As DataSet = Facade.Premise_GetPremiseDetail(id, comp)
        Assert.Equal(2, d.Tables("ApplicableServices").Rows.Count)
        ' Notifications link to their service through ApplicableServicesID. Service 5 has two,
        ' while service 7 was given none.
        Assert.Equal(2, d.Tables("ExemptionNotificationNo").Select("ApplicableServicesID = " & d.Tables("ApplicableServices").Select("ServiceID = 5")(0)("ID")).Length)
        Assert.False(Facade.Permisses_Insert(Parts(), New ArrayList, NoCompany, Done()))
    End Sub

    <Fact>
    Public Sub APremiseIsRolledBackWholeWhenANotificationFails()
        ' A notification with no number fails after the twelve parts are in.
        Dim comp As Integer = NewCompany(Facade), ex As New BrasatiaException.BrasatiaException
        ' CStr(Nothing) gives a notification with no number. It fails after service 5 and its
        ' notification were written.
        Assert.False(Facade.Permisses_Insert(Parts(), New ArrayList From {Service(5, "1/2006"), Service(7, CStr(Nothing))}, comp, ex))
        Assert.Equal("Failed", ex.Message)
        ' No Address row remains, so the twelve parts were rolled back along with the services.
        Assert.Empty(Facade.Premise_GetPremiseforReport(1, comp).Tables("Address").Rows)
        ' So is one whose service comes with no notification list at all.
        Dim unlisted As Entity.ApplicableServices = Service(7)
        unlisted.NOTIFICATION_NUMBERS = Nothing
        Assert.False(Facade.Permisses_Insert(Parts(), New ArrayList From {Service(5, "1/2006"), unlisted}, comp, ex))
        Assert.Empty(Facade.Premise_GetPremisesList(comp).Tables(0).Rows)
    End Sub

    <Fact>
    Public Sub UpdateInsertsAServiceWithIdZeroAndUpdatesTheOthers()
        Dim comp As Integer, id As Integer = AddPremise(comp, Service(5, "1/2006"))
        Dim d As DataSet = Facade.Premise_GetPremiseDetail(id, comp)
        ' Every detail table holds one row for this premise, so its first ID is the one to update.
        Dim idOf = Function(t As String) CInt(d.Tables(t).Rows(0)("ID"))
        ' The update list holds only the six data parts with their Ids. The six link rows of Parts
        ' are not sent.
        Dim parts As New ArrayList From {New Entity.AssesseeSTCDetail With {.Id = id, .STC_NUMBER = "ST001"}, New Entity.Address With {.Id = idOf("Address"), .City = "Mumbai"},
            New Entity.Telephone With {.Id = idOf("Telephone")}, New Entity.Mobile With {.Id = idOf("Mobile")}, New Entity.AuthPersonDetail With {.Id = idOf("AuthPersonDetail")}, New Entity.EfilingloginDetail With {.Id = idOf("EfilingloginDetail")}}
        Dim old As Entity.ApplicableServices = Service(5, "6/2005")
        ' old takes the existing service's Id, so it is updated. Its notification list then holds
        ' "6/2005", which has Id 0 and is inserted, and the existing notification, renamed to
        ' "1/2006-A".
        old.Id = idOf("ApplicableServices") : old.AssesseeForFyearID = d.Tables("ApplicableServices").Rows(0)("AssesseeForFyearID") : old.isServiceReceiver = 1
        old.NOTIFICATION_NUMBERS.Add(New Entity.ExemptionNotificationNo With {.Id = idOf("ExemptionNotificationNo"), .ApplicableServicesID = old.Id, .NotifcationNo = "1/2006-A"})
        ' Id 0, so service 9 and its notification "25/2012" are inserted in the same call.
        Dim added As Entity.ApplicableServices = Service(9, "25/2012")
        added.AssesseeForFyearID = old.AssesseeForFyearID
        Assert.True(Facade.Permisses_Update(parts, New ArrayList From {old, added}, comp, New BrasatiaException.BrasatiaException))
        d = Facade.Premise_GetPremiseDetail(id, comp)
        Assert.Equal("Mumbai", d.Tables("Address").Rows(0)("City"))
        Assert.Equal(1, d.Tables("ApplicableServices").Select("ServiceID = 5")(0)("isServiceReceiver"))
        ' Sorted by number, the list gives "1/2006-A" and then "6/2005". The old "1/2006" is gone,
        ' so it was renamed and not duplicated.
        Assert.Equal({"1/2006-A", "6/2005"}, d.Tables("ExemptionNotificationNo").Select("ApplicableServicesID = " & old.Id, "NotifcationNo").Select(Function(r) r("NotifcationNo")))
        ' The new service's notification is found by an ApplicableServicesID greater than the old
        ' service's Id.
        Assert.Equal("25/2012", d.Tables("ExemptionNotificationNo").Select("ApplicableServicesID > " & old.Id)(0)("NotifcationNo"))
        Assert.False(Facade.Permisses_Update(parts, New ArrayList, NoCompany, Done()))
        ' A service that can't be written fails the edit instead of being passed over.
        old.PA_ORDER_NO = Nothing
        CType(parts(1), Entity.Address).City = "Nagpur"
        Assert.False(Facade.Permisses_Update(parts, New ArrayList From {old}, comp, New BrasatiaException.BrasatiaException))
        Assert.Equal("Mumbai", Facade.Premise_GetPremiseDetail(id, comp).Tables("Address").Rows(0)("City"))
    End Sub

    <Fact>
    Public Sub PremiseListsShowTheYearsPremises()
        Dim comp As Integer, id As Integer = AddPremise(comp, Service(5))
        ' The year row points back to the premise through AssesseeSTCDetailID.
        Assert.Equal(id, Facade.Premise_GetPremises(FY, comp).Tables("AssesseeForFyear").Rows(0)("AssesseeSTCDetailID"))
        Assert.Equal(FY, Facade.Premise_GetPremisesList(comp).Tables(0).Rows(0)("Fyear"))
        Assert.Single(Facade.Premise_GetPremiseCode(FY, comp).Tables("ApplicableServices").Rows)
    End Sub

    <Fact>
    Public Sub ReportAndEfilingDataOfOnePremise()
        Dim comp As Integer, id As Integer = AddPremise(comp, Service(5))
        Dim r As DataSet = Facade.Premise_GetPremiseforReport(id, comp)
        Assert.Equal("Pune", r.Tables("Address").Rows(0)("City"))
        Assert.Single(r.Tables("ApplicableServices").Rows)
        Assert.Equal("ef", Facade.Premise_GetEfilingdata(id, comp).Tables("EfilingloginDetail").Rows(0)("LoginName"))
    End Sub

    <Fact>
    Public Sub StartUpDataHoldsPremisesSettingsAndTheHeadsTree()
        Dim comp As Integer
        AddPremise(comp)
        Assert.True(Facade.Setting_Insert(New ArrayList From {New Entity.SettingMaster With {.DataEntryType = 2, .FYear = FY}}, comp, New BrasatiaException.BrasatiaException))
        Dim ds As DataSet = Facade.Premise_GetGlobalInitData(FY, comp)
        Assert.Single(ds.Tables("AssesseeSTCDetail").Rows)
        Assert.Equal(2, ds.Tables("SettingMaster").Rows(0)("DataEntryType"))
        ' The AllHeads table has a relation named "1", and row 100 has three child rows through
        ' it.
        Assert.Equal(3, ds.Tables("AllHeads").Select("ID = 100")(0).GetChildRows("1").Length)
    End Sub

    <Fact>
    Public Sub ChecksSeeOnlyTheYearsLivePremisesAndCodes()
        Dim comp As Integer
        AddPremise(comp)
        Assert.True(Facade.Premise_CheckPremiseExist(FY, comp))
        Assert.False(Facade.Premise_CheckPremiseExist(FY + 1, comp))
        ' The padded code still matches "ST001", while "ST002" matches nothing.
        Assert.True(Facade.Premise_CheckPremiseCodeExist(" ST001 ", FY, comp))
        Assert.False(Facade.Premise_CheckPremiseCodeExist("ST002", FY, comp))
    End Sub

    <Fact>
    Public Sub DeletingAPremiseHidesItFromTheYear()
        Dim comp As Integer, id As Integer = AddPremise(comp)
        Assert.True(Facade.Premise_DeleteRec(id, comp))
        Assert.False(Facade.Premise_CheckPremiseExist(FY, comp))
        ' No premise has id + 1, so the delete returns False.
        Assert.False(Facade.Premise_DeleteRec(id + 1, comp))
        Assert.False(Facade.Premise_DeleteRec(id, NoCompany))
    End Sub

    <Fact>
    Public Sub DeletingAServiceTakesItsNotifications()
        Dim comp As Integer, id As Integer = AddPremise(comp, Service(5, "1/2006", "12/2003"))
        Dim sid As Integer = Facade.Premise_GetPremiseDetail(id, comp).Tables("ApplicableServices").Rows(0)("ID")
        Assert.False(Facade.Premise_DeleteServiceRec(sid, NoCompany, Done()))
        Assert.True(Facade.Premise_DeleteServiceRec(sid, comp, New BrasatiaException.BrasatiaException))
        Dim d As DataSet = Facade.Premise_GetPremiseDetail(id, comp)
        Assert.Empty(d.Tables("ApplicableServices").Rows)
        ' Deleting the service also removed both of its notifications.
        Assert.Empty(d.Tables("ExemptionNotificationNo").Rows)
    End Sub

    <Fact>
    Public Sub DeletingOneAndSeveralNotifications()
        Dim comp As Integer, id As Integer = AddPremise(comp, Service(5, "1/2006", "12/2003", "6/2005"))
        Dim ids = Facade.Premise_GetPremiseDetail(id, comp).Tables("ExemptionNotificationNo").Rows.Cast(Of DataRow).Select(Function(r) r("ID")).ToArray
        Assert.True(Facade.Premise_DeleteNotification(ids(0), comp))
        Assert.False(Facade.Premise_DeleteNotification(ids(0), comp))
        Assert.False(Facade.Premise_DeleteNotification(ids(1), NoCompany))
        ' One id already gone keeps the others of the list.
        Assert.False(Facade.Premise_DeleteNotificationAll(New ArrayList From {ids(0), ids(1)}, comp))
        ' Two notifications remain: ids(1) survived the failed call together with ids(2).
        Assert.Equal(2, Facade.Premise_GetPremiseDetail(id, comp).Tables("ExemptionNotificationNo").Rows.Count)
        Assert.False(Facade.Premise_DeleteNotificationAll(New ArrayList From {ids(1)}, NoCompany))
        ' Both remaining ids are deleted in one call, which leaves the premise with none.
        Assert.True(Facade.Premise_DeleteNotificationAll(New ArrayList From {ids(1), ids(2)}, comp))
        Assert.Empty(Facade.Premise_GetPremiseDetail(id, comp).Tables("ExemptionNotificationNo").Rows)
    End Sub

End Class
