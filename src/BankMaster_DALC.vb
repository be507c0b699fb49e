''' <summary>
''' Maintains bank master rows that carry a BSR code, in a per-company Access database. The
''' constructor builds the file name from DatabaseSetup.DBComp, the company id and ".mdb" and keeps
''' it in mdl_dbname; every method opens its own ConClass on that name and closes it in Finally.
''' Insert, Update and Delete each run in one transaction whose commit depends only on webex.Message
''' reading "Success", and the private InsertTable also sets that Message through the shared webex
''' field. Delete is a soft delete that sets delflag to 1, and the reader and both CheckBSRCodeExist
''' overloads count only rows with delflag = 0.
''' </summary>
Public Class BankMaster_DALC
    Implements IDisposable
    Private webex As BrasatiaException.BrasatiaException
    Private mdl_dbname As String
    ''' <summary>
    ''' For CompID 3 the name is DatabaseSetup.DBComp followed by "3.mdb". The same string goes to
    ''' CreateAccessConnection and into mdl_dbname, and every later ConClass in this class is given
    ''' that name.
    ''' </summary>
    Public Sub New(ByVal CompID As Integer)
        ConClass.CreateAccessConnection(DatabaseSetup.DBPath, "admin", _
                                        DatabaseSetup.DBCompPwd, DatabaseSetup.DBComp & CompID & ".mdb")
        mdl_dbname = DatabaseSetup.DBComp & CompID & ".mdb"
    End Sub
    ''' <summary>
    ''' Only element 0 of alist_BankMaster is used, and it must be an Entity.BankMaster. The
    ''' returned status is False whenever Message is not "Success", even if InsertTable itself
    ''' returned True.
    ''' </summary>
    Public Function Insert(ByVal alist_BankMaster As ArrayList, ByRef _
                    Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim mdl_Con As New ConClass(mdl_dbname)
        Dim mdl_BankMaster As Entity.BankMaster
        Dim status As Boolean = True
        Try
            webex = Webexeption
            webex.Message = "Failed"

            If mdl_Con.Open() Then

                If mdl_Con.BeginTransaction Then
                    mdl_BankMaster = alist_BankMaster(0)

                    status = InsertTable(objEntity:=mdl_BankMaster, Con:=mdl_Con, TableName:="BankMaster")

                End If

            End If

        Catch ex As Exception
        Finally
            ' The outcome is decided here from Message alone. An insert that adds no row leaves
            ' it at "Failed".
            If webex.Message = "Success" Then
                mdl_Con.Commit()
            Else
                mdl_Con.RollBack()
                status = False
            End If
            mdl_Con.Close()
            mdl_Con = Nothing

        End Try
        Return status

    End Function
    ''' <summary>
    ''' Returns False only when an exception is thrown. A missing query or an insert that adds no
    ''' row still returns True and leaves Message unchanged, so callers judge the result by
    ''' webex.Message. It writes to the class-level webex, so that field must already be set, as
    ''' Insert does first.
    ''' </summary>
    Private Function InsertTable(ByVal objEntity As Entity.Entity_BaseClass, _
                                 ByRef con As ConClass, ByVal TableName As String) As Boolean


        Dim mdl_cmd As New OleDb.OleDbCommand
        Try
            If GetInsertQuery(objEntity, mdl_cmd, TableName) Then

                If con.ExecuteNonQuery(mdl_cmd) > 0 Then webex.Message = "Success"

            End If
            mdl_cmd = Nothing

        Catch ex As Exception
            Return False
        End Try
        Return True

    End Function
    Public Function GetBankMaster(ByVal CompId As Integer) As DataSet
        Dim mdl_con As New ConClass(mdl_dbname)
        Dim mdl_Cmd As OleDb.OleDbCommand
        Dim mdl_Ds As New DataSet
        Dim mdl_Quarrystring As New ArrayList
        Dim mdl_Tablename As New ArrayList

        Try
            If mdl_con.Open Then
                mdl_Cmd = New OleDb.OleDbCommand
                mdl_Quarrystring.Add("Select * From BankMaster Where delflag = 0")
                mdl_Tablename.Add("BankMaster")

                mdl_Cmd.CommandType = CommandType.Text
                mdl_Ds = mdl_con.GetDataSet(mdl_Cmd, mdl_Quarrystring, mdl_Tablename)
            End If

        Catch ex As Exception

        Finally
            mdl_con.Close()
            mdl_Cmd = Nothing
            mdl_con = Nothing
        End Try

        Return mdl_Ds


    End Function
    Public Function Delete(ByVal id As Integer, ByVal CompId As Integer, _
                    ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim mdl_con As New ConClass(mdl_dbname)
        Dim mdl_Cmd As OleDb.OleDbCommand
        Dim status As Boolean = True

        Try
            webex = Webexeption
            webex.Message = "Failed"
            If mdl_con.Open() Then
                If mdl_con.BeginTransaction Then

                    mdl_Cmd = New OleDb.OleDbCommand
                    ' For id 15 the text is "Update BankMaster set delflag=1 where id=15". The
                    ' filter does not check delflag, so deleting a row that is already deleted
                    ' still affects one row and reports success. An id with no row affects nothing
                    ' and rolls back.
                    mdl_Cmd.CommandText = "Update BankMaster set delflag=1 where id=" & id & ""
                    mdl_Cmd.CommandType = CommandType.Text

                    If mdl_con.ExecuteNonQuery(mdl_Cmd) > 0 Then
                        webex.Message = "Success"
                    Else
                        webex.Message = "Failed"
                    End If
                End If
            End If
        Catch ex As Exception
        Finally
            If webex.Message = "Success" Then
                mdl_con.Commit()
            Else
                mdl_con.RollBack()
                status = False
            End If
            mdl_con.Close()
            mdl_con = Nothing
        End Try
        Return status

    End Function
    ''' <summary>
    ''' Only element 0 is used. When GetUpdateQuery builds no query or the update changes no row,
    ''' Message stays "Failed" and the transaction is rolled back.
    ''' </summary>
    Public Function Update(ByVal alist_BankMaster As ArrayList, ByVal CompId As Integer, ByRef _
                        Webexeption As BrasatiaException.BrasatiaException) As Boolean

        Dim mdl_con As New ConClass(mdl_dbname)
        Dim mdl_Cmd As OleDb.OleDbCommand
        Dim mdl_BankMaster As Entity.BankMaster
        Dim Status As Boolean = True
        Try
            webex = Webexeption
            webex.Message = "Failed"
            If mdl_con.Open() Then
                If mdl_con.BeginTransaction Then
                    mdl_BankMaster = alist_BankMaster(0)
                    mdl_Cmd = New OleDb.OleDbCommand
                    If GetUpdateQuery(mdl_BankMaster, mdl_Cmd, TableName:="BankMaster") Then

                        If mdl_con.ExecuteNonQuery(mdl_Cmd) > 0 Then
                            webex.Message = "Success"
                        Else
                            webex.Message = "Failed"
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        Finally
            If webex.Message = "Success" Then
                mdl_con.Commit()
            Else
                mdl_con.RollBack()
                Status = False
            End If
            mdl_con.Close()
            mdl_con = Nothing

        End Try
        Return Status


    End Function
    ''' <summary>
    ''' Reports whether any live row already uses the code. The value is trimmed first, so " X1 " is
    ''' compared as "X1". OleDb binds the ? placeholder by position, so the parameter name has no
    ''' effect. Rows marked deleted are ignored, which lets a deleted code be used again.
    ''' </summary>
    Public Function CheckBSRCodeExist(ByVal DisplayName As String) As Boolean
        Dim mdl_con As New ConClass(mdl_dbname)
        Dim cmd As OleDb.OleDbCommand
        Dim status As Boolean = False
        Try
            If mdl_con.Open Then
                cmd = New OleDb.OleDbCommand
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "Select Count(ID) from BankMaster Where delflag =0 and BsrCode = ?"
                cmd.Parameters.AddWithValue("@BsrCode", DisplayName.Trim)
                If mdl_con.ExecuteScalar(cmd) > 0 Then status = True
            End If
        Catch ex As Exception
        Finally
            mdl_con.Close()
            mdl_con = Nothing
            cmd = Nothing
        End Try
        Return status
    End Function
    ''' <summary>
    ''' Same check for an edit: the row with the given Id is left out of the count. Saving row 7
    ''' with its own unchanged code therefore gives 0 and False rather than reporting it as a
    ''' duplicate of itself.
    ''' </summary>
    Public Function CheckBSRCodeExist(ByVal DisplayName As String, ByVal Id As Integer) As Boolean
        Dim mdl_con As New ConClass(mdl_dbname)
        Dim cmd As OleDb.OleDbCommand
        Dim status As Boolean = False
        Try
            If mdl_con.Open Then
                cmd = New OleDb.OleDbCommand
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "Select Count(ID) from BankMaster Where delflag =0 and BsrCode = ? And Id <> " & Id
                cmd.Parameters.AddWithValue("@BsrCode", DisplayName.Trim)
                If mdl_con.ExecuteScalar(cmd) > 0 Then status = True
            End If
        Catch ex As Exception
        Finally
            mdl_con.Close()
            mdl_con = Nothing
            cmd = Nothing
        End Try
        Return status
    End Function
#Region "IDisposable Support"
    ''' <summary>
    ''' No field holds a connection or other resource, since each method closes its own; Dispose
    ''' only sets this flag.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
