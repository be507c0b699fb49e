''' <summary>
''' Checks the SQL text and bound values that DatabaseSetup builds by walking an entity's columns.
''' The INSERT leaves Id out and lists every other column, default ones such as delflag 0 included,
''' while the UPDATE sets those columns and binds Id last for its WHERE clause. The command is
''' created by reflection from DBService's assembly so that its own OleDbCommand is used, and is
''' read late-bound through Values. The private Code entity shows the walk works for an
''' Entity_BaseClass with one non-Id column.
''' </summary>
Public Class DatabaseSetupTests

    ''' <summary>An entity with one column beside its Id.</summary>
    Private Class Code
        Inherits Entity.Entity_BaseClass
        Public Id As Integer
        Public Name As String = "A"
    End Class

    ' The stand-in OleDbCommand of DBService, which the test project sees beside System.Data's.
    Private Shared Function NewCommand() As Object
        Return GetType(DatabaseSetup).Assembly.CreateInstance("System.Data.OleDb.OleDbCommand")
    End Function

    Private Shared Function Values(ByVal cmd As Object) As Object()
        Return CType(cmd.Parameters, IEnumerable).Cast(Of Object).Select(Function(p) p.Value).ToArray
    End Function

    <Fact>
    Public Sub InsertLeavesIdOutAndUpdateBindsItLast()
        Dim bank As New Entity.BankMaster With {.Id = 7, .BsrCode = "0510032"}
        Dim cmd As Object = NewCommand()
        Assert.True(DatabaseSetup.GetInsertQuery(bank, cmd, "BankMaster"))
        Assert.Equal("INSERT INTO BankMaster ( BsrCode   , delflag )  Values ( @BsrCode   , @delflag ) ", cmd.CommandText)
        Assert.Equal(New Object() {"0510032", 0}, Values(cmd))

        cmd = NewCommand()
        Assert.True(DatabaseSetup.GetUpdateQuery(bank, cmd, "BankMaster"))
        Assert.Equal("UPDATE BankMaster Set BsrCode = @BsrCode , delflag = @delflag WHERE Id = @Id", cmd.CommandText)
        Assert.Equal(New Object() {"0510032", 0, 7}, Values(cmd))

        cmd = NewCommand()
        Assert.True(DatabaseSetup.GetInsertQuery(New Code, cmd, "Code"))
        Assert.Equal("INSERT INTO Code ( Name )  Values ( @Name ) ", cmd.CommandText)
    End Sub

End Class
