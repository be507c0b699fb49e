' Entities of a company database: ST-3 returns, per-service head data and revisions.

<Serializable()> Public Class AllHeadsData
    Inherits Entity_BaseClass
    ''' <summary>
    ''' One amount for one head of one service in one month; RevisedId, RevisedSr and IsLatest
    ''' version the row, as they do in the other return tables below.
    ''' </summary>
    Public Id As Integer
    Public ApplicableServicesID As Integer
    Public AllHeadsID As Integer
    Public Amount As Double
    Public MonthId As Integer
    Public ServiceType As Integer
    Public ReturnType As String = ""
    Public RevisedId As Integer
    Public RevisedSr As Integer
    ''' <summary>
    ''' Defaults to 1 so a newly built row counts as the current revision unless the caller sets 0.
    ''' </summary>
    Public IsLatest As Integer = 1
    Public delFlag As Integer
End Class

<Serializable()> Public Class AllHeadsAttributesData
    Inherits Entity_BaseClass
    Public Id As Integer
    Public HeadAttributesID As Integer
    Public AllHeadsDataID As Integer
End Class

''' <summary>
''' Same shape as AllHeadsData but keyed by the year row instead of a service;
''' CenvatCredit_BillDetailS uses rows of this class for its three duty parts.
''' </summary>
<Serializable()> Public Class AllServiceData
    Inherits Entity_BaseClass
    Public Id As Integer
    Public AssesseeForFyearID As Integer
    Public AllHeadsID As Integer
    Public Amount As Double
    Public MonthId As Integer
    Public ReturnType As String = ""
    Public RevisedId As Integer
    Public RevisedSr As Integer
    Public IsLatest As Integer = 1
    Public delFlag As Integer
End Class

<Serializable()> Public Class AllServiceAttributesData
    Inherits Entity_BaseClass
    Public Id As Integer
    Public HeadAttributesID As Integer
    Public AllServiceDataID As Integer
End Class

<Serializable()> Public Class AdvPayment_ChallanDetail
    Inherits Entity_BaseClass
    Public Id As Integer
    Public AllServiceDataID As Integer
    Public ChallanNo As String = ""
    Public ChallanDate As Date
    ''' <summary>
    ''' The BSR code is stored as text here, unlike Challan, which refers to a BankMaster row
    ''' through BSRCodeId.
    ''' </summary>
    Public BSRCode As String = ""
    Public RevisedId As Integer
    Public RevisedSr As Integer
    Public IsLatest As Integer = 1
    Public delFlag As Integer
End Class

<Serializable()> Public Class Document_Details
    Inherits Entity_BaseClass
    Public Id As Integer
    Public AssesseeForFyearID As Integer
    Public PaymentTypeID As Integer
    Public Pay_Month As Integer
    Public DocumentNo As String = ""
    Public DocumentDate As Date
    Public RevisedId As Integer
    Public RevisedSr As Integer
    Public IsLatest As Integer = 1
    Public DelFlag As Integer
End Class

<Serializable()> Public Class Assessment_MEMORANDUM
    Inherits Entity_BaseClass
    Public Id As Integer
    Public AssesseeForFyearID As Integer
    Public FlagC1 As String = ""
    Public ReturnType As String = ""
    Public RevisedId As Integer
    Public RevisedSr As Integer
    Public IsLatest As Integer = 1
    Public IsApplicable As Integer
    Public Auth_Name As String = ""
    Public Place As String = ""
    ''' <summary>
    ''' Left unset, this holds the default Date value, midnight of 1 January of year 1, rather than
    ''' an empty value.
    ''' </summary>
    Public Fil_Date As Date
    Public StrpName As String = ""
    Public Strp_IdNo As String = ""
End Class

<Serializable()> Public Class Revice_Information
    Inherits Entity_BaseClass
    Public Id As Integer
    Public ReviceReciptNo As String = ""
    Public SubmitDate As Date
    Public AssesseeForFyearID As Integer
    ''' <summary>
    ''' MonthId is a String in this class while it is an Integer in the other entities, so the
    ''' column walk binds it as VarChar.
    ''' </summary>
    Public MonthId As String = ""
    Public ReviceSrNo As Integer
    Public delFlag As Integer
End Class
