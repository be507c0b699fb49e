Imports System.IO

Public Class AssesseeTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test gets its own facade.
    ''' </summary>
    Private ReadOnly Facade As New GetRemotClassObject

    <Fact>
    Public Sub RegisteringATaxpayerWritesItsRowsAndCreatesItsCompanyDatabase()
        Dim id As Integer = NewCompany(Facade)
        Dim ds As DataSet = Facade.Assessee_GetDataAssessee()
        ' The Assessee table of the returned set carries each taxpayer's LoginID, which leads to
        ' the matching Login row.
        Dim login As Integer = ds.Tables("Assessee").Select("Id = " & id)(0)("LoginID")
        Assert.Equal("admin", ds.Tables("Login").Select("Id = " & login)(0)("LoginName"))
        ' Registering a taxpayer also creates its company file, named Comp plus the new Id, under
        ' the Database folder.
        Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "Comp" & id & ".mdb")))
        Dim offline As New ArrayList From {New Entity.Assessee With {.DisplayName = "Offline"}, New Entity.Login, New Entity.AsseesseeLogin}
        Assert.False(WithoutOrganisationDatabase(Function() Facade.Assessee_Insert(offline, Done())))
        ' A login that can't be written leaves no taxpayer behind.
        Dim name As String = Guid.NewGuid.ToString
        ' A fresh Guid as the name keeps the check at the end independent of rows left by other
        ' tests.
        Dim noLogin As New ArrayList From {New Entity.Assessee With {.DisplayName = name}, New Entity.Login With {.LoginName = Nothing}, New Entity.AsseesseeLogin}
        Assert.False(Facade.Assessee_Insert(noLogin, Done()))
        Assert.Empty(Facade.Assessee_GetDataAssessee().Tables("Assessee").Select("DisplayName = '" & name & "'"))
    End Sub

    <Fact>
    Public Sub LookupListsComeWithTheirRows()
        Dim ds As DataSet = Facade.GetDataConstitution()
        Assert.Equal({"Constitution", "STCODE", "State", "PaymentType", "MonthHead", "QuarterHead", "PaymentMode", "Challan_PayMode", "AccountingCode"}, ds.Tables.Cast(Of DataTable).Select(Function(t) t.TableName))
        Assert.All(ds.Tables.Cast(Of DataTable), Sub(t) Assert.NotEmpty(t.Rows))
        ' The first month row has Id 4, the first month the challan tests pass.
        Assert.Equal(4, ds.Tables("MonthHead").Rows(0)("Id"))
    End Sub

End Class
