' Loads the organisation-wide lookup tables into one DataSet. The constructor prepares the Access
' connection for DatabaseSetup.DBOrganisation. GetDataConstitution then opens a ConClass on that
' name, queues nine SELECTs, each with the table name it is stored under, fetches them in a single
' GetDataSet call and closes the connection.
Imports System.Windows.Forms
<Serializable()> _
Public Class GenClass_Org : Implements IDisposable


    Public Sub New()
        ' Called with the same organisation name that GetDataConstitution later opens.
        ConClass.CreateAccessConnection(DatabaseSetup.DBPath, "admin", "YOUR_DB_PASSWORD", DatabaseSetup.DBOrganisation)
    End Sub

    Public Function GetDataConstitution() As DataSet

        Dim Comm As OleDb.OleDbCommand
        Dim ConOrg As New ConClass(DatabaseSetup.DBOrganisation)
        Dim alistQuery As New ArrayList
        Dim alistTable As New ArrayList
        Dim DsReturn As New DataSet
        Try
            If ConOrg.Open = True Then

                Comm = New OleDb.OleDbCommand

                ' Queries and table names are added in matching order, so a new lookup needs both
                ' lines together. Only MonthHead has an ORDER BY; the other tables come back in
                ' whatever order the database returns.
                alistQuery.Add("Select Id, Name , Payment_Mode From Constitution")
                alistTable.Add("Constitution")

                alistQuery.Add("Select Id, SERVICE_NAME , SERVICE_CODE , Sub_ClauseNo From STCODE ")
                alistTable.Add("STCODE")


                alistQuery.Add("Select Id, State_Name From State ")
                alistTable.Add("State")

                alistQuery.Add("Select Id, PaymentType From PaymentType ")
                alistTable.Add("PaymentType")

                alistQuery.Add("Select Id, Description , Alias From MonthHead order by Seq")
                alistTable.Add("MonthHead")


                alistQuery.Add("Select Id, Description , Alias From QuarterHead ")
                alistTable.Add("QuarterHead")

                alistQuery.Add("Select Id, Description , Remark  From PaymentMode ")
                alistTable.Add("PaymentMode")

                alistQuery.Add("Select Id, Description  From Challan_PayMode ")
                alistTable.Add("Challan_PayMode")

                alistQuery.Add("Select ID, ServiceId , Tax , Penalty  From AccountingCode ")
                alistTable.Add("AccountingCode")

                Comm.CommandType = CommandType.Text
                DsReturn = ConOrg.GetDataSet(Comm, alistQuery, alistTable)

            End If
        Catch exp As Exception
        Finally
            ' The Catch above is empty, so a failure to open or read returns the empty DataSet
            ' created at the start, and the connection is closed either way.
            ConOrg.Close()
            Comm = Nothing
            ConOrg = Nothing
        End Try
        Return DsReturn
    End Function

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
