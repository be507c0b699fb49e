' Entities of a company database (Comp<N>.mdb): settings, banks and premises.

<Serializable()> Public Class SettingMaster
    Inherits Entity_BaseClass
    Public Id As Integer
    Public DataEntryType As Integer
    Public FYear As Integer
End Class

<Serializable()> Public Class BankMaster
    Inherits Entity_BaseClass
    Public Id As Integer
    ''' <summary>
    ''' BsrCode is text, so leading zeros as in 0510001 are kept; the bank tests show codes compared
    ''' with surrounding spaces ignored, and a deleted bank's code no longer counted as taken.
    ''' </summary>
    Public BsrCode As String = ""
    Public delflag As Integer
End Class

''' <summary>
''' A premise of a taxpayer; its address, telephone, mobile, authorised person and e-filing login
''' live in their own tables and are tied to it by the AssesseeSTC* link rows that carry both Ids.
''' </summary>
<Serializable()> Public Class AssesseeSTCDetail
    Inherits Entity_BaseClass
    Public Id As Integer
    Public AssesseeID As Integer
    Public LTU_CITY As String = ""
    Public PREMISES_CODE As String = ""
    ''' <summary>
    ''' Yes/no flags are Integers because Entity_BaseClass walks only Integer, Double, String and
    ''' Date fields; a Boolean field would never reach the database.
    ''' </summary>
    Public Is_LARGE_TAXPAYER As Integer
    Public STC_NUMBER As String = ""
    Public IsInputServiceDistributor As Integer
    Public CommissionName As String = ""
    Public CommissionCode As String = ""
    Public DivisionCode As String = ""
    Public RangeCode As String = ""
    Public delflag As Integer
End Class

''' <summary>
''' One row per premise and financial year; services, return data and Cenvat rows point to it
''' through AssesseeForFyearID.
''' </summary>
<Serializable()> Public Class AssesseeForFyear
    Inherits Entity_BaseClass
    Public Id As Integer
    Public AssesseeSTCDetailID As Integer
    Public Fyear As Integer
    Public delflag As Integer
End Class

<Serializable()> Public Class Address
    Inherits Entity_BaseClass
    Public Id As Integer
    Public HouseNo As String = ""
    Public Building As String = ""
    Public Area As String = ""
    Public City As String = ""
    Public Pin As String = ""
    Public StateId As Integer
    Public Fax As String = ""
    Public email As String = ""
End Class

''' <summary>
''' A link row only: it pairs an Address Id with a premise Id and has no data of its own; the other
''' AssesseeSTC* classes below have the same shape.
''' </summary>
<Serializable()> Public Class AssesseeSTCAddress
    Inherits Entity_BaseClass
    Public Id As Integer
    Public AddressID As Integer
    Public AssesseeSTCDetailID As Integer
End Class

<Serializable()> Public Class Telephone
    Inherits Entity_BaseClass
    Public Id As Integer
    Public Std As String = ""
    Public phone As String = ""
End Class

<Serializable()> Public Class AssesseeSTCTelephone
    Inherits Entity_BaseClass
    Public Id As Integer
    Public TelephoneID As Integer
    Public AssesseeSTCDetailID As Integer
End Class

<Serializable()> Public Class Mobile
    Inherits Entity_BaseClass
    Public Id As Integer
    Public mobilenumber As String = ""
    Public delflag As Integer
End Class

<Serializable()> Public Class AssesseeSTCMobile
    Inherits Entity_BaseClass
    Public Id As Integer
    Public MobileID As Integer
    Public AssesseeSTCDetailID As Integer
End Class

<Serializable()> Public Class AuthPersonDetail
    Inherits Entity_BaseClass
    Public Id As Integer
    Public Name As String = ""
    Public Designation As String = ""
End Class

<Serializable()> Public Class AssesseeSTCAuthPerson
    Inherits Entity_BaseClass
    Public Id As Integer
    Public AuthPersonDetailId As Integer
    Public AssesseeSTCDetailID As Integer
End Class

<Serializable()> Public Class EfilingloginDetail
    Inherits Entity_BaseClass
    Public Id As Integer
    Public LoginName As String = ""
    Public LoginPassword As String = ""
End Class

<Serializable()> Public Class AssesseeSTCefilingDetails
    Inherits Entity_BaseClass
    Public Id As Integer
    Public EfilingloginDetailId As Integer
    Public AssesseeSTCDetailID As Integer
End Class

''' <summary>
''' One service of a premise for one year, tied by AssesseeForFyearID; the is* fields are Integer
''' flags for the same reason as Is_LARGE_TAXPAYER.
''' </summary>
<Serializable()> Public Class ApplicableServices
    Inherits Entity_BaseClass
    Public Id As Integer
    Public ServiceID As Integer
    Public AssesseeForFyearID As Integer
    Public isServiceProvider As Integer
    Public isServiceReceiver As Integer
    Public isServiceToBeProvided As Integer
    Public isBENEFIT_EXEMPTION_NOTIFICATION As Integer
    Public NOTIFICATION_NUMBER As String = ""
    Public NOTIFICATION_SNO As String = ""
    Public isPROVISIONALLY_ASSESSED As Integer
    Public PA_ORDER_NO As String = ""
    Public IsAbatementClaimed As Integer
    ''' <summary>The service's notifications; a list, not a column.</summary>
    Public NOTIFICATION_NUMBERS As New List(Of ExemptionNotificationNo)
End Class

''' <summary>
''' Child of ApplicableServices through ApplicableServicesID; several rows can belong to one
''' service, matching the NOTIFICATION_NUMBERS list on that class.
''' </summary>
<Serializable()> Public Class ExemptionNotificationNo
    Inherits Entity_BaseClass
    Public Id As Integer
    Public ApplicableServicesID As Integer
    Public NotifcationNo As String = ""
    Public NotifcationYear As Integer
    Public DelFlag As Integer
End Class
