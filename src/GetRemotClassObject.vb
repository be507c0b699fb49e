''' <summary>
''' Gives callers a single remotable entry point over the data-access classes. Each public method
''' creates a fresh data-access object, passes its arguments on, returns whatever that object gives
''' back (a DataSet, Boolean, Integer, String or Byte array), and then releases it. Because the
''' class inherits MarshalByRefObject, a caller in another application domain works through a proxy
''' and each call runs where this instance lives; ByRef arguments such as the exception holders and
''' Success flags are sent back to that caller when the call returns. Most methods hand a company id
''' to the data-access constructor. The Assessee, constitution, backup, registration, update and
''' account methods construct their objects without one. Apart from the disposal flag no state is
''' kept between calls, so the methods can be called in any order and do not depend on each other.
''' </summary>
<Serializable()> _
Public Class GetRemotClassObject
    Inherits MarshalByRefObject


    Implements IDisposable

    ''' <summary>
    ''' Becomes True on the first call to Dispose(Boolean) and is never reset, so only that first
    ''' call can reach GC.Collect; no other method reads it, so calls made after disposal still run
    ''' normally.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' Nothing to initialise: each method builds and releases its own data-access object, so an
    ''' instance carries no per-call state.
    ''' </summary>
    Public Sub New()

    End Sub

#Region "Setting_Class"

    ''' <summary>
    ''' The Boolean comes straight from Setting_Dalc.Insert. webexeption is passed ByRef down to
    ''' that call, so whatever the data layer assigns to it is what the caller sees afterwards.
    ''' </summary>
    Public Function Setting_Insert(ByVal alist_setting As ArrayList, ByVal CompId As Integer, ByRef webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim obj_Setting_Dalc As New Setting_Dalc(CompId)
        Setting_Insert = obj_Setting_Dalc.Insert(alist_setting, webexeption)
        obj_Setting_Dalc.Dispose()
    End Function

    Public Function GetSettingMaster(ByVal PremiseId As Integer, ByVal Fyear As Integer, ByVal CompID As Integer) As DataSet
        ' CompID is used only to construct Setting_Dalc; GetSettingMaster itself receives just
        ' PremiseId and Fyear.
        Dim obj_Setting_Dalc As New Setting_Dalc(CompID)
        GetSettingMaster = obj_Setting_Dalc.GetSettingMaster(PremiseId, Fyear)
        obj_Setting_Dalc.Dispose()
    End Function

  

#End Region

#Region "Assessee"
    Public Function Assessee_Insert(ByVal alist_Assessee As ArrayList, ByRef webexception As BrasatiaException.BrasatiaException) As Boolean
        ' DBService.Assessee is constructed with no company id, unlike the Premise, return and
        ' challan classes below, so none of the Assessee calls in this region take a CompId
        ' argument.
        Dim obj_Assessee As New DBService.Assessee
        Assessee_Insert = obj_Assessee.Insert(alist_Assessee, webexception)
        obj_Assessee.Dispose()
    End Function
    Public Function Assessee_CheckAssesseeExist(ByVal DisplayName As String) As Boolean
        ' The wrapper does no check of its own on DisplayName; an empty or Nothing value is passed
        ' as is to CheckAssesseeExist, and its Boolean is returned unchanged.
        Dim dbAssessee As New DBService.Assessee
        Assessee_CheckAssesseeExist = dbAssessee.CheckAssesseeExist(DisplayName)
        dbAssessee.Dispose()

    End Function

    ''' <summary>
    ''' Parameterless overload; the next overload passes an AssesseeId to the matching
    ''' GetDataAssessee overload. Visual Basic picks between them by argument count.
    ''' </summary>
    Public Function Assessee_GetDataAssessee() As DataSet
        Dim obj_Assessee As New DBService.Assessee
        Assessee_GetDataAssessee = obj_Assessee.GetDataAssessee()
        obj_Assessee.Dispose()
    End Function

    Public Function Assessee_GetDataAssessee(ByVal AssesseeId As Integer) As DataSet
        Dim obj_Assessee As New DBService.Assessee
        Assessee_GetDataAssessee = obj_Assessee.GetDataAssessee(AssesseeId)
        obj_Assessee.Dispose()
    End Function

    Public Function Assessee_Update(ByVal alist_Assessee As ArrayList, ByRef webexception As BrasatiaException.BrasatiaException) As Boolean
        ' Same shape as Assessee_Insert: the list goes through unchanged and the ByRef exception
        ' holder is threaded down to Update.
        Dim obj_Assessee As New DBService.Assessee
        Assessee_Update = obj_Assessee.Update(alist_Assessee, webexception)
        obj_Assessee.Dispose()
    End Function

    Public Function Assessee_DeleteAssessee(ByVal Id As Integer, ByRef webexception As BrasatiaException.BrasatiaException) As Boolean
        ' Deletes by Id; the Boolean and any exception the data layer assigns to webexception are
        ' the only outcome the caller receives.
        Dim obj_Assessee As New DBService.Assessee
        Assessee_DeleteAssessee = obj_Assessee.DeleteAssessee(Id, webexception)
        obj_Assessee.Dispose()
    End Function
    Public Function Assessee_CheckAssesseeExit(ByVal AssesseeID As Integer) As Boolean
        ' Both Assessee_CheckAssesseeExit overloads forward to the CheckAssesseeExit overload with
        ' the same argument list: this one passes AssesseeID, the next passes nothing.
        Dim dbAssessee As New DBService.Assessee
        Assessee_CheckAssesseeExit = dbAssessee.CheckAssesseeExit(AssesseeID)
        dbAssessee.Dispose()
    End Function
    Public Function Assessee_CheckAssesseeExit() As Boolean
        Dim dbAssessee As New DBService.Assessee
        Assessee_CheckAssesseeExit = dbAssessee.CheckAssesseeExit()
        dbAssessee.Dispose()
    End Function
    Public Function Assessee_GetDataAssesseeLogin() As DataSet
        Dim obj_Assessee As New DBService.Assessee
        ' Called without parentheses; Visual Basic invokes a parameterless member the same way
        ' with or without them.
        Assessee_GetDataAssesseeLogin = obj_Assessee.GetDataAssesseeLogin
        obj_Assessee.Dispose()

    End Function
    Public Function Assessee_CheckOrgDatabaseExist() As Boolean
        Dim dbAssessee As New DBService.Assessee
        Assessee_CheckOrgDatabaseExist = dbAssessee.CheckOrgDatabaseExist()
        dbAssessee.Dispose()
    End Function
#End Region



    Public Function GetDataConstitution() As DataSet
        ' Uses GenClass_Org rather than a company-bound data-access class, so the constitution
        ' list is fetched without a company id.
        Dim dbGenclasOrg As New GenClass_Org
        GetDataConstitution = dbGenclasOrg.GetDataConstitution
        dbGenclasOrg.Dispose()
    End Function

#Region "Premise"
    Public Function Premise_GetPremiseforReport(ByVal ID As Integer, ByVal CompID As Integer) As DataSet
        ' Every Premise method constructs DBService.Premise_Dalc with CompID and passes the
        ' remaining arguments on, in order, to one of its methods.
        Dim obj_Premise As New DBService.Premise_Dalc(CompID)
        Premise_GetPremiseforReport = obj_Premise.GetPremiseforReport(ID)
        obj_Premise.Dispose()
    End Function
    Public Function Premise_CheckPremiseExist(ByVal Fyear As Integer, ByVal CompID As Integer) As Boolean
        Dim obj_Premise As New DBService.Premise_Dalc(CompID)
        ' Only Fyear reaches CheckPremiseExist; the Boolean is returned unchanged.
        Premise_CheckPremiseExist = obj_Premise.CheckPremiseExist(Fyear)
        obj_Premise.Dispose()
    End Function

    Public Function Permisses_Insert(ByVal alist_Permisses As ArrayList, ByVal alist_ApplicableServices As ArrayList, ByVal CompId As Integer, ByRef webexecption As BrasatiaException.BrasatiaException) As Boolean
        ' Both lists are sent together in one Insert call, so the premise rows and its applicable
        ' services go to the data layer as a single operation.
        Dim obj_Permisses_Dalc As New DBService.Premise_Dalc(CompId)
        Permisses_Insert = obj_Permisses_Dalc.Insert(alist_Permisses, alist_ApplicableServices, webexecption)
        obj_Permisses_Dalc.Dispose()
    End Function

    Public Function Premise_GetEfilingdata(ByVal PremiseID As Integer, ByVal CompID As Integer) As DataSet
        Dim obj_Permisses_Dalc As New DBService.Premise_Dalc(CompID)
        ' The wrapper is named GetEfilingdata but it calls GetDataEfiling on the data layer, so
        ' search for that name when tracing this call.
        Premise_GetEfilingdata = obj_Permisses_Dalc.GetDataEfiling(PremiseID)
        obj_Permisses_Dalc.Dispose()
    End Function
    Public Function Premise_GetPremises(ByVal Fyear As Integer, ByVal CompID As Integer) As DataSet
        Dim obj_Permisses_Dalc As New DBService.Premise_Dalc(CompID)
        Premise_GetPremises = obj_Permisses_Dalc.GetPremises(Fyear)
        obj_Permisses_Dalc.Dispose()
    End Function
    Public Function Premise_GetGlobalInitData(ByVal Fyear As Integer, ByVal CompID As Integer) As DataSet
        Dim obj_Permisses_Dalc As New DBService.Premise_Dalc(CompID)
        Premise_GetGlobalInitData = obj_Permisses_Dalc.GetGlobalInitData(Fyear)
        obj_Permisses_Dalc.Dispose()
    End Function
    Public Function Premise_GetPremisesList(ByVal CompID As Integer) As DataSet
        Dim obj_Permisses_Dalc As New DBService.Premise_Dalc(CompID)
        ' Unlike Premise_GetPremises, no year is passed here; CompID is used only to construct
        ' Premise_Dalc.
        Premise_GetPremisesList = obj_Permisses_Dalc.GetPremisesList
        obj_Permisses_Dalc.Dispose()
    End Function
    Public Function Premise_GetPremiseDetail(ByVal ID As Integer, ByVal CompID As Integer) As DataSet
        Dim obj_Permisses_Dalc As New DBService.Premise_Dalc(CompID)
        Premise_GetPremiseDetail = obj_Permisses_Dalc.GetPremiseDetail(ID)
        obj_Permisses_Dalc.Dispose()
    End Function

    Public Function Permisses_Update(ByVal alist_Permisses As ArrayList, ByVal alist_ApplicableServices As ArrayList, ByVal CompId As Integer, ByRef webexecption As BrasatiaException.BrasatiaException) As Boolean
        ' Mirrors Permisses_Insert: the same pair of lists and the same ByRef exception holder,
        ' passed to Update instead.
        Dim obj_Permisses_Dalc As New DBService.Premise_Dalc(CompId)
        Permisses_Update = obj_Permisses_Dalc.Update(alist_Permisses, alist_ApplicableServices, webexecption)
        obj_Permisses_Dalc.Dispose()
    End Function
    Public Function Premise_DeleteRec(ByVal ID As Integer, ByVal CompID As Integer) As Boolean
        Dim objDALC_Class As New DBService.Premise_Dalc(CompID)
        ' No exception holder here, so a failed delete is reported only through the Boolean or as
        ' a thrown exception.
        Premise_DeleteRec = objDALC_Class.DeleteRec(ID)
        objDALC_Class.Dispose()
    End Function
    Public Function Premise_DeleteServiceRec(ByVal ID As Integer, ByVal CompID As Integer, ByRef webexecption As BrasatiaException.BrasatiaException) As Boolean
        Dim objDALC_Class As New DBService.Premise_Dalc(CompID)
        ' Unlike Premise_DeleteRec, this one passes the ByRef exception holder down to
        ' DeleteServiceRec.
        Premise_DeleteServiceRec = objDALC_Class.DeleteServiceRec(ID, webexecption)
        objDALC_Class.Dispose()
    End Function
    Public Function Premise_GetPremiseCode(ByVal Fyear As Integer, ByVal CompID As Integer) As DataSet
        Dim objDALC_Class As New DBService.Premise_Dalc(CompID)
        Premise_GetPremiseCode = objDALC_Class.GetPremiseCode(Fyear)
        objDALC_Class.Dispose()
    End Function
    Public Function Premise_DeleteNotification(ByVal ID As Integer, ByVal CompID As Integer) As Boolean
        Dim objDALC_Class As New DBService.Premise_Dalc(CompID)
        Premise_DeleteNotification = objDALC_Class.DeleteNotification(ID)
        objDALC_Class.Dispose()
    End Function
    Public Function Premise_CheckPremiseCodeExist(ByVal PremiseCode As String, ByVal Fyear As Integer, ByVal CompID As Integer) As Boolean
        Dim obj_Premise As New DBService.Premise_Dalc(CompID)
        ' Checks the PremiseCode string within one Fyear; the wrapper itself does not trim the
        ' code or check it for empty.
        Premise_CheckPremiseCodeExist = obj_Premise.CheckPremiseCodeExist(PremiseCode, Fyear)
        obj_Premise.Dispose()
    End Function
    Public Function Premise_DeleteNotificationAll(ByVal ID As ArrayList, ByVal CompID As Integer) As Boolean
        ' The parameter named ID is an ArrayList of ids, not a single id, and it goes to
        ' DeleteAllNotification. Premise_DeleteNotification above is the single-id version.
        Dim objPremise_DALC_Class As New DBService.Premise_Dalc(CompID)
        Premise_DeleteNotificationAll = objPremise_DALC_Class.DeleteAllNotification(ID)
        objPremise_DALC_Class.Dispose()
    End Function
#End Region

#Region "BankMaster_Dalc"
    Public Function BankMaster_Insert(ByVal Alist_BankMaster As ArrayList, ByVal CompId As Integer, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim BankMaster_Dalc As New BankMaster_DALC(CompId)
        ' Each BankMaster method constructs BankMaster_DALC with CompId and returns the result of
        ' one call on it.
        BankMaster_Insert = BankMaster_Dalc.Insert(Alist_BankMaster, Webexeption)
        BankMaster_Dalc.Dispose()
    End Function

    Public Function BankMaster_GetBankMaster(ByVal CompId As Integer) As DataSet
        Dim BankMaster_Dalc As New BankMaster_DALC(CompId)
        ' CompId is used twice: once to construct the object and again as the GetBankMaster
        ' argument.
        BankMaster_GetBankMaster = BankMaster_Dalc.GetBankMaster(CompId)
        BankMaster_Dalc.Dispose()
    End Function

    Public Function BankMaster_Update(ByVal Alist_BankMaster As ArrayList, ByVal CompId As Integer, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim BankMaster_Dalc As New BankMaster_DALC(CompId)
        ' As in GetBankMaster, CompId is passed to the constructor and then again to Update,
        ' between the list and the exception holder.
        BankMaster_Update = BankMaster_Dalc.Update(Alist_BankMaster, CompId, Webexeption)
        BankMaster_Dalc.Dispose()
    End Function

    ''' <summary>
    ''' There is no As clause, so the return type is Object. Callers get back whatever Delete
    ''' returns, boxed, and must convert it themselves to use it as a Boolean.
    ''' </summary>
    Public Function BankMaster_DeleteBankMaster(ByVal id As Integer, ByVal CompId As Integer, ByRef Webexeption As BrasatiaException.BrasatiaException)
        Dim BankMaster_Dalc As New BankMaster_DALC(CompId)
        BankMaster_DeleteBankMaster = BankMaster_Dalc.Delete(id, CompId, Webexeption)
        BankMaster_Dalc.Dispose()
    End Function


    ''' <summary>
    ''' This overload checks DisplayName alone; the overload below also passes an id to
    ''' CheckBSRCodeExist. Note that compid comes last in both, after the id.
    ''' </summary>
    Public Function BSRCOde_CheckExits(ByVal DisplayName As String, ByVal compid As Integer) As Boolean
        Dim BankMasetr_Dalc As New BankMaster_DALC(compid)
        BSRCOde_CheckExits = BankMasetr_Dalc.CheckBSRCodeExist(DisplayName)
        BankMasetr_Dalc.Dispose()
    End Function

    Public Function BSRCOde_CheckExits(ByVal DisplayName As String, ByVal id As Integer, ByVal compid As Integer) As Boolean
        Dim BankMasetr_Dalc As New BankMaster_DALC(compid)
        ' The extra id is passed as the second argument to CheckBSRCodeExist; this wrapper does
        ' not compare it with anything.
        BSRCOde_CheckExits = BankMasetr_Dalc.CheckBSRCodeExist(DisplayName, id)
        BankMasetr_Dalc.Dispose()
    End Function

#End Region

#Region "Return"

    Public Function St3Returns_GetMaxRevised_SR(ByVal AssesseeForFyearID As Integer, ByVal Period As String, ByVal CompID As Integer) As Integer
        Dim obj_Return_Dalc As New DBService.St3Returns_Dalc(CompID)
        ' Returns the Integer from GetMaxRevised_SR unchanged; CompID goes only to the
        ' St3Returns_Dalc constructor.
        St3Returns_GetMaxRevised_SR = obj_Return_Dalc.GetMaxRevised_SR(AssesseeForFyearID, Period)
        obj_Return_Dalc.Dispose()
    End Function

    Public Function St3Returns_RecordCountForDemo(ByVal CompID As Integer) As Integer
        Dim obj_Return_Dalc As New DBService.St3Returns_Dalc(CompID)
        ' Takes no filter other than the company used to construct St3Returns_Dalc.
        St3Returns_RecordCountForDemo = obj_Return_Dalc.RecordCountForDemo()
        obj_Return_Dalc.Dispose()
    End Function
    Public Function St3Returns_GetReportData(ByVal ReviseID As Integer, ByVal ReviseSr As Integer, ByVal AssesseeForFyearID As Integer, ByVal CompID As Integer, ByVal Period As String, ByVal Premiseid As Integer) As DataSet
        Dim obj_Return_Dalc As New DBService.St3Returns_Dalc(CompID)
        ' The arguments are reordered on the way through. CompID is removed, and Period and
        ' Premiseid follow AssesseeForFyearID. For example, (5, 2, 10, 1, "Q1", 7) becomes
        ' GetReportData(5, 2, 10, "Q1", 7).
        St3Returns_GetReportData = obj_Return_Dalc.GetReportData(ReviseID, ReviseSr, AssesseeForFyearID, Period, Premiseid)
        obj_Return_Dalc.Dispose()
    End Function
    Public Function St3Returns_GetReportDataISDOnly(ByVal ReviseID As Integer, ByVal ReviseSr As Integer, ByVal AssesseeForFyearID As Integer, ByVal CompID As Integer, ByVal Period As String, ByVal Premiseid As Integer) As DataSet
        Dim obj_Return_Dalc As New DBService.St3Returns_Dalc(CompID)
        ' Same argument order and reordering as St3Returns_GetReportData, but it calls
        ' GetReportDataISDonly.
        St3Returns_GetReportDataISDOnly = obj_Return_Dalc.GetReportDataISDonly(ReviseID, ReviseSr, AssesseeForFyearID, Period, Premiseid)
        obj_Return_Dalc.Dispose()
    End Function
    Public Function St3Returns_Insert(ByVal AssesseeForFyearID As Integer, ByVal Period As String, ByVal ReviseID As Integer, ByVal RevisedSr As Integer, ByVal alist_AllheadsData As ArrayList, ByVal alist_HeadsAttributesData As ArrayList, ByVal alist_AssessMemorandom As ArrayList, ByVal alist_AdvPayment_ChallanDetail As ArrayList, ByVal alist_Document_Details As ArrayList, ByVal alist_Revice As ArrayList, ByVal CompId As Integer, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim obj_Return_Dalc As New DBService.St3Returns_Dalc(CompId)
        ' All eleven remaining arguments go to Insert in the order they are declared here, so the
        ' order of the six lists must match Insert's parameter list exactly.
        St3Returns_Insert = obj_Return_Dalc.Insert(AssesseeForFyearID, Period, ReviseID, RevisedSr, alist_AllheadsData, alist_HeadsAttributesData, alist_AssessMemorandom, alist_AdvPayment_ChallanDetail, alist_Document_Details, alist_Revice, Webexeption)
        obj_Return_Dalc.Dispose()
    End Function

    Public Function St3Returns_GetData(ByVal CReviseID As Integer, ByVal CReviseSr As Integer, ByVal AssesseeForFyearID As Integer, ByVal CompID As Integer, ByVal Period As String, ByVal ReviseID As Integer, ByVal ReviseSr As Integer, ByVal IsLatest As Integer) As DataSet
        Dim obj_Return_Dalc As New DBService.St3Returns_Dalc(CompID)
        ' Carries two id pairs, CReviseID/CReviseSr and ReviseID/ReviseSr, plus the Integer
        ' IsLatest. All are passed in declared order, with CompID removed.
        St3Returns_GetData = obj_Return_Dalc.GetData(CReviseID, CReviseSr, AssesseeForFyearID, Period, ReviseID, ReviseSr, IsLatest)
        obj_Return_Dalc.Dispose()
    End Function
    Public Function St3Returns_GetDataChallanDetail(ByVal CReviseID As Integer, ByVal CReviseSr As Integer, ByVal AssesseeForFyearID As Integer, ByVal CompID As Integer, ByVal Period As String, ByVal ReviseID As Integer, ByVal ReviseSr As Integer, ByVal IsLatest As Integer) As DataSet
        Dim obj_Return_Dalc As New DBService.St3Returns_Dalc(CompID)
        ' Same signature and argument order as St3Returns_GetData; only the data-layer method
        ' differs.
        St3Returns_GetDataChallanDetail = obj_Return_Dalc.GetDataChallanDetail(CReviseID, CReviseSr, AssesseeForFyearID, Period, ReviseID, ReviseSr, IsLatest)
        obj_Return_Dalc.Dispose()
    End Function
    Public Function St3Returns_GetDataService(ByVal AssesseeForFyearID As Integer, ByVal CompID As Integer) As DataSet
        Dim obj_Return_Dalc As New DBService.St3Returns_Dalc(CompID)
        St3Returns_GetDataService = obj_Return_Dalc.GetDataService(AssesseeForFyearID)
        obj_Return_Dalc.Dispose()
    End Function

    ''' <summary>
    ''' The list order differs from St3Returns_Insert: here alist_AssessMemorandom comes before
    ''' alist_HeadsAttributesData, and that order is passed on to Update as is. Callers must match
    ''' this signature, not the Insert one.
    ''' </summary>
    Public Function St3Returns_Update(ByVal alist_AllheadsData As ArrayList, ByVal alist_AssessMemorandom As ArrayList, ByVal alist_HeadsAttributesData As ArrayList, ByVal alist_AdvPayment_ChallanDetail As ArrayList, ByVal alist_Document_Details As ArrayList, ByVal CompId As Integer, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim obj_Return_Dalc As New DBService.St3Returns_Dalc(CompId)
        St3Returns_Update = obj_Return_Dalc.Update(alist_AllheadsData, alist_AssessMemorandom, alist_HeadsAttributesData, alist_AdvPayment_ChallanDetail, alist_Document_Details, Webexeption)
        obj_Return_Dalc.Dispose()
    End Function


    Public Function St3Returns_GetDataGenXml(ByVal AssesseeForFyearID As Integer, ByVal CompID As Integer, ByVal Period As String, ByVal ReviseId As Integer, ByVal ReviseSr As Integer) As DataSet
        Dim obj_Return_Dalc As New DBService.St3Returns_Dalc(CompID)
        ' Period is moved ahead of the revise pair for GetDataGenXml, and CompID is dropped.
        St3Returns_GetDataGenXml = obj_Return_Dalc.GetDataGenXml(AssesseeForFyearID, Period, ReviseId, ReviseSr)
        obj_Return_Dalc.Dispose()

    End Function

    Public Function St3Return_DALC_Delete(ByVal Id As Integer, ByVal CompId As Integer, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim obj_Return_Dalc As New DBService.St3Returns_Dalc(CompId)
        ' The work is done by St3Returns_Dalc.DeleteDoc with the given Id and the ByRef exception
        ' holder.
        St3Return_DALC_Delete = obj_Return_Dalc.DeleteDoc(Id, Webexeption)
        obj_Return_Dalc.Dispose()
    End Function
#End Region

#Region "St3_Services"
    Public Function St3_Services_GetRevisedInfo(ByVal ApplicableServicesID As Integer, ByVal ServiceType As Integer, ByVal Period As String, ByVal CompID As Integer) As DataSet
        ' Every St3_Services method constructs DBService.St3_Services_DALC with the company id and
        ' forwards the rest unchanged.
        Dim obj_St3_Services_Dalc As New DBService.St3_Services_DALC(CompID)
        St3_Services_GetRevisedInfo = obj_St3_Services_Dalc.GetRevisedInfo(ApplicableServicesID, ServiceType, Period)
        obj_St3_Services_Dalc.Dispose()
    End Function

    Public Function St3_Services_Insert(ByVal ApplicableServicesID As Integer, ByVal ServiceType As Integer, ByVal Period As String, ByVal UpdateSetNLatest As Boolean, ByVal ReviseId As Integer, ByVal ReviseSr As Integer, ByVal alist_AllheadsData As ArrayList, ByVal alist_HeadsAttributesData As ArrayList, ByVal CompId As Integer, ByRef Webtexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim obj_St3_Services_Dalc As New DBService.St3_Services_DALC(CompId)
        ' UpdateSetNLatest and the revise pair are passed before the two lists, in the same order
        ' Insert takes them; the exception holder is last.
        St3_Services_Insert = obj_St3_Services_Dalc.Insert(ApplicableServicesID, ServiceType, Period, UpdateSetNLatest, ReviseId, ReviseSr, alist_AllheadsData, alist_HeadsAttributesData, Webtexeption)
        obj_St3_Services_Dalc.Dispose()
    End Function

    Public Function St3_Services_GetData(ByVal ApplicableServicesID As Integer, ByVal ServiceType As Integer, ByVal Period As String, ByVal ReviseID As Integer, ByVal ReviseSr As Integer, ByVal CompID As Integer) As DataSet
        Dim obj_St3_Services_Dalc As New DBService.St3_Services_DALC(CompID)
        ' CompID is last in this signature, but it is used only for the constructor; the five
        ' other arguments reach GetData in order.
        St3_Services_GetData = obj_St3_Services_Dalc.GetData(ApplicableServicesID, ServiceType, Period, ReviseID, ReviseSr)
        obj_St3_Services_Dalc.Dispose()
    End Function

    Public Function St3_Services_Update(ByVal alist_AllheadsData As ArrayList, ByVal CompId As Integer, ByRef Webtexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim obj_St3_Services_Dalc As New DBService.St3_Services_DALC(CompId)
        ' Only the heads list and the exception holder reach Update; no keys are passed
        ' separately.
        St3_Services_Update = obj_St3_Services_Dalc.Update(alist_AllheadsData, Webtexeption)
        obj_St3_Services_Dalc.Dispose()
    End Function
#End Region

#Region "Challan_Dalc"


    Public Function Challan_GetDataChallan(ByVal AssesseeForFyearID As Integer, ByVal RevisedID As Integer, ByVal RevisedSr As Integer, ByVal Period As String, ByVal CompId As Integer) As DataSet
        ' Every Challan method constructs DBService.Challan_DALC with the company id and makes a
        ' single call.
        Dim obj_Challan_Dalc As New DBService.Challan_DALC(CompId)
        Challan_GetDataChallan = obj_Challan_Dalc.GetDataChallan(AssesseeForFyearID, RevisedID, RevisedSr, Period)
        obj_Challan_Dalc.Dispose()
    End Function

    Public Function Challan_CheckRecordExist(ByVal AssesseeForFyearID As Integer, ByVal RevisedID As Integer, ByVal RevisedSr As Integer, ByVal Period As String, ByVal CompId As Integer) As Integer
        Dim obj_Challan_Dalc As New DBService.Challan_DALC(CompId)
        ' Returns the data layer's Integer as is. The wrapper does not turn it into a Boolean, so
        ' callers must do that comparison themselves.
        Challan_CheckRecordExist = obj_Challan_Dalc.CheckRecordExist(AssesseeForFyearID, RevisedID, RevisedSr, Period)
        obj_Challan_Dalc.Dispose()
    End Function

    Public Function Challan_GetMaxRevised_SR(ByVal AssesseeForFyearID As Integer, ByVal Period As String, ByVal CompID As Integer) As Integer
        Dim obj_Challan_Dalc As New DBService.Challan_DALC(CompID)
        ' Same arguments as St3Returns_GetMaxRevised_SR, but the value comes from the challan data
        ' layer.
        Challan_GetMaxRevised_SR = obj_Challan_Dalc.GetMaxRevised_SR(AssesseeForFyearID, Period)
        obj_Challan_Dalc.Dispose()
    End Function

    Public Function Challan_GetDataChallanMas(ByVal AssesseeForFyearID As Integer, ByVal CompID As Integer) As DataSet
        Dim obj_Challan_Dalc As New DBService.Challan_DALC(CompID)
        ' Filtered by AssesseeForFyearID only; there is no period or revise pair.
        Challan_GetDataChallanMas = obj_Challan_Dalc.GetDataChallanMas(AssesseeForFyearID)
        obj_Challan_Dalc.Dispose()
    End Function

    Public Function Challan_Insert(ByVal alist_Challan As ArrayList, ByVal CompId As Integer, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim obj_Challan_Dalc As New DBService.Challan_DALC(CompId)
        ' List-only overload. The overload below also passes the assessee, revise pair and period
        ' ahead of the list.
        Challan_Insert = obj_Challan_Dalc.Insert(alist_Challan, Webexeption)
        obj_Challan_Dalc.Dispose()
    End Function

    Public Function Challan_Insert(ByVal AssesseeForFyearID As Integer, ByVal RevisedID As Integer, ByVal RevisedSr As Integer, ByVal Period As String, ByVal alist_Challan As ArrayList, ByVal CompId As Integer, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim obj_Challan_Dalc As New DBService.Challan_DALC(CompId)
        ' Key fields first, then the list, then the exception holder. Both overloads return the
        ' data layer's Boolean unchanged.
        Challan_Insert = obj_Challan_Dalc.Insert(AssesseeForFyearID, RevisedID, RevisedSr, Period, alist_Challan, Webexeption)
        obj_Challan_Dalc.Dispose()
    End Function

    Public Function Challan_GetDataChallanList(ByVal AssesseeForFyearID As Integer, ByVal MonthQrtId As Integer, ByVal CompId As Integer) As DataSet
        Dim obj_Challan_Dalc As New DBService.Challan_DALC(CompId)
        ' MonthQrtId is passed through as is; this wrapper does not range-check it.
        Challan_GetDataChallanList = obj_Challan_Dalc.GetDataChallanList(AssesseeForFyearID, MonthQrtId)
        obj_Challan_Dalc.Dispose()
    End Function

    Public Function Challan_Update(ByVal alist_Challan As ArrayList, ByVal CompId As Integer, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim obj_Challan_Dalc As New DBService.Challan_DALC(CompId)
        Challan_Update = obj_Challan_Dalc.Update(alist_Challan, Webexeption)
        obj_Challan_Dalc.Dispose()
    End Function

    Public Function Challan_DeleteChallan(ByVal ChallanId As Integer, ByVal CompID As Integer, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim obj_Challan_Dalc As New DBService.Challan_DALC(CompID)
        ' Deletes one challan by ChallanId; the outcome is the Boolean plus anything assigned to
        ' the exception holder.
        Challan_DeleteChallan = obj_Challan_Dalc.DeleteChallan(ChallanId, Webexeption)
        obj_Challan_Dalc.Dispose()
    End Function

    Public Function Challan_GetChallanReportData(ByVal ChallanId As Integer, ByVal PremiseID As Integer, ByVal CompID As Integer) As DataSet
        Dim obj_Challan_Dalc As New DBService.Challan_DALC(CompID)
        ' The data-layer method carries the same name as this wrapper; only ChallanId and
        ' PremiseID are passed to it.
        Challan_GetChallanReportData = obj_Challan_Dalc.Challan_GetChallanReportData(ChallanId, PremiseID)
        obj_Challan_Dalc.Dispose()
    End Function
#End Region

#Region "DetailsEntry"
    Public Function DetailEntry_DALC_Insert(ByVal alist_DetailBillEntry As ArrayList, ByVal CompId As Integer, ByRef webexeption As BrasatiaException.BrasatiaException) As Boolean
        ' Every DetailsEntry method constructs DBService.DetailEntry_DALC with the company id.
        Dim obj_DetailBillEntry_DALC As New DBService.DetailEntry_DALC(CompId)
        DetailEntry_DALC_Insert = obj_DetailBillEntry_DALC.Insert(alist_DetailBillEntry, webexeption)
        obj_DetailBillEntry_DALC.Dispose()
    End Function

    Public Function DetailEntry_DALCGetData(ByVal ServiceType As Integer, ByVal ApplicableServiceId As Integer, ByVal Period As String, ByVal EntryType As Integer, ByVal allheadID As Integer, ByVal CompID As Integer) As DataSet
        Dim obj_DetailBillEntry_DALC As New DBService.DetailEntry_DALC(CompID)
        ' ServiceType, ApplicableServiceId, Period, EntryType and allheadID are passed in declared
        ' order; CompID is used only for the constructor.
        DetailEntry_DALCGetData = obj_DetailBillEntry_DALC.GetData(ServiceType, ApplicableServiceId, Period, EntryType, allheadID)
        obj_DetailBillEntry_DALC.Dispose()
    End Function

    'Document Entry 1
    Public Function DetailEntry_DALC_InsertDocEntry1(ByVal alist_DetailBillEntry As ArrayList, ByVal CompId As Integer) As Boolean
        Dim obj_DetailBillEntry_DALC As New DBService.DetailEntry_DALC(CompId)
        ' No exception holder: InsertDocEntry1 takes only the list, so failures show up only
        ' through the Boolean or as a thrown exception.
        DetailEntry_DALC_InsertDocEntry1 = obj_DetailBillEntry_DALC.InsertDocEntry1(alist_DetailBillEntry)
        obj_DetailBillEntry_DALC.Dispose()
    End Function
    Public Function DetailEntry_DALC_DeleteDocEntry1(ByVal BillId As Integer, ByVal CompId As Integer) As Boolean
        Dim obj_DetailBillEntry_DALC As New DBService.DetailEntry_DALC(CompId)
        ' Turns the value from deleteEntry1 into a Boolean by testing it against zero: 0 gives
        ' False, while 3 or -1 both give True.
        DetailEntry_DALC_DeleteDocEntry1 = Not (obj_DetailBillEntry_DALC.deleteEntry1(BillId) = 0)
        obj_DetailBillEntry_DALC.Dispose()
    End Function

    Public Function DetailEntry_DALCGetDataDocEntry1(ByVal ServiceType As Integer, ByVal ApplicableServiceId As Integer, ByVal Period As String, ByVal EntryType As Integer, ByVal allheadID As Integer, ByVal CompID As Integer) As DataSet
        Dim obj_DetailBillEntry_DALC As New DBService.DetailEntry_DALC(CompID)
        ' Same five filter arguments as DetailEntry_DALCGetData, read through GetDataDocEntry1.
        DetailEntry_DALCGetDataDocEntry1 = obj_DetailBillEntry_DALC.GetDataDocEntry1(ServiceType, ApplicableServiceId, Period, EntryType, allheadID)
        obj_DetailBillEntry_DALC.Dispose()
    End Function

    Public Function DetailEntry_DALC_Delete(ByVal alist_DetailBillEntry As ArrayList, ByVal CompId As Integer, ByRef webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim obj_DetailBillEntry_DALC As New DBService.DetailEntry_DALC(CompId)
        ' Removes the rows described by the list through DeleteRec; the exception holder is passed
        ' down ByRef.
        DetailEntry_DALC_Delete = obj_DetailBillEntry_DALC.DeleteRec(alist_DetailBillEntry, webexeption)
        obj_DetailBillEntry_DALC.Dispose()
    End Function

    Public Function DetailEntry_DALC_InsertAbatment(ByVal alist_AbatmentEntry As ArrayList, ByVal CompId As Integer, ByRef webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim obj_DetailBillEntry_DALC As New DBService.DetailEntry_DALC(CompId)
        ' Abatement rows use their own InsertAbatment call; their list is not mixed with the
        ' bill-entry list.
        DetailEntry_DALC_InsertAbatment = obj_DetailBillEntry_DALC.InsertAbatment(alist_AbatmentEntry, webexeption)
        obj_DetailBillEntry_DALC.Dispose()
    End Function

    Public Function DetailEntry_DALC_GetDataAbatment(ByVal ServiceType As Integer, ByVal ApplicableServiceId As Integer, ByVal Period As String, ByVal EntryType As Integer, ByVal allheadID As Integer, ByVal CompID As Integer) As DataSet
        Dim obj_DetailBillEntry_DALC As New DBService.DetailEntry_DALC(CompID)
        ' Same filter arguments as the other DetailsEntry reads, sent to GetDataAbatment.
        DetailEntry_DALC_GetDataAbatment = obj_DetailBillEntry_DALC.GetDataAbatment(ServiceType, ApplicableServiceId, Period, EntryType, allheadID)
        obj_DetailBillEntry_DALC.Dispose()
    End Function

    Public Function DetailEntry_DALC_DeleteAbatment(ByVal headid As Integer, ByVal serviceID As Integer, ByVal AbtId As Integer, ByVal CompId As Integer, ByRef webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim obj_DetailBillEntry_DALC As New DBService.DetailEntry_DALC(CompId)
        ' headid, serviceID and AbtId together identify the row and are passed in that order to
        ' DeleteDataAbatment.
        DetailEntry_DALC_DeleteAbatment = obj_DetailBillEntry_DALC.DeleteDataAbatment(headid, serviceID, AbtId, webexeption)
        obj_DetailBillEntry_DALC.Dispose()
    End Function
#End Region

#Region "Cenvat_Credit"
    Public Function CenvatCredit_DALC_Insert(ByVal alist_CenvatCredit As ArrayList, ByVal CompId As Integer, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean
        ' Both Cenvat methods that write data pass the ByRef exception holder down to the data
        ' layer.
        Dim obj_CenvatCredit_DALC As New DBService.CenvatCredit_DALC(CompId)
        CenvatCredit_DALC_Insert = obj_CenvatCredit_DALC.Insert(alist_CenvatCredit, Webexeption)
        obj_CenvatCredit_DALC.Dispose()
    End Function

    Public Function Cenvat_GetDataCenvat(ByVal AssesseeForFyearID As Integer, ByVal Period As String, ByVal EntryType As Integer, ByVal CompID As Integer) As DataSet
        Dim obj_CenvatCredit_DALC As New DBService.CenvatCredit_DALC(CompID)
        ' AssesseeForFyearID, Period and EntryType are passed unchanged; CompID is used only for
        ' the constructor.
        Cenvat_GetDataCenvat = obj_CenvatCredit_DALC.GetDataCenvat(AssesseeForFyearID, Period, EntryType)
        obj_CenvatCredit_DALC.Dispose()
    End Function

    Public Function Cenvate_DALC_DeleteCenvat(ByVal BillId As Integer, ByVal CompId As Integer, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim obj_CenvatCredit_DALC As New DBService.CenvatCredit_DALC(CompId)
        ' Same zero test as DeleteDocEntry1: a result of 0 from deleteCenvat gives False, and any
        ' other value, such as 1, gives True.
        Cenvate_DALC_DeleteCenvat = Not (obj_CenvatCredit_DALC.deleteCenvat(BillId, Webexeption) = 0)
        obj_CenvatCredit_DALC.Dispose()
    End Function
#End Region

    ''' <summary>
    ''' Disposal core called by Dispose(). A derived class may override it, since it is Overridable.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            ' When disposing is False nothing runs inside the guard, but the flag below is still
            ' set.
            If disposing Then
                ' This class holds no resources of its own, so the only work on the first
                ' disposing call is a full garbage collection.
                GC.Collect()
            End If
        End If
        ' Set outside both If blocks, so any first call marks the instance disposed whether
        ' disposing was True or False.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Passes True so that the GC.Collect branch is taken on the first call.
        Dispose(True)
        ' Tells the runtime not to run a finalizer for this instance, since disposal has already
        ' run.
        GC.SuppressFinalize(Me)
    End Sub
#End Region


#Region "BackUp / Restore"

    Public Function AssesseeInsert(ByVal alist_Assessee As ArrayList, ByRef webexeption As BrasatiaException.BrasatiaException) As Integer
        ' BackupRestore_DALC is constructed without a company id. The Integer comes from
        ' Insertassese rather than a Boolean, and the exception holder is passed down.
        Dim obj_BackupRestore_DALC As New DBService.BackupRestore_DALC
        AssesseeInsert = obj_BackupRestore_DALC.Insertassese(alist_Assessee, webexeption)
        obj_BackupRestore_DALC.Dispose()
    End Function

    Public Function BackUp_GetDataAssessee() As DataSet
        Dim obj_BackupRestore_DALC As New DBService.BackupRestore_DALC
        ' Reads assessees through the parameterless BackupRestore_DALC constructor.
        BackUp_GetDataAssessee = obj_BackupRestore_DALC.GetDataAssessee
        obj_BackupRestore_DALC.Dispose()
    End Function

    Public Function UpdateDatabase_Assessee(ByVal Id As Integer) As Integer
        Dim obj_BackupRestore_DALC As New DBService.BackupRestore_DALC
        ' Returns the Integer from UpdateDatabase for the given Id unchanged.
        UpdateDatabase_Assessee = obj_BackupRestore_DALC.UpdateDatabase(Id)
        obj_BackupRestore_DALC.Dispose()
    End Function

    Public Function GetTempDataAssessee(ByVal Path As String) As DataSet
        ' This is the only backup call that passes a value to the constructor: Path is given to
        ' BackupRestore_DALC before GetTempDataAssessee runs with no arguments.
        Dim obj_BackupRestore_DALC As New DBService.BackupRestore_DALC(Path)
        GetTempDataAssessee = obj_BackupRestore_DALC.GetTempDataAssessee()
        obj_BackupRestore_DALC.Dispose()
    End Function

#End Region

#Region "St3_Revise"

    Public Function Revice_GetdataRevised(ByVal AssesseeForFyearID As Integer, ByVal RevisedID As Integer, ByVal Period As String, ByVal CompID As Integer) As DataSet
        ' Every St3_Revise method constructs DBService.St3_Revise_DALC with the company id; here
        ' the id, RevisedID and Period are passed in order.
        Dim obj_Revise As New DBService.St3_Revise_DALC(CompID)
        Revice_GetdataRevised = obj_Revise.GetdataRevised(AssesseeForFyearID, RevisedID, Period)
        obj_Revise.Dispose()

    End Function

    Public Function Revice_CheckRecordExist(ByVal AssesseeForFyearID As Integer, ByVal ReturnType As String, ByVal RevisedID As Integer, ByVal RevisedSr As Integer, ByVal Period As String, ByVal CompID As Integer) As Integer
        Dim obj_Revise As New DBService.St3_Revise_DALC(CompID)
        ' ReturnType is passed between the assessee id and the revise pair. The Integer result is
        ' returned without being converted.
        Revice_CheckRecordExist = obj_Revise.CheckRecordExist(AssesseeForFyearID, ReturnType, RevisedID, RevisedSr, Period)
        obj_Revise.Dispose()
    End Function

    Public Function CheckReviceData(ByVal AssesseeForFyearID As Integer, ByVal CompID As Integer, ByVal Period As String) As DataSet
        Dim obj_Revise As New DBService.St3_Revise_DALC(CompID)
        ' The wrapper is named CheckReviceData but it calls CheckDataForRevice; Period is moved
        ' after AssesseeForFyearID.
        CheckReviceData = obj_Revise.CheckDataForRevice(AssesseeForFyearID, Period)
        obj_Revise.Dispose()
    End Function
    Public Function InsertRevise(ByVal alist_revice As ArrayList, ByVal compid As Integer, ByRef webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim obj_Revise As New DBService.St3_Revise_DALC(compid)
        ' Inserts revise rows through InsertRevise, with the exception holder passed ByRef.
        InsertRevise = obj_Revise.InsertRevise(alist_revice, webexeption)
        obj_Revise.Dispose()
    End Function
#End Region

#Region "StReturn_Revice"

    Public Function St3Returns_GetDataRevices(ByVal AssesseeForFyearID As Integer, ByVal CompID As Integer, ByVal Period As String, ByVal RevisedSr As Integer) As DataSet
        ' Although this region is about revisions, it uses St3Returns_Dalc, not St3_Revise_DALC;
        ' Period is moved ahead of RevisedSr.
        Dim obj_Revise As New DBService.St3Returns_Dalc(CompID)
        St3Returns_GetDataRevices = obj_Revise.GetDataRevise(AssesseeForFyearID, Period, RevisedSr)
        obj_Revise.Dispose()
    End Function

    Public Function St3Returns_UpdateRevice(ByVal alist_AllheadsData As ArrayList, ByVal alist_AssessMemorandom As ArrayList, ByVal alist_AdvPayment_ChallanDetail As ArrayList, ByVal alist_Document_Details As ArrayList, ByVal alist_Challan As ArrayList, ByVal CompId As Integer, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim obj_Revise As New DBService.St3Returns_Dalc(CompId)
        ' Five lists, including alist_Challan, go to Updaterevice in the order declared here,
        ' followed by the exception holder.
        St3Returns_UpdateRevice = obj_Revise.Updaterevice(alist_AllheadsData, alist_AssessMemorandom, alist_AdvPayment_ChallanDetail, alist_Document_Details, alist_Challan, Webexeption)
        obj_Revise.Dispose()
    End Function

#End Region


#Region "ApplicationRegistration"

    Public Function ApplicationRegistration_DALC_GetRegistrationYear() As Integer
        ' The registration and update objects are not disposed: the wrapper only clears its local
        ' reference once it has the result.
        Dim obj_ApplicationRegistration_DALC As New DBService.ApplicationRegistration_DALC
        ApplicationRegistration_DALC_GetRegistrationYear = obj_ApplicationRegistration_DALC.GetRegistrationYear
        ' Clearing the variable drops this method's only reference; the object becomes eligible
        ' for collection just as it would at End Function.
        obj_ApplicationRegistration_DALC = Nothing
    End Function

    Public Function ApplicationRegistration_DALC_GetCDKey() As String
        Dim obj_ApplicationRegistration_DALC As New DBService.ApplicationRegistration_DALC
        ' Returns the String from GetCDKey unchanged.
        ApplicationRegistration_DALC_GetCDKey = obj_ApplicationRegistration_DALC.GetCDKey
        obj_ApplicationRegistration_DALC = Nothing
    End Function

    Public Sub ApplicationRegistration_DALC_SetCDKey(ByVal mdl_CDKey As String)
        Dim obj_ApplicationRegistration_DALC As New DBService.ApplicationRegistration_DALC
        ' A Sub, so the caller gets no result back; any failure in SetCDKey reaches the caller
        ' only as a thrown exception.
        obj_ApplicationRegistration_DALC.SetCDKey(mdl_CDKey)
        obj_ApplicationRegistration_DALC = Nothing
    End Sub

    Public Function ApplicationRegistration_DALC_CheckValidClint(ByVal Clintname As String) As Boolean
        Dim obj_ApplicationRegistration_DALC As New DBService.ApplicationRegistration_DALC
        ' Clintname is passed through without any check; the Boolean comes from CheckValidClint.
        ApplicationRegistration_DALC_CheckValidClint = obj_ApplicationRegistration_DALC.CheckValidClint(Clintname)
        obj_ApplicationRegistration_DALC = Nothing
    End Function

    Public Function ApplicationRegistration_DALC_IsServerConnected() As Boolean
        Dim obj_ApplicationRegistration_DALC As New DBService.ApplicationRegistration_DALC
        ' Each call builds a new ApplicationRegistration_DALC, so no connection result is kept
        ' between calls.
        ApplicationRegistration_DALC_IsServerConnected = obj_ApplicationRegistration_DALC.IsServerConnected()
        obj_ApplicationRegistration_DALC = Nothing
    End Function

#End Region

    Public Function cls_LocalUpdate_DALC_Get_liveupdatexml(ByRef Success As Boolean) As Byte()
        Dim obj_LocalUpdate_DALC As New DBService.cls_LocalUpdate_DALC
        ' Performs the same data-layer call as Get_liveupdatexml further down; the two public
        ' names reach one method.
        cls_LocalUpdate_DALC_Get_liveupdatexml = obj_LocalUpdate_DALC.Get_liveupdatexml(Success)
        obj_LocalUpdate_DALC = Nothing
    End Function

#Region "WebUpdate"
    Public Function Get_ServiceTaxzip(ByRef Success As Boolean) As Byte()
        Dim obj_LocalUpdate_DALC As New DBService.cls_LocalUpdate_DALC
        ' Every WebUpdate method returns the bytes from the data layer and passes Success ByRef.
        ' Callers should check Success before using the array.
        Get_ServiceTaxzip = obj_LocalUpdate_DALC.Get_ServiceTaxzip(Success)
        obj_LocalUpdate_DALC = Nothing
    End Function
    Public Function Get_DALCzip(ByRef Success As Boolean) As Byte()
        Dim obj_LocalUpdate_DALC As New DBService.cls_LocalUpdate_DALC
        ' Same pattern as Get_ServiceTaxzip, calling Get_DALCzip instead.
        Get_DALCzip = obj_LocalUpdate_DALC.Get_DALCzip(Success)
        obj_LocalUpdate_DALC = Nothing
    End Function
    Public Function Get_BLLzip(ByRef Success As Boolean) As Byte()
        Dim obj_LocalUpdate_DALC As New DBService.cls_LocalUpdate_DALC
        Get_BLLzip = obj_LocalUpdate_DALC.Get_BLLzip(Success)
        obj_LocalUpdate_DALC = Nothing
    End Function
    Public Function Get_Entityzip(ByRef Success As Boolean) As Byte()
        Dim obj_LocalUpdate_DALC As New DBService.cls_LocalUpdate_DALC
        Get_Entityzip = obj_LocalUpdate_DALC.Get_Entityzip(Success)
        obj_LocalUpdate_DALC = Nothing
    End Function
    Public Function Get_OtherUtilzip(ByRef Success As Boolean) As Byte()
        Dim obj_LocalUpdate_DALC As New DBService.cls_LocalUpdate_DALC
        Get_OtherUtilzip = obj_LocalUpdate_DALC.Get_OtherUtilzip(Success)
        obj_LocalUpdate_DALC = Nothing
    End Function
    Public Function Get_WebControlzip(ByRef Success As Boolean) As Byte()
        Dim obj_LocalUpdate_DALC As New DBService.cls_LocalUpdate_DALC
        Get_WebControlzip = obj_LocalUpdate_DALC.Get_WebControlzip(Success)
        obj_LocalUpdate_DALC = Nothing
    End Function
    Public Function Get_WebControlCSzip(ByRef Success As Boolean) As Byte()
        Dim obj_LocalUpdate_DALC As New DBService.cls_LocalUpdate_DALC
        Get_WebControlCSzip = obj_LocalUpdate_DALC.Get_WebControlCSzip(Success)
        obj_LocalUpdate_DALC = Nothing
    End Function
    Public Function Get_STLUzip(ByRef Success As Boolean) As Byte()
        Dim obj_LocalUpdate_DALC As New DBService.cls_LocalUpdate_DALC
        Get_STLUzip = obj_LocalUpdate_DALC.Get_STLUzip(Success)
        obj_LocalUpdate_DALC = Nothing
    End Function
    Public Function Get_ExcelTempletzip(ByRef Success As Boolean) As Byte()
        Dim obj_LocalUpdate_DALC As New DBService.cls_LocalUpdate_DALC
        Get_ExcelTempletzip = obj_LocalUpdate_DALC.Get_ExcelTempletzip(Success)
        obj_LocalUpdate_DALC = Nothing
    End Function

    Public Function Get_liveupdatexml(ByRef Success As Boolean) As Byte()
        Dim obj_LocalUpdate_DALC As New DBService.cls_LocalUpdate_DALC
        ' Identical in body to cls_LocalUpdate_DALC_Get_liveupdatexml, so either name gives the
        ' same bytes and the same Success flag.
        Get_liveupdatexml = obj_LocalUpdate_DALC.Get_liveupdatexml(Success)
        obj_LocalUpdate_DALC = Nothing
    End Function

#End Region
    Public Function DALC_InsertAccount(ByVal alist_Acct As ArrayList, ByRef webex As BrasatiaException.BrasatiaException) As Boolean
        ' Uses the unqualified Assessee type with its parameterless constructor, so no company id
        ' is involved. The Boolean from InsertAccount is returned and webex is passed down ByRef.
        Dim obj_DALC As New Assessee
        DALC_InsertAccount = obj_DALC.InsertAccount(alist_Acct, webex)
        obj_DALC.Dispose()
    End Function

End Class
