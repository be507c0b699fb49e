' Runs the tests one at a time: they share the SQLite files in Database/.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>What several jobs' tests start from: a taxpayer registered through the façade.</summary>
Public Module TestSupport

    ''' <summary>A company number with no database file, so the job's connection does not open.</summary>
    Public Const NoCompany As Integer = -1

    ''' <summary>Registers a taxpayer and returns its Id, which is also its CompId.</summary>
    Public Function NewCompany(ByVal facade As GetRemotClassObject) As Integer
        Dim name As String = "Test " & Guid.NewGuid.ToString
        Dim list As New ArrayList From {New Entity.Assessee With {.DisplayName = name, .ConstitutionID = 1}, New Entity.Login With {.LoginName = "admin"}, New Entity.AsseesseeLogin}
        Assert.True(facade.Assessee_Insert(list, New BrasatiaException.BrasatiaException))
        Return facade.Assessee_GetDataAssessee().Tables("Assessee").Select("DisplayName = '" & name & "'")(0)("Id")
    End Function

    ''' <summary>The outcome object as a client holds it after an earlier call went well, handed in again.</summary>
    Public Function Done() As BrasatiaException.BrasatiaException
        Return New BrasatiaException.BrasatiaException With {.Message = "Success"}
    End Function

    ''' <summary>Runs a job while the organisation database can't be opened.</summary>
    Public Function WithoutOrganisationDatabase(Of T)(ByVal job As Func(Of T)) As T
        Dim kept As String = DatabaseSetup.DBOrganisation
        DatabaseSetup.DBOrganisation = "Missing.mdb"
        Try
            Return job()
        Finally
            DatabaseSetup.DBOrganisation = kept
        End Try
    End Function

End Module
