' Runs the tests one at a time: they share the SQLite files in Database/.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>What several jobs' tests start from: a taxpayer registered through the façade.</summary>
Public Module TestSupport

    ''' <summary>Registers a taxpayer (J1) and returns its Id, which is also its CompId.</summary>
    Public Function NewCompany(ByVal facade As GetRemotClassObject) As Integer
        Dim name As String = "Test " & Guid.NewGuid.ToString
        Dim list As New ArrayList From {New Entity.Assessee With {.DisplayName = name, .ConstitutionID = 1}, New Entity.Login With {.LoginName = "admin"}, New Entity.AsseesseeLogin}
        Assert.True(facade.Assessee_Insert(list, New BrasatiaException.BrasatiaException))
        Return facade.Assessee_GetDataAssessee().Tables("Assessee").Select("DisplayName = '" & name & "'")(0)("Id")
    End Function

End Module
