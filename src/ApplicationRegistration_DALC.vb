Imports System.Xml
''' <summary>
''' Registration state lives in Shared fields, so every instance of this class reads and writes the
''' same year, CD key and user list. Setting a value through one instance is visible through any
''' other.
''' </summary>
<Serializable()> Public Class ApplicationRegistration_DALC

    Private Shared Reg_Info_Year As Int32
    Private Shared Reg_CDKey As String
    Private Shared Userlist As New ArrayList
    Public Sub SetRegInfo(ByVal mdl_Year As Int32)

        Reg_Info_Year = mdl_Year

    End Sub
    Public Function GetRegistrationYear() As Int32
        Return Reg_Info_Year
    End Function

    Public Function GetCDKey() As String

        Return Reg_CDKey
    End Function

    Public Sub SetCDKey(ByVal mdl_cdkey As String)
        Reg_CDKey = mdl_cdkey
    End Sub

    ''' <summary>
    ''' The String argument is converted to Int32 when it is assigned. For example, "5" stores 5,
    ''' and a non-numeric string throws before the field changes.
    ''' </summary>
    Public Sub SetRegistrationYear(ByVal mdl_RegistrationYear As String)

        Reg_Info_Year = mdl_RegistrationYear

    End Sub

    ''' <summary>
    ''' The list is replaced before parsing. If LoadXml fails on malformed XML, the error is
    ''' swallowed and the list stays empty. Otherwise it holds the trimmed inner text of every "uln"
    ''' element, in document order.
    ''' </summary>
    Public Sub SetUserList(ByVal ClientListxml As String)
        Userlist = New ArrayList
        Try

            Dim xmldoc As XmlDocument
            xmldoc = New XmlDocument
            Dim IsValidUser As Boolean = False
            Dim indx As Integer = 0

            xmldoc.LoadXml(ClientListxml)
            Dim NodeList As XmlNodeList = xmldoc.GetElementsByTagName("uln")
            For indx = 0 To NodeList.Count - 1
                Userlist.Add(NodeList(indx).InnerText.Trim)
            Next
            xmldoc = Nothing
            NodeList = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Both sides are trimmed and lower-cased, so " Alpha" matches "alpha". The loop stops at the
    ''' first match. An empty list gives False.
    ''' </summary>
    Public Function CheckValidClint(ByVal Clintname As String) As Boolean
        CheckValidClint = False
        Dim index As Integer
        For index = 0 To Userlist.Count - 1
            If Userlist(index).ToString.Trim.ToLower = Clintname.Trim.ToLower Then
                CheckValidClint = True
                Exit For
            End If
        Next
    End Function

    Public Function IsServerConnected() As Boolean

        Return True

    End Function

End Class
