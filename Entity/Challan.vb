' Entities of a company database: challans. ChallanDetail is not a table; it holds one challan
' with its parts.

<Serializable()> Public Class Challan
    Inherits Entity_BaseClass
    ''' <summary>
    ''' Id is the row key: the INSERT built from these fields leaves it out and the UPDATE binds it
    ''' in its WHERE clause, so an edit needs it set and a new row leaves it 0.
    ''' </summary>
    Public Id As Integer
    Public ApplicableServicesID As Integer
    Public ServiceType As Integer
    Public Challan_No As String = ""
    Public challan_date As Date
    Public BSRCodeId As Integer
    Public Month_QrtId As Integer
    Public RevisedId As Integer
    Public RevisedSr As Integer
    ''' <summary>
    ''' Defaults to 1, so a challan built fresh is written as the latest revision unless the caller
    ''' sets 0.
    ''' </summary>
    Public IsLatest As Integer = 1
    Public delFlag As Integer
End Class

<Serializable()> Public Class Challan_PaymentDetail
    Inherits Entity_BaseClass
    Public Id As Integer
    Public ChallanId As Integer
    Public cheque_No As String = ""
    Public Cheque_Date As Date
    Public DrawnOn As String = ""
    Public Challan_PayModeId As Integer
End Class

<Serializable()> Public Class Challan_TaxDetail
    Inherits Entity_BaseClass
    Public Id As Integer
    Public ChallanId As Integer
    Public ServiceTax As Double
    Public Edu_Cess As Double
    Public Higher_Edu_Cess As Double
    Public ServiceTax_Interest As Double
    Public Cess_Interest As Double
End Class

<Serializable()> Public Class Challan_OtherExpense
    Inherits Entity_BaseClass
    Public Id As Integer
    Public ChallanId As Integer
    Public Other_Amt As Double
    Public AllHeadID As Integer
    Public Remarks As String = ""
End Class

<Serializable()> Public Class ChallanDetail
    Public Challan As New Challan
    Public PaymentDetail As New Challan_PaymentDetail
    Public TaxDetail As New Challan_TaxDetail
    ''' <summary>
    ''' Holds any number of extra expense rows for one challan; the list and the three parts start
    ''' empty rather than Nothing, so callers fill them in place.
    ''' </summary>
    Public OtherExpense As New List(Of Challan_OtherExpense)
End Class
