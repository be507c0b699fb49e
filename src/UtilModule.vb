' Appends date-stamped messages to a log file in the startup folder, and maps Nothing or DBNull
' values to an empty string or zero, converting others by a one-letter type code.
Imports System.Windows.Forms
Imports System.IO
Module UtilModule
    Public Sub WriteLog(ByVal Messagestr As String, ByVal Functionname As String)

        Dim Path As String = ""
        Path = Application.StartupPath + "\Databaselog.txt"

        ' Create or append to the file.

        Dim sw As New StreamWriter(Path, True)

        ' Each entry holds the message, two spaces, the function name, " : " and the date without
        ' a time.
        sw.Write(Messagestr + "  " + Functionname + " : " + DateTime.Now.ToShortDateString() + vbCrLf)

        sw.Close()
        sw.Dispose()

    End Sub

    Public Function DBNullConvert(ByVal Value As Object, ByVal ConvertType As String) As Object

        If ConvertType.ToLower = "S".ToLower Then
            If Not Value Is Nothing Then
                If Not IsDBNull(Value) Then
                    DBNullConvert = CStr(Value)
                Else
                    DBNullConvert = ""
                End If
            Else
                DBNullConvert = ""
            End If
        ElseIf ConvertType.ToLower = "I".ToLower Or ConvertType.ToLower = "D".ToLower Then
            If Not Value Is Nothing Then
                If Not IsDBNull(Value) Then
                    DBNullConvert = Val(Value)
                Else
                    DBNullConvert = 0
                End If
            Else
                DBNullConvert = 0
            End If
        Else


        End If

    End Function

End Module
