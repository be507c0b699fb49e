' Entities of Organisation.mdb. Each public Integer, Double, String or Date field is a column of
' the table of the same name, walked by Entity_BaseClass in declaration order.

<Serializable()> Public Class Assessee
    Inherits Entity_BaseClass
    Public Id As Integer
    Public ConstitutionID As Integer
    Public DisplayName As String = ""
    Public PAN As String = ""
    Public ASSESSEE_NAME As String = ""
    Public DelFlag As Integer
End Class

<Serializable()> Public Class Login
    Inherits Entity_BaseClass
    Public Id As Integer
    Public LoginName As String = ""
    Public LoginPassword As String = ""
    Public DelFlag As Integer
End Class

<Serializable()> Public Class AsseesseeLogin
    Inherits Entity_BaseClass
    Public Id As Integer
    Public AssesseeID As Integer
    Public LoginID As Integer
End Class

<Serializable()> Public Class AccountingCode
    Inherits Entity_BaseClass
    Public Id As Integer
    Public ServiceId As Integer
    Public Tax As String = ""
    Public Penalty As String = ""
End Class
