''' <summary>
''' Reads and writes assessee records and their logins in the organisation database. Each method
''' builds its own ConClass on DatabaseSetup.DBOrganisation, opens it and closes it in Finally, so
''' calls share no connection; the only field that outlives a call is webex. The readers return
''' DataSets limited to rows with DelFlag = 0, and UpdateDatabase hides a row from both of them by
''' setting that flag to 1. Insertassese writes three linked rows in one transaction, feeding the
''' keys of the first two into the third, and commits or rolls back in Finally according to the
''' Message it sets on the passed BrasatiaException. Exceptions are caught without rethrowing, so
''' failure shows as an empty DataSet, a zero count or a "Failed" Message.
''' </summary>
<Serializable()> _
Public Class BackupRestore_DALC
    Implements IDisposable

    Private webex As BrasatiaException.BrasatiaException
#Region "Constructors "
    ''' <summary>
    ''' Both constructors hand the organisation database name to the shared
    ''' ConClass.CreateAccessConnection. They differ only in the path argument, which comes from
    ''' DatabaseSetup.DBPath here and from the caller in the overload below.
    ''' </summary>
    Public Sub New()
        ConClass.CreateAccessConnection(DatabaseSetup.DBPath, "admin", "DB_PASSWORD_PLACEHOLDER", DatabaseSetup.DBOrganisation)
    End Sub
    Public Sub New(ByVal path As String)
        ConClass.CreateAccessConnection(path, "admin", "DB_PASSWORD_PLACEHOLDER", DatabaseSetup.DBOrganisation)
    End Sub
#End Region

#Region "Methods "
    Public Function GetTempDataAssessee() As DataSet
        Dim con As New ConClass(DatabaseSetup.DBOrganisation)
        Dim cmd As OleDb.OleDbCommand
        Dim ds As New DataSet
        Dim mdl_Quarrystring As New ArrayList
        Dim mdl_Tablename As New ArrayList
        Try
            If con.Open() Then
                cmd = New OleDb.OleDbCommand
                ' The left join keeps assessees that have no login, with a null LoginID, and an
                ' assessee linked to two logins appears twice. Access needs the parentheses around
                ' the first join when a second join follows.
                mdl_Quarrystring.Add("Select A.Id, ConstitutionID,DisplayName,ASSESSEE_NAME,LoginID,Constitution.Name as ContiName From  (Assessee As A LEFT JOIN AsseesseeLogin On A.Id = AsseesseeLogin.AssesseeID)left join Constitution on Constitution.id=A.ConstitutionID Where A.DelFlag = 0  ")
                ' The query list and the table-name list are filled in step, so each query sits at
                ' the same index as the name of the DataTable it is meant to fill.
                mdl_Tablename.Add("Assessee")
                mdl_Quarrystring.Add("Select Id, LoginName , LoginPassword From Login Where DelFlag = 0 ")
                mdl_Tablename.Add("Login")
                cmd.CommandType = CommandType.Text
                ds = con.GetDataSet(cmd, mdl_Quarrystring, mdl_Tablename)
            End If
        Catch ex As Exception
        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Expects alist_Assessee to hold an Assessee at index 0, a Login at 1 and an AsseesseeLogin at
    ''' 2. It also expects webexeption to be an existing object, because Message is written to it
    ''' before anything else. Each insert must get a query from GetInsertQuery and affect a row
    ''' before the next step runs; any other outcome leaves Message at "Failed".
    ''' </summary>
    Public Function Insertassese(ByVal alist_Assessee As ArrayList, ByRef _
                     webexeption As BrasatiaException.BrasatiaException) As Integer
        Dim mdl_con As New ConClass(DatabaseSetup.DBOrganisation)
        Dim status As Boolean = True
        Dim AssesseeId As Integer
        Dim LoginId As Integer
        Dim mdl_Assessee As Entity.Assessee
        Dim mdl_Login As Entity.Login
        Dim mdl_AssesseeLogin As Entity.AsseesseeLogin

        Dim mdl_Cmd As OleDb.OleDbCommand
        Try
            webex = webexeption
            webex.Message = "Failed"
            If mdl_con.Open() Then
                If mdl_con.BeginTransaction Then
                    mdl_Assessee = alist_Assessee(0)
                    mdl_Cmd = New OleDb.OleDbCommand
                    If GetInsertQuery(mdl_Assessee, mdl_Cmd, TableName:="Assessee") Then

                        If mdl_con.ExecuteNonQuery(mdl_Cmd) > 0 Then
                            ' The new key is read right after its own insert, on the same
                            ' connection and inside the same transaction, before another insert
                            ' runs.
                            AssesseeId = GetNewInsertedID(mdl_con, "Assessee")
                            If AssesseeId > 0 Then
                                'Assessee Login Values
                                mdl_Login = alist_Assessee(1)

                                mdl_Cmd = New OleDb.OleDbCommand
                                If GetInsertQuery(mdl_Login, mdl_Cmd, TableName:="Login") Then

                                    If mdl_con.ExecuteNonQuery(mdl_Cmd) > 0 Then
                                        LoginId = GetNewInsertedID(mdl_con, "Login")
                                        If LoginId > 0 Then
                                            'AsseeLogin Values
                                            mdl_AssesseeLogin = alist_Assessee(2)
                                            ' The link row is the only place the two new keys
                                            ' meet, and these assignments overwrite whatever ids
                                            ' the caller set on it.
                                            mdl_AssesseeLogin.AssesseeID = AssesseeId
                                            mdl_AssesseeLogin.LoginID = LoginId
                                            mdl_Cmd = New OleDb.OleDbCommand
                                            If GetInsertQuery(mdl_AssesseeLogin, mdl_Cmd, TableName:="AsseesseeLogin") Then
                                                If mdl_con.ExecuteNonQuery(mdl_Cmd) > 0 Then
                                                    webex.Message = "Success"
                                                Else
                                                    webex.Message = "Failed"
                                                End If
                                            Else
                                            End If

                                        End If
                                    Else
                                    End If
                                Else
                                End If

                            End If
                        Else
                            webex.Message = "Failed"
                        End If
                    Else
                        webex.Message = "Failed"
                    End If

                Else
                    webex.Message = "Failed"
                End If
            Else
                webex.Message = "Failed"
            End If
        Catch ex As Exception
        Finally
            ' Commit depends only on Message, which starts at "Failed" and reads "Success" only
            ' after the link row is inserted.
            If webex.Message = "Success" Then
                mdl_con.Commit()
            Else
                mdl_con.RollBack()
                status = False
            End If
            mdl_con.Close()
            mdl_con = Nothing
            mdl_Cmd = Nothing
        End Try
        ' AssesseeId is set as soon as the Assessee row is inserted, so a non-zero return does
        ' not by itself mean the transaction committed. Message tells that.
        Return AssesseeId
    End Function
    Public Function GetDataAssessee() As DataSet
        Dim con As New ConClass(DatabaseSetup.DBOrganisation)
        Dim cmd As OleDb.OleDbCommand
        Dim ds As New DataSet
        Dim mdl_Quarrystring As New ArrayList
        Dim mdl_Tablename As New ArrayList
        Try
            If con.Open() Then
                cmd = New OleDb.OleDbCommand
                mdl_Quarrystring.Add("Select Assessee.Id , ConstitutionID, DisplayName, ASSESSEE_NAME,Constitution.Name as ContiName From Assessee left join Constitution on Constitution.id=Assessee.ConstitutionID  Where Assessee.DelFlag = 0")
                mdl_Tablename.Add("Assessee")
                cmd.CommandType = CommandType.Text
                ds = con.GetDataSet(cmd, mdl_Quarrystring, mdl_Tablename)
            End If
        Catch ex As Exception
        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return ds
    End Function

    Public Function UpdateDatabase(ByVal Id As Integer) As Integer
        Dim con As New ConClass(DatabaseSetup.DBOrganisation)
        Dim cmd As OleDb.OleDbCommand
        Dim mdl_Result As Integer = 0
        Try
            If con.Open() Then
                cmd = New OleDb.OleDbCommand
                ' This is a soft delete: the row stays in the table but drops out of
                ' GetDataAssessee and GetTempDataAssessee. The result is the affected row count,
                ' so an unknown Id, a failed open or an exception all give 0. No transaction is
                ' used.
                cmd.CommandText = "Update Assessee set DelFlag= 1 where Id=" & Id
                cmd.CommandType = CommandType.Text
                mdl_Result = con.ExecuteNonQuery(cmd)
            End If
            con.Close()
        Catch ex As Exception
        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return mdl_Result

    End Function

#End Region


#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
