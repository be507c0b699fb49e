Imports System.Windows.Forms
Imports Entity

''' <summary>
''' Each method returns the whole content of one fixed file under the startup folder. As a
''' MarshalByRefObject it can be called by reference across application domains.
''' </summary>
<Serializable()> _
Public Class cls_LocalUpdate_DALC
    Inherits MarshalByRefObject
    Implements IDisposable


    'For getting the Latest Version of LiveUpdate File and Returning to the Calling Function
    Public Function Get_liveupdatexml(ByRef Success As Boolean) As Byte()
        ' Reads Config\liveupdate.xml. The other methods follow the same steps and rules, each on
        ' its own file.
        Dim lData() As Byte = Nothing
        Try
            ' Success is set before the existence check. A missing file gives True with a Nothing
            ' result, so callers must check both.
            Success = True
            Dim lReader As IO.BinaryReader

            'Check the Availability of File 
            If IO.File.Exists(Application.StartupPath + "\Config\liveupdate.xml") Then
                ' This File.Open overload shares nothing, so no other open of the file succeeds
                ' until the reader is closed.
                lReader = New IO.BinaryReader(IO.File.Open(Application.StartupPath + "\Config\liveupdate.xml", IO.FileMode.Open, IO.FileAccess.Read))
                lReader.BaseStream.Position = 0
                ' A length above Int32.MaxValue, about 2 GB, fails the conversion. That exception
                ' is caught and reported as Success False.
                lData = lReader.ReadBytes(Convert.ToInt32(lReader.BaseStream.Length))
                lReader.Close()

                lReader = Nothing
                ' Forces a full collection and waits for finalizers on every call, so the caller
                ' blocks for that time.
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        Catch ex As Exception
            Success = False
        End Try
        Return lData
    End Function

    'For getting the Latest Version of ServiceTax.Zip File and Returning its  bytes to the Calling Function
    Public Function Get_ServiceTaxzip(ByRef Success As Boolean) As Byte()
        ' Reads ServiceTaxTemp\ServiceTax.zip. A missing file returns Nothing with Success True.
        Dim lData() As Byte = Nothing
        Try
            Success = True
            Dim lReader As IO.BinaryReader

            'Check the Availability of File 
            If IO.File.Exists(Application.StartupPath + "\ServiceTaxTemp\ServiceTax.zip") Then
                lReader = New IO.BinaryReader(IO.File.Open(Application.StartupPath + "\ServiceTaxTemp\ServiceTax.zip", IO.FileMode.Open, IO.FileAccess.Read))
                lReader.BaseStream.Position = 0
                lData = lReader.ReadBytes(Convert.ToInt32(lReader.BaseStream.Length))
                lReader.Close()

                lReader = Nothing
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        Catch ex As Exception
            Success = False
        End Try
        Return lData
    End Function

    'For getting the Latest Version of DBService.Zip File and Returning its  bytes to the Calling Function
    Public Function Get_DALCzip(ByRef Success As Boolean) As Byte()
        ' Reads ServiceTaxTemp\DBService.zip. A missing file returns Nothing with Success True.
        Dim lData() As Byte = Nothing
        Try
            Success = True
            Dim lReader As IO.BinaryReader

            'Check the Availability of File 
            If IO.File.Exists(Application.StartupPath + "\ServiceTaxTemp\DBService.zip") Then
                lReader = New IO.BinaryReader(IO.File.Open(Application.StartupPath + "\ServiceTaxTemp\DBService.zip", IO.FileMode.Open, IO.FileAccess.Read))
                lReader.BaseStream.Position = 0
                lData = lReader.ReadBytes(Convert.ToInt32(lReader.BaseStream.Length))
                lReader.Close()

                lReader = Nothing
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        Catch ex As Exception
            Success = False
        End Try
        Return lData
    End Function


    'For getting the Latest Version of BLL.Zip File and Returning its  bytes to the Calling Function
    Public Function Get_BLLzip(ByRef Success As Boolean) As Byte()
        ' Reads ServiceTaxTemp\BLL.zip. A missing file returns Nothing with Success True.
        Dim lData() As Byte = Nothing
        Try
            Success = True
            Dim lReader As IO.BinaryReader

            'Check the Availability of File 
            If IO.File.Exists(Application.StartupPath + "\ServiceTaxTemp\BLL.zip") Then
                lReader = New IO.BinaryReader(IO.File.Open(Application.StartupPath + "\ServiceTaxTemp\BLL.zip", IO.FileMode.Open, IO.FileAccess.Read))
                lReader.BaseStream.Position = 0
                lData = lReader.ReadBytes(Convert.ToInt32(lReader.BaseStream.Length))
                lReader.Close()

                lReader = Nothing
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        Catch ex As Exception
            Success = False
        End Try
        Return lData
    End Function


    'For getting the Latest Version of Entity.Zip File and Returning its  bytes to the Calling Function
    Public Function Get_Entityzip(ByRef Success As Boolean) As Byte()
        ' Reads ServiceTaxTemp\Entity.zip. A missing file returns Nothing with Success True.
        Dim lData() As Byte = Nothing
        Try
            Success = True
            Dim lReader As IO.BinaryReader

            'Check the Availability of File 
            If IO.File.Exists(Application.StartupPath + "\ServiceTaxTemp\Entity.zip") Then
                lReader = New IO.BinaryReader(IO.File.Open(Application.StartupPath + "\ServiceTaxTemp\Entity.zip", IO.FileMode.Open, IO.FileAccess.Read))
                lReader.BaseStream.Position = 0
                lData = lReader.ReadBytes(Convert.ToInt32(lReader.BaseStream.Length))
                lReader.Close()

                lReader = Nothing
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        Catch ex As Exception
            Success = False
        End Try
        Return lData
    End Function


    'For getting the Latest Version of OtherUtil.Zip File and Returning its  bytes to the Calling Function
    Public Function Get_OtherUtilzip(ByRef Success As Boolean) As Byte()
        ' Reads ServiceTaxTemp\OtherUtil.zip. A missing file returns Nothing with Success True.
        Dim lData() As Byte = Nothing
        Try
            Success = True
            Dim lReader As IO.BinaryReader

            'Check the Availability of File 
            If IO.File.Exists(Application.StartupPath + "\ServiceTaxTemp\OtherUtil.zip") Then
                lReader = New IO.BinaryReader(IO.File.Open(Application.StartupPath + "\ServiceTaxTemp\OtherUtil.zip", IO.FileMode.Open, IO.FileAccess.Read))
                lReader.BaseStream.Position = 0
                lData = lReader.ReadBytes(Convert.ToInt32(lReader.BaseStream.Length))
                lReader.Close()

                lReader = Nothing
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        Catch ex As Exception
            Success = False
        End Try
        Return lData
    End Function


    'For getting the Latest Version of WebControl.Zip File and Returning its  bytes to the Calling Function
    Public Function Get_WebControlzip(ByRef Success As Boolean) As Byte()
        ' Reads ServiceTaxTemp\WebControl.zip. A missing file returns Nothing with Success True.
        Dim lData() As Byte = Nothing
        Try
            Success = True
            Dim lReader As IO.BinaryReader

            'Check the Availability of File 
            If IO.File.Exists(Application.StartupPath + "\ServiceTaxTemp\WebControl.zip") Then
                lReader = New IO.BinaryReader(IO.File.Open(Application.StartupPath + "\ServiceTaxTemp\WebControl.zip", IO.FileMode.Open, IO.FileAccess.Read))
                lReader.BaseStream.Position = 0
                lData = lReader.ReadBytes(Convert.ToInt32(lReader.BaseStream.Length))
                lReader.Close()

                lReader = Nothing
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        Catch ex As Exception
            Success = False
        End Try
        Return lData
    End Function

    'For getting the Latest Version of WebControlCS.Zip File and Returning its  bytes to the Calling Function
    Public Function Get_WebControlCSzip(ByRef Success As Boolean) As Byte()
        ' Reads ServiceTaxTemp\WebControlCS.zip. A missing file returns Nothing with Success True.
        Dim lData() As Byte = Nothing
        Try
            Success = True
            Dim lReader As IO.BinaryReader

            'Check the Availability of File 
            If IO.File.Exists(Application.StartupPath + "\ServiceTaxTemp\WebControlCS.zip") Then
                lReader = New IO.BinaryReader(IO.File.Open(Application.StartupPath + "\ServiceTaxTemp\WebControlCS.zip", IO.FileMode.Open, IO.FileAccess.Read))
                lReader.BaseStream.Position = 0
                lData = lReader.ReadBytes(Convert.ToInt32(lReader.BaseStream.Length))
                lReader.Close()

                lReader = Nothing
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        Catch ex As Exception
            Success = False
        End Try
        Return lData
    End Function

    'For getting the Latest Version of STLU.Zip File and Returning its  bytes to the Calling Function
    Public Function Get_STLUzip(ByRef Success As Boolean) As Byte()
        ' Reads ServiceTaxTemp\STLU.zip. A missing file returns Nothing with Success True.
        Dim lData() As Byte = Nothing
        Try
            Success = True
            Dim lReader As IO.BinaryReader

            'Check the Availability of File 
            If IO.File.Exists(Application.StartupPath + "\ServiceTaxTemp\STLU.zip") Then
                lReader = New IO.BinaryReader(IO.File.Open(Application.StartupPath + "\ServiceTaxTemp\STLU.zip", IO.FileMode.Open, IO.FileAccess.Read))
                lReader.BaseStream.Position = 0
                lData = lReader.ReadBytes(Convert.ToInt32(lReader.BaseStream.Length))
                lReader.Close()

                lReader = Nothing
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        Catch ex As Exception
            Success = False
        End Try
        Return lData
    End Function


    'For getting the Latest Version of exceltemplet.Zip File and Returning its  bytes to the Calling Function
    Public Function Get_ExcelTempletzip(ByRef Success As Boolean) As Byte()
        ' Reads ServiceTaxTemp\exceltemplet.zip. A missing file returns Nothing with Success True.
        Dim lData() As Byte = Nothing
        Try
            Success = True
            Dim lReader As IO.BinaryReader

            'Check the Availability of File 
            If IO.File.Exists(Application.StartupPath + "\ServiceTaxTemp\exceltemplet.zip") Then
                lReader = New IO.BinaryReader(IO.File.Open(Application.StartupPath + "\ServiceTaxTemp\exceltemplet.zip", IO.FileMode.Open, IO.FileAccess.Read))
                lReader.BaseStream.Position = 0
                lData = lReader.ReadBytes(Convert.ToInt32(lReader.BaseStream.Length))
                lReader.Close()

                lReader = Nothing
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        Catch ex As Exception
            Success = False
        End Try
        Return lData
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The reader is closed before each method returns, so no file stays open between calls and
        ' disposing only sets the flag.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class 'cls_LocalUpdate_DALC
