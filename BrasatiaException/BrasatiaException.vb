''' <summary>
''' The outcome of a call: Message ("Success" or "Failed") and the last database error. One
''' instance per process is shared through getObject; the façade passes it ByRef.
''' </summary>
<Serializable()> Public Class BrasatiaException

    Private Shared Instance As New BrasatiaException

    Public Message As String = ""
    Public DatabaseError As String = ""

    Public Shared Function getObject() As BrasatiaException
        Return Instance
    End Function

End Class
