' Entities of a company database: bill, receipt, abatement and Cenvat credit entries.
' GrAmt_ServiceProvied, Abatment_Amount and CenvatCredit_BillDetailS are not tables; each holds
' the parts of one entry.

<Serializable()> Public Class PartyMaster
    Inherits Entity_BaseClass
    Public Id As Integer
    ''' <summary>
    ''' String columns start as "" because a Nothing value makes the write fail, as the tests that
    ''' set LoginName or Challan_No to Nothing show.
    ''' </summary>
    Public PartyName As String = ""
    Public ExciseRegnNo As String = ""
End Class

<Serializable()> Public Class BillMaster
    Inherits Entity_BaseClass
    Public Id As Integer
    Public BillNo As String = ""
    Public BillDate As Date
End Class

<Serializable()> Public Class ReceiptMaster
    Inherits Entity_BaseClass
    Public Id As Integer
    Public ReciptNo As String = ""
    Public ReceiptDate As Date
End Class

<Serializable()> Public Class ServiceDetail
    Inherits Entity_BaseClass
    Public Id As Integer
    Public ApplicableServicesID As Integer
    Public SeviceType As Integer
    Public EntrytypeID As Integer
End Class

''' <summary>
''' One row tying a billed amount to its party, bill, receipt, service detail and head-data rows by
''' their Ids; each link stays 0 until the caller sets it.
''' </summary>
<Serializable()> Public Class GrossAmt_BillDetail
    Inherits Entity_BaseClass
    Public Id As Integer
    Public ServiceDetailId As Integer
    Public PartyMasterId As Integer
    Public BillMasterId As Integer
    Public ReceiptMasterId As Integer
    Public AllHeadsDataId As Integer
    Public MonthId As Integer
End Class

''' <summary>
''' Stores the gross, exemption, net, percentage and taxable figures side by side; nothing here
''' derives one from another, so the caller must keep them consistent.
''' </summary>
<Serializable()> Public Class AbatmentClaim
    Inherits Entity_BaseClass
    Public Id As Integer
    Public ServiceDetailId As Integer
    Public AllHeadsDataId As Integer
    Public GrossAmount As Double
    Public ExemptionAmt As Double
    Public NetAmount As Double
    Public AbtPercent As Double
    Public TaxableAmount As Double
End Class

<Serializable()> Public Class CenvatCredit_BillDetail
    Inherits Entity_BaseClass
    Public Id As Integer
    Public PartyMasterId As Integer
    Public InvoiceBillId As Integer
    Public ExcisedutyID As Integer
    Public PEducessId As Integer
    Public HSEduCessId As Integer
    Public Amount As Double
    Public AssesseeForFyearID As Integer
    Public EntrytypeID As Integer
    Public MonthId As Integer
    Public Remarks As String = ""
End Class

''' <summary>
''' Not an Entity_BaseClass, so it is never walked as columns; it only carries one part of each kind
''' for a single entry.
''' </summary>
<Serializable()> Public Class GrAmt_ServiceProvied
    Public PartyMaster As New PartyMaster
    Public BillMaster As New BillMaster
    Public ServiceDetail As New ServiceDetail
    Public AllHeadsData As New AllHeadsData
    Public ReceiptMaster As New ReceiptMaster
    Public GrossAmt_BillDetail As New GrossAmt_BillDetail
End Class

<Serializable()> Public Class Abatment_Amount
    Public ServiceDetail As New ServiceDetail
    Public AllHeadsData As New AllHeadsData
    Public AbatmentClaim As New AbatmentClaim
End Class

''' <summary>
''' Here InvoiceBillId and the three duty fields hold whole part entities, whereas the same names on
''' CenvatCredit_BillDetail are Integer row Ids; the three duty parts are AllServiceData rows.
''' </summary>
<Serializable()> Public Class CenvatCredit_BillDetailS
    Public PartyMaster As New PartyMaster
    Public InvoiceBillId As New BillMaster
    Public ExcisedutyID As New AllServiceData
    Public PEducessId As New AllServiceData
    Public HSEduCessId As New AllServiceData
    Public CenvatCredit_BillDetail As New CenvatCredit_BillDetail
End Class
