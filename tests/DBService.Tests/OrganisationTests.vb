Imports System.IO

Public Class OrganisationTests

    Private ReadOnly Facade As New GetRemotClassObject

    Private Function Row(ByVal id As Integer) As DataRow
        Return Facade.Assessee_GetDataAssessee().Tables("Assessee").Select("Id = " & id).FirstOrDefault
    End Function

    <Fact>
    Public Sub ATakenDisplayNameIsReported()
        Dim name As String = Row(NewCompany(Facade))("DisplayName")
        ' The name padded with spaces still counts as taken, but adding "?" does not. So only
        ' surrounding spaces are ignored.
        Assert.True(Facade.Assessee_CheckAssesseeExist(" " & name & " "))
        Assert.False(Facade.Assessee_CheckAssesseeExist(name & "?"))
    End Sub

    <Fact>
    Public Sub TheLoginListLinksEachTaxpayerToItsLogin()
        Dim id As Integer = NewCompany(Facade)
        Dim ds As DataSet = Facade.Assessee_GetDataAssesseeLogin()
        ' The LoginID in the taxpayer's Assessee row must match exactly one Login row in the same
        ' DataSet.
        Assert.Single(ds.Tables("Login").Select("Id = " & ds.Tables("Assessee").Select("Id = " & id)(0)("LoginID")))
    End Sub

    <Fact>
    Public Sub OneTaxpayerIsReadByIdAndAnUnknownIdGivesNoRow()
        Dim id As Integer = NewCompany(Facade)
        Assert.Equal(1, Facade.Assessee_GetDataAssessee(id).Tables("Assessee").Select("Id = " & id)(0)("ConstitutionID"))
        ' An unknown id gives an empty table, not an error.
        Assert.Empty(Facade.Assessee_GetDataAssessee(-1).Tables("Assessee").Rows)
    End Sub

    <Fact>
    Public Sub EditingATaxpayerRewritesItAndItsLogin()
        Dim id As Integer = NewCompany(Facade)
        Dim login As Integer = Row(id)("LoginID")
        ' The taxpayer comes first in the list and its login second, each carrying the Id of an
        ' existing row, so Assessee_Update rewrites both.
        Dim list As New ArrayList From {New Entity.Assessee With {.Id = id, .DisplayName = "Edited " & id, .ConstitutionID = 2}, New Entity.Login With {.Id = login, .LoginName = "clerk"}}
        Assert.True(Facade.Assessee_Update(list, New BrasatiaException.BrasatiaException))
        Assert.Equal("Edited " & id, Row(id)("DisplayName"))
        Assert.Equal("clerk", Facade.Assessee_GetDataAssessee().Tables("Login").Select("Id = " & login)(0)("LoginName"))
        Assert.False(WithoutOrganisationDatabase(Function() Facade.Assessee_Update(list, Done())))
        ' A login that can't be written keeps the taxpayer as it was.
        Assert.False(Facade.Assessee_Update(New ArrayList From {New Entity.Assessee With {.Id = id, .DisplayName = "Half " & id}, New Entity.Login With {.Id = login, .LoginName = Nothing}}, Done()))
        Assert.Equal("Edited " & id, Row(id)("DisplayName"))
        CType(list(0), Entity.Assessee).Id = -1
        ' With Id -1 no taxpayer row matches, and the update returns False.
        Assert.False(Facade.Assessee_Update(list, New BrasatiaException.BrasatiaException))
    End Sub

    <Fact>
    Public Sub ASoftDeleteHidesTheTaxpayerFromListsAndChecks()
        Dim id As Integer = NewCompany(Facade), other As Integer = NewCompany(Facade)
        Assert.True(Facade.Assessee_CheckAssesseeExit(id))
        Assert.True(Facade.Assessee_DeleteAssessee(id, New BrasatiaException.BrasatiaException))
        Assert.Null(Row(id))
        Assert.False(Facade.Assessee_CheckAssesseeExit(id))
        Assert.True(Facade.Assessee_CheckAssesseeExit())
        ' The return value counts the rows changed: 1 for a live taxpayer and 0 for id -1.
        ' Afterwards the taxpayer is gone from the backup list.
        Assert.Equal(1, Facade.UpdateDatabase_Assessee(other))
        Assert.Empty(Facade.BackUp_GetDataAssessee().Tables("Assessee").Select("Id = " & other))
        Assert.Equal(0, Facade.UpdateDatabase_Assessee(-1))
        Assert.False(Facade.Assessee_DeleteAssessee(-1, New BrasatiaException.BrasatiaException))
    End Sub

    <Fact>
    Public Sub TheOrganisationDatabaseIsFound()
        Assert.True(Facade.Assessee_CheckOrgDatabaseExist())
    End Sub

    <Fact>
    Public Sub AnAccountingCodeIsInsertedWithIdZeroAndUpdatedOtherwise()
        Dim tax As String = Guid.NewGuid.ToString
        Dim code As New Entity.AccountingCode With {.ServiceId = 1, .Tax = tax}
        Assert.True(Facade.DALC_InsertAccount(New ArrayList From {code}, New BrasatiaException.BrasatiaException))
        code.Id = Facade.GetDataConstitution().Tables("AccountingCode").Select("Tax = '" & tax & "'")(0)("ID")
        code.Penalty = "P1"
        ' The same entity now carries the Id read back, so this call updates the Penalty instead
        ' of adding a second code.
        Assert.True(Facade.DALC_InsertAccount(New ArrayList From {code}, New BrasatiaException.BrasatiaException))
        Assert.Equal("P1", Facade.GetDataConstitution().Tables("AccountingCode").Select("ID = " & code.Id)(0)("Penalty"))
        code.Id = -1
        ' With Id -1 there is no row to update, and the call returns False.
        Assert.False(Facade.DALC_InsertAccount(New ArrayList From {code}, New BrasatiaException.BrasatiaException))
        Assert.False(WithoutOrganisationDatabase(Function() Facade.DALC_InsertAccount(New ArrayList From {New Entity.AccountingCode}, Done())))
    End Sub

    <Fact>
    Public Sub ARestoredTaxpayerIsListedForBackupWithoutACompanyDatabase()
        Dim list As New ArrayList From {New Entity.Assessee With {.DisplayName = "Restored", .ConstitutionID = 3}, New Entity.Login, New Entity.AsseesseeLogin}
        ' AssesseeInsert returns the new taxpayer's Id. The list holds the taxpayer, its login and
        ' the row linking the two.
        Dim id As Integer = Facade.AssesseeInsert(list, New BrasatiaException.BrasatiaException)
        ' ConstitutionID 3 comes back as its name in the ContiName column of the backup list.
        Assert.Equal("Registered Public Limited Company", Facade.BackUp_GetDataAssessee().Tables("Assessee").Select("Id = " & id)(0)("ContiName"))
        Assert.False(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "Comp" & id & ".mdb")))
        ' A failed insert returns 0 instead of an Id.
        Assert.Equal(0, WithoutOrganisationDatabase(Function() Facade.AssesseeInsert(list, Done())))
        Dim ex As BrasatiaException.BrasatiaException = Done()
        Dim lost As Integer = Facade.AssesseeInsert(New ArrayList From {New Entity.Assessee With {.DisplayName = "No login"}, New Entity.Login With {.LoginName = Nothing}, New Entity.AsseesseeLogin}, ex)
        Assert.Equal("Failed", ex.Message)
        Assert.Empty(Facade.BackUp_GetDataAssessee().Tables("Assessee").Select("Id = " & lost))
    End Sub

    <Fact>
    Public Sub ABackupFolderListsTheTaxpayersItHolds()
        Dim kept As Integer = NewCompany(Facade)
        ' A fresh temporary folder, so copies from other runs cannot be counted.
        Dim folder As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString)
        Directory.CreateDirectory(folder)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "Organisation.mdb"), Path.Combine(folder, "Organisation.mdb"))
        ' Created after the database was copied, so only kept is in the folder's snapshot.
        Dim later As Integer = NewCompany(Facade)
        Dim held As DataTable = Facade.GetTempDataAssessee(folder).Tables("Assessee")
        Assert.Single(held.Select("Id = " & kept))
        Assert.Empty(held.Select("Id = " & later))
        ' Not in a Finally block, so a failing assertion above leaves the folder behind.
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub SettingsAreInsertedThenUpdatedInPlaceAndReadByYear()
        Dim comp As Integer = NewCompany(Facade)
        Assert.True(Facade.Setting_Insert(New ArrayList From {New Entity.SettingMaster With {.DataEntryType = 1, .FYear = 2008}}, comp, New BrasatiaException.BrasatiaException))
        ' Id 0 took the insert path. The id read back here makes the next call an update.
        Dim id As Integer = Facade.GetSettingMaster(0, 2008, comp).Tables("SettingMaster").Rows(0)("id")
        Assert.True(Facade.Setting_Insert(New ArrayList From {New Entity.SettingMaster With {.Id = id, .DataEntryType = 2, .FYear = 2008}}, comp, New BrasatiaException.BrasatiaException))
        Dim rows As DataRowCollection = Facade.GetSettingMaster(0, 2008, comp).Tables("SettingMaster").Rows
        Assert.Equal({id, 2}, {rows(0)("id"), rows(0)("DataEntryType")}.Select(Function(v) CInt(v)))
        ' The single row with the same id and DataEntryType 2 shows the setting was updated in
        ' place and not added again.
        Assert.Equal(1, rows.Count)
        ' No setting has id + 1, so there is nothing to update and the call returns False.
        Assert.False(Facade.Setting_Insert(New ArrayList From {New Entity.SettingMaster With {.Id = id + 1}}, comp, New BrasatiaException.BrasatiaException))
        Assert.False(Facade.Setting_Insert(New ArrayList From {New Entity.SettingMaster With {.FYear = 2008}}, NoCompany, Done()))
    End Sub

    <Fact>
    Public Sub AnUnknownClientIsRefused()
        Assert.False(Facade.ApplicationRegistration_DALC_CheckValidClint("some-pc"))
        Assert.True(Facade.ApplicationRegistration_DALC_IsServerConnected())
    End Sub

    <Fact>
    Public Sub UpdateFilesBesideTheServiceAreHandedOut()
        ' The file is written into a Config folder beside the test binaries before it is asked
        ' for.
        Dim file As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Config", "liveupdate.xml")
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllText(file, "<update/>")
        Dim ok As Boolean
        ' The file comes back as bytes, decoded here as ASCII, and the ByRef flag is set to True.
        Assert.Equal("<update/>", Text.Encoding.ASCII.GetString(Facade.Get_liveupdatexml(ok)))
        Assert.True(ok)
        IO.File.Delete(file)
        ' The zip is expected to come back as Nothing.
        Assert.Null(Facade.Get_STLUzip(ok))
    End Sub

End Class
