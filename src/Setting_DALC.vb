''' <summary>
''' Reads and saves the settings row of one company's Access database, picked by the company ID
''' given to the constructor. Insert opens its own connection and transaction. It updates the
''' SettingMaster row when the entity has an Id and otherwise inserts it through InsertTable. It
''' commits only if the shared webex Message ends as Success. GetSettingMaster reads the id and
''' DataEntryType columns for one financial year, and every method closes its connection in Finally.
''' </summary>
Public Class Setting_DALC
    Implements IDisposable
    ''' <summary>
    ''' Holds the caller's exception object from Insert. InsertTable writes Success into it, so
    ''' Insert must assign it before InsertTable runs.
    ''' </summary>
    Dim webex As BrasatiaException.BrasatiaException
    Dim mdl_dbname As String
    Public Sub New(ByVal CompID As Integer)
        ConClass.CreateAccessConnection(DatabaseSetup.DBPath, "admin", DatabaseSetup.DBCompPwd, DatabaseSetup.DBComp & CompID & ".mdb")
        mdl_dbname = DatabaseSetup.DBComp & CompID & ".mdb"
    End Sub
    ''' <summary>
    ''' Returns True only when a row was written; False when no insert query is built, no row is
    ''' written or an exception is thrown.
    ''' </summary>
    Private Function InsertTable(ByVal objEntity As Entity.Entity_BaseClass, ByRef con As ConClass, ByVal TableName As String) As Boolean
        Dim cmd As New OleDb.OleDbCommand
        Dim Written As Boolean = False
        Try
            ' When no insert query is built, Written stays False and webex is not touched.
            If DatabaseSetup.GetInsertQuery(objEntity, cmd, TableName) Then
                If con.ExecuteNonQuery(cmd) > 0 Then
                    webex.Message = "Success"
                    Written = True
                End If
            End If
            cmd = Nothing
        Catch ex As Exception
            Return False
        End Try
        Return Written
    End Function
    ''' <summary>
    ''' Saves only the first SettingMaster in the list. An Id above 0 means update and 0 or less
    ''' means insert, so Id 3 updates that row and Id 0 adds a new one. An update query that cannot
    ''' be built, or one that changes no rows, leaves Message Failed.
    ''' </summary>
    Public Function Insert(ByVal alist_setting As ArrayList, ByRef webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim con As ConClass = New ConClass(mdl_dbname)
        Dim cmd As OleDb.OleDbCommand
        Dim objSetting As Entity.SettingMaster
        Dim ReturnValue As Boolean = True

        Try
            webex = webexeption
            webex.Message = "Failed"
            If con.Open() Then
                If con.BeginTransaction() Then
                    objSetting = alist_setting(0)
                    If objSetting.Id > 0 Then
                        cmd = New OleDb.OleDbCommand
                        If DatabaseSetup.GetUpdateQuery(objSetting, cmd, "SettingMaster") Then
                            If con.ExecuteNonQuery(cmd) > 0 Then 'Successfully Updated
                                webex.Message = "Success"
                            Else
                                webex.Message = "Failed"
                            End If
                        End If
                    Else
                        If InsertTable(objSetting, con, "SettingMaster") Then
                            webex.Message = "Success"
                        Else
                            webex.Message = "Failed"
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        Finally
            ' Message alone decides the outcome. Exactly "Success" commits; any other value rolls
            ' back and returns False.
            If webex.Message = "Success" Then
                con.Commit()
            Else
                con.RollBack()
                ReturnValue = False
            End If
            con.Close()
            con = Nothing
        End Try
        Return ReturnValue
    End Function
    Public Function GetSettingMaster(ByVal PremiseId As Integer, ByVal Fyear As Integer) As DataSet

        Dim con As ConClass = New ConClass(mdl_dbname)
        Dim cmd As OleDb.OleDbCommand
        Dim ds As New DataSet
        Dim sql As New ArrayList
        Dim tablename As New ArrayList

        Try
            If con.Open() Then
                cmd = New OleDb.OleDbCommand
                ' Filters on FYear alone. The result holds one table named SettingMaster, and an
                ' exception leaves the empty DataSet.
                sql.Add("Select id , DataEntryType From SettingMaster Where FYear= " & Fyear)
                tablename.Add("SettingMaster")
                cmd.CommandType = CommandType.Text
                ds = con.GetDataSet(cmd, sql, tablename)
            End If
        Catch ex As Exception

        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return ds
    End Function
#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Nothing is held between calls, so Dispose only marks the flag.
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
