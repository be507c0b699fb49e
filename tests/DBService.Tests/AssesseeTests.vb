Imports System.IO

Public Class AssesseeTests

    Private ReadOnly Facade As New GetRemotClassObject

    <Fact>
    Public Sub RegisteringATaxpayerWritesItsRowsAndCreatesItsCompanyDatabase()
        Dim id As Integer = NewCompany(Facade)
        Dim ds As DataSet = Facade.Assessee_GetDataAssessee()
        Dim login As Integer = ds.Tables("Assessee").Select("Id = " & id)(0)("LoginID")
        Assert.Equal("admin", ds.Tables("Login").Select("Id = " & login)(0)("LoginName"))
        Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "Comp" & id & ".mdb")))
    End Sub

    <Fact>
    Public Sub LookupListsComeWithTheirRows()
        Dim ds As DataSet = Facade.GetDataConstitution()
        Assert.Equal({"Constitution", "STCODE", "State", "PaymentType", "MonthHead", "QuarterHead", "PaymentMode", "Challan_PayMode", "AccountingCode"}, ds.Tables.Cast(Of DataTable).Select(Function(t) t.TableName))
        Assert.All(ds.Tables.Cast(Of DataTable), Sub(t) Assert.NotEmpty(t.Rows))
        Assert.Equal(4, ds.Tables("MonthHead").Rows(0)("Id"))
    End Sub

End Class
