Imports System.Data.OleDb
Imports Entity
''' <summary>
''' Each method opens its own ConClass connection to the organisation database and closes it in
''' Finally. The write methods report their outcome through the caller's object: its Message is set
''' to "Success" or "Failed", and that string alone decides commit or rollback.
''' </summary>
<Serializable()> Public Class Assessee
    Implements IDisposable

    ''' <summary>
    ''' Holds the object passed to the most recent write method. CreateNewComp writes errors into
    ''' it, so it relies on Insert having stored the caller's object first.
    ''' </summary>
    Dim webex As BrasatiaException.BrasatiaException

    Sub New()
        ' Prepares the Access connection to the organisation database when the object is created.
        ' The methods later build ConClass instances against the same database name.
        ConClass.CreateAccessConnection(DatabaseSetup.DBPath, "admin", "<database password>", DatabaseSetup.DBOrganisation)
    End Sub

    ''' <summary>
    ''' Expects an Entity.Assessee at index 0, an Entity.Login at 1 and an AsseesseeLogin at 2. The
    ''' method inserts the assessee and reads its new ID, then inserts the login and reads its ID.
    ''' It then writes the link row with both IDs and finally copies the company template database,
    ''' all inside one transaction.
    ''' </summary>
    Public Function Insert(ByVal alist_Assessee As ArrayList, ByRef webexception As BrasatiaException.BrasatiaException) As Boolean

        Dim cmd As OleDbCommand
        Dim cnclass_obj As New ConClass(DatabaseSetup.DBOrganisation)
        Dim objAssesseeLogin As Entity.AsseesseeLogin
        Dim objAssessee As Entity.Assessee
        Dim objLogin As Entity.Login

        Dim RetVal As Boolean = True

        Try
            Me.webex = webexception
            ' Message is preset to "Failed", so any branch that never reaches "Success" ends in a
            ' rollback. This includes the empty Else branches and the branches where an ID comes
            ' back as zero.
            webex.Message = "Failed"
            If cnclass_obj.Open Then
                If cnclass_obj.BeginTransaction Then

                    objAssessee = alist_Assessee(0)
                    cmd = New OleDbCommand

                    If DatabaseSetup.GetInsertQuery(objAssessee, cmd, "Assessee") Then
                        If cnclass_obj.ExecuteNonQuery(cmd) > 0 Then
                            ' The new ID is read through the same connection object that holds the
                            ' open transaction. A result of zero or less stops the chain.
                            Dim NewAssesseeCode As Integer = DatabaseSetup.GetNewInsertedID(cnclass_obj, "Assessee")
                            If NewAssesseeCode > 0 Then
                                objLogin = alist_Assessee(1)
                                cmd = New OleDbCommand
                                If DatabaseSetup.GetInsertQuery(objLogin, cmd, "Login") Then
                                    If cnclass_obj.ExecuteNonQuery(cmd) > 0 Then
                                        Dim mNewLoginID As Integer = DatabaseSetup.GetNewInsertedID(cnclass_obj, "Login")
                                        If mNewLoginID > 0 Then
                                            objAssesseeLogin = alist_Assessee(2)
                                            ' The link row takes the IDs generated above,
                                            ' replacing whatever the caller put in these
                                            ' properties.
                                            objAssesseeLogin.AssesseeID = NewAssesseeCode
                                            objAssesseeLogin.LoginID = mNewLoginID
                                            cmd = New OleDbCommand
                                            If DatabaseSetup.GetInsertQuery(objAssesseeLogin, cmd, "AsseesseeLogin") Then
                                                If cnclass_obj.ExecuteNonQuery(cmd) > 0 Then
                                                    ' The database file is copied before the commit. If
                                                    ' the copy fails, Message stays "Failed" and the
                                                    ' three inserts are rolled back.
                                                    Dim CompDatabase As Boolean = CreateNewComp(NewAssesseeCode)
                                                    If CompDatabase = True Then
                                                        webex.Message = "Success"
                                                    End If
                                                Else
                                                    webex.Message = "Failed"
                                                End If

                                            End If
                                        End If
                                    Else
                                    End If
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
            webex.Message = "Failed"
            webex.DatabaseError = ex.Message
        Finally
            ' Commit or rollback depends only on the Message string, so every success path must
            ' set it to exactly "Success".
            If Me.webex.Message = "Success" Then
                cnclass_obj.Commit()
            Else
                cnclass_obj.RollBack()
                ' On rollback the return value turns False, keeping it in step with Message.
                RetVal = False
            End If
            cnclass_obj.Close()
            cnclass_obj = Nothing
            cmd = Nothing
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' The new file is named DBComp followed by the ID and ".mdb", inside DBPath. For Orgid 7, that
    ''' is DBComp &amp; "7.mdb". Because Copy is called with overwrite False, an existing file for
    ''' that ID throws. The exception is caught, its text goes into DatabaseError, and the result is
    ''' False.
    ''' </summary>
    Public Function CreateNewComp(ByVal Orgid As Integer) As Boolean
        CreateNewComp = True
        Try
            Dim mTemplateDB As String = DatabaseSetup.DBPath & "\" & DatabaseSetup.DBTemplate
            Dim mNewDB As String = DatabaseSetup.DBPath & "\" & DatabaseSetup.DBComp & Orgid & ".mdb"
            If System.IO.File.Exists(mTemplateDB) Then
                System.IO.File.Copy(mTemplateDB, mNewDB, False)
            Else
                webex.DatabaseError = "Company Tamplate database not found"
                webex.Message = "Failed"
                Return False
            End If
        Catch ex As Exception
            webex.DatabaseError = ex.Message
            CreateNewComp = False
            webex.Message = "Failed"
        End Try
    End Function

    ''' <summary>
    ''' Counts non-deleted assessees with the trimmed display name. OleDb binds the "?" placeholder
    ''' by position, so the parameter name is not used for matching. A failed open or any exception
    ''' leaves the result False.
    ''' </summary>
    Public Function CheckAssesseeExist(ByVal DisplayName As String) As Boolean
        CheckAssesseeExist = False
        Dim Cmd As OleDbCommand
        Dim Cn As New ConClass(DatabaseSetup.DBOrganisation)

        Try
            If Cn.Open Then
                Cmd = New OleDbCommand
                Cmd.CommandType = CommandType.Text
                Cmd.CommandText = "Select Count(ID) from Assessee Where DisplayName = ? And DelFlag = 0 "
                Cmd.Parameters.AddWithValue("@DisplayName", DisplayName.Trim)
                ' The scalar result is passed through DBNullConvert before the comparison, so a
                ' count above zero means the name is taken.
                If (DBNullConvert(Cn.ExecuteScalar(Cmd), "I")) > 0 Then
                    CheckAssesseeExist = True
                End If

            End If
        Catch ex As Exception

        Finally
            Cn.Close()
            Cn = Nothing
            Cmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a DataSet with an "Assessee" table and a "Login" table. Each query is paired by
    ''' index with the table name added right after it. The LEFT JOIN keeps assessees that have no
    ''' login row, with a null LoginID. On failure the error is logged and an empty DataSet is
    ''' returned.
    ''' </summary>
    Public Function GetDataAssessee() As DataSet
        Dim Cn As New ConClass(DatabaseSetup.DBOrganisation)
        GetDataAssessee = New DataSet
        Dim alistCmd As New ArrayList
        Dim alistTable As New ArrayList
        Dim Cmd As OleDbCommand
        Try
            If Cn.Open Then
                Cmd = New OleDbCommand

                alistCmd.Add("Select A.Id, ConstitutionID,DisplayName,PAN,ASSESSEE_NAME,LoginID From Assessee As A LEFT JOIN AsseesseeLogin On A.Id = AsseesseeLogin.AssesseeID  Where A.DelFlag = 0  Order by DisplayName")
                alistTable.Add("Assessee")

                alistCmd.Add("Select Id, LoginName , LoginPassword From Login Where DelFlag = 0 ")
                alistTable.Add("Login")

                Cmd.CommandType = CommandType.Text
                GetDataAssessee = Cn.GetDataSet(Cmd, alistCmd, alistTable)
            End If
        Catch ex As Exception
            WriteLog(ex.Message, "GetDataAssessee")
        Finally
            Cn.Close()
            Cmd = Nothing
            Cn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads one assessee by ID without a DelFlag filter, so soft-deleted rows are returned too.
    ''' Errors are swallowed and leave an empty DataSet.
    ''' </summary>
    Public Function GetDataAssessee(ByVal AssesseeId As Integer) As DataSet
        Dim Cn As New ConClass(DatabaseSetup.DBOrganisation)
        GetDataAssessee = New DataSet
        Dim alistCmd As New ArrayList
        Dim alistTable As New ArrayList
        Dim Cmd As OleDbCommand
        Try
            If Cn.Open Then
                Cmd = New OleDbCommand

                alistCmd.Add("Select Id, ConstitutionID ,ASSESSEE_NAME From Assessee  Where Id =  " & AssesseeId)
                alistTable.Add("Assessee")

                Cmd.CommandType = CommandType.Text
                GetDataAssessee = Cn.GetDataSet(Cmd, alistCmd, alistTable)
            End If
        Catch ex As Exception
        Finally
            Cn.Close()
            Cmd = Nothing
            Cn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same two tables as GetDataAssessee, but with PAN and ConstitutionID in a different
    ''' column order. It has no ORDER BY and does not log errors.
    ''' </summary>
    Public Function GetDataAssesseeLogin() As DataSet
        Dim Cn As New ConClass(DatabaseSetup.DBOrganisation)
        GetDataAssesseeLogin = New DataSet
        Dim alistCmd As New ArrayList
        Dim alistTable As New ArrayList
        Dim Cmd As OleDbCommand
        Try
            If Cn.Open Then
                Cmd = New OleDbCommand

                alistCmd.Add("Select A.Id , DisplayName ,PAN,ConstitutionID ,ASSESSEE_NAME , LoginID From Assessee As A LEFT JOIN AsseesseeLogin On A.Id = AsseesseeLogin.AssesseeID  Where A.DelFlag = 0  ")
                alistTable.Add("Assessee")

                alistCmd.Add("Select Id, LoginName , LoginPassword From Login Where DelFlag = 0 ")
                alistTable.Add("Login")

                Cmd.CommandType = CommandType.Text
                GetDataAssesseeLogin = Cn.GetDataSet(Cmd, alistCmd, alistTable)
            End If
        Catch ex As Exception
        Finally
            Cn.Close()
            Cmd = Nothing
            Cn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Expects an Entity.Assessee at index 0 and an Entity.Login at 1. Both updates must affect at
    ''' least one row, or the whole transaction rolls back. The AsseesseeLogin link row is left
    ''' unchanged.
    ''' </summary>
    Public Function Update(ByVal alist_Assessee As ArrayList, ByRef webexception As BrasatiaException.BrasatiaException) As Boolean

        Dim cmd As OleDbCommand
        Dim cnclass_obj As New ConClass(DatabaseSetup.DBOrganisation)

        Dim objAssessee As Entity.Assessee
        Dim objLogin As Entity.Login

        Dim RetVal As Boolean = True
        Try
            Me.webex = webexception
            webex.Message = "Failed"
            If cnclass_obj.Open Then
                If cnclass_obj.BeginTransaction Then
                    objAssessee = alist_Assessee(0)
                    cmd = New OleDbCommand
                    If DatabaseSetup.GetUpdateQuery(objAssessee, cmd, "Assessee") Then
                        If cnclass_obj.ExecuteNonQuery(cmd) > 0 Then
                            objLogin = alist_Assessee(1)
                            cmd = New OleDbCommand
                            If DatabaseSetup.GetUpdateQuery(objLogin, cmd, "Login") Then
                                If cnclass_obj.ExecuteNonQuery(cmd) > 0 Then
                                    webex.Message = "Success"
                                Else
                                    webex.Message = "Failed"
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
            webex.Message = "Failed"
            webex.DatabaseError = ex.Message
        Finally
            If Me.webex.Message = "Success" Then
                cnclass_obj.Commit()
            Else
                cnclass_obj.RollBack()
                RetVal = False
            End If
            cnclass_obj.Close()
            cnclass_obj = Nothing
            cmd = Nothing
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Performs a soft delete. The row stays in the table but drops out of every query here that
    ''' filters on DelFlag = 0. No transaction is used, and the linked login row keeps its own
    ''' DelFlag.
    ''' </summary>
    Public Function DeleteAssessee(ByVal Id As Integer, ByRef webexception As BrasatiaException.BrasatiaException) As Boolean

        Dim cmd As OleDbCommand
        Dim cn As New ConClass(DatabaseSetup.DBOrganisation)

        Dim RetVal As Boolean = True
        Try

            Me.webex = webexception
            If cn.Open Then

                cmd = New OleDbCommand
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "Update Assessee Set DelFlag = 1 Where Id = " & Id
                If cn.ExecuteNonQuery(cmd) > 0 Then
                    webex.Message = "Success"
                Else
                    webex.Message = "Failed"
                End If
            Else
                webex.Message = "Failed"
            End If

        Catch ex As Exception
            webex.Message = "Failed"
            webex.DatabaseError = ex.Message
        Finally
            ' The result turns False only when Message is "Failed". Every path above sets Message
            ' explicitly, so a value left over from an earlier call cannot leak through.
            If Me.webex.Message = "Failed" Then
                RetVal = False
            End If
            cn.Close()
            cn = Nothing
            cmd = Nothing
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Reports whether at least one non-deleted assessee exists. A failed open or any exception
    ''' gives False.
    ''' </summary>
    Public Function CheckAssesseeExit() As Boolean
        Dim Cmd As OleDbCommand
        Dim Cn As New ConClass(DatabaseSetup.DBOrganisation)
        CheckAssesseeExit = False
        Try

            If Cn.Open Then
                Cmd = New OleDbCommand
                Cmd.CommandType = CommandType.Text
                Cmd.CommandText = "Select Count(ID) from Assessee Where DelFlag = 0 "
                If (DBNullConvert(Cn.ExecuteScalar(Cmd), "I")) > 0 Then
                    CheckAssesseeExit = True
                End If
            End If
        Catch ex As Exception

        Finally
            Cn.Close()
            Cn = Nothing
            Cmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' This overload narrows the count to one ID, so a soft-deleted or unknown ID gives False.
    ''' </summary>
    Public Function CheckAssesseeExit(ByVal AssesseeID As Integer) As Boolean
        Dim Cmd As OleDbCommand
        Dim Cn As New ConClass(DatabaseSetup.DBOrganisation)
        CheckAssesseeExit = False
        Try

            If Cn.Open Then
                Cmd = New OleDbCommand
                Cmd.CommandType = CommandType.Text
                Cmd.CommandText = "Select Count(ID) from Assessee Where DelFlag = 0 And ID =  " & AssesseeID
                If (DBNullConvert(Cn.ExecuteScalar(Cmd), "I")) > 0 Then
                    CheckAssesseeExit = True
                End If
            End If
        Catch ex As Exception

        Finally
            Cn.Close()
            Cn = Nothing
            Cmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only checks that the organisation database file exists under DBPath. No connection is
    ''' opened.
    ''' </summary>
    Public Function CheckOrgDatabaseExist() As Boolean
        CheckOrgDatabaseExist = False
        If System.IO.File.Exists(DatabaseSetup.DBPath & "\" & DatabaseSetup.DBOrganisation) Then
            CheckOrgDatabaseExist = True
        End If

    End Function

    ''' <summary>
    ''' Works as an insert-or-update keyed on ID. An ID of 0 goes through GetInsertQuery, and any
    ''' other ID goes through GetUpdateQuery. In either case, zero affected rows leaves Message at
    ''' "Failed", so the transaction rolls back and the result is False.
    ''' </summary>
    Public Function InsertAccount(ByVal alist_Acct As ArrayList, ByRef webexception As BrasatiaException.BrasatiaException) As Boolean

        Dim cmd As OleDbCommand
        Dim cnclass_obj As New ConClass(DatabaseSetup.DBOrganisation)

        Dim objAcct As Entity.AccountingCode

        Dim RetVal As Boolean = True
        Try
            Me.webex = webexception
            webex.Message = "Failed"
            If cnclass_obj.Open Then
                If cnclass_obj.BeginTransaction Then
                    objAcct = alist_Acct(0)
                    cmd = New OleDbCommand
                    If objAcct.ID = 0 Then
                        If DatabaseSetup.GetInsertQuery(objAcct, cmd, "AccountingCode") Then
                            If cnclass_obj.ExecuteNonQuery(cmd) > 0 Then
                                webex.Message = "Success"
                            End If
                        Else
                            webex.Message = "Failed"
                        End If
                    Else
                        If DatabaseSetup.GetUpdateQuery(objAcct, cmd, "AccountingCode") Then
                            If cnclass_obj.ExecuteNonQuery(cmd) > 0 Then
                                webex.Message = "Success"
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            webex.Message = "Failed"
            webex.DatabaseError = ex.Message
        Finally
            If Me.webex.Message = "Success" Then
                cnclass_obj.Commit()
            Else
                cnclass_obj.RollBack()
                RetVal = False
            End If
            cnclass_obj.Close()
            cnclass_obj = Nothing
            cmd = Nothing
        End Try
        Return RetVal
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' 重複する呼び出しを検出するには

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Forcing a garbage collection is the only cleanup. The instance keeps no
                ' connection, because each method closes its own in Finally.
                GC.Collect()
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' このコードは、破棄可能なパターンを正しく実装できるように Visual Basic によって追加されました。
    Public Sub Dispose() Implements IDisposable.Dispose
        ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(ByVal disposing As Boolean) に記述します。
        Dispose(True)
        ' Finalization is suppressed because the instance has already been cleaned up.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
