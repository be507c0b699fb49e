' Reads and writes premise records in one company's Access database, chosen by company ID when the
' object is built. Each public data method creates its own ConClass on that database file and
' closes it in Finally. Read methods build a list of SELECT statements plus a matching list of
' table names and hand both to ConClass.GetDataSet, returning whatever DataSet comes back. Insert,
' Update and the delete methods run inside a transaction, and their Finally block commits or rolls
' back based on the webex Message text. Insert chains InsertTable calls so that each new row's ID
' becomes the foreign key of the next link row.
Imports System.Data.OleDb
Imports Entity
Imports BrasatiaException
Public Class Premise_Dalc
    Implements IDisposable

    ''' <summary>
    ''' Shared error holder for the write methods. Insert, Update and DeleteServiceRec point it at
    ''' the caller's object, and DeleteAllNotification creates a fresh one. InsertTable writes to
    ''' it, so InsertTable must run only after one of those methods has set it.
    ''' </summary>
    Private webex As BrasatiaException.BrasatiaException
    ''' <summary>
    ''' Database file name, made of DatabaseSetup.DBComp, the company ID and ".mdb". For example,
    ''' CompID 7 gives DBComp &amp; "7.mdb". Every method passes it to a new ConClass.
    ''' </summary>
    Private mdl_dbname As String
    ''' <summary>
    ''' Registers the Access connection for this company's file under user "admin" with the company
    ''' password. It then keeps the same file name so each later ConClass refers to that registered
    ''' database.
    ''' </summary>
    Public Sub New(ByVal CompID As Integer)
        ConClass.CreateAccessConnection(DatabaseSetup.DBPath, "admin", DatabaseSetup.DBCompPwd, DatabaseSetup.DBComp & CompID & ".mdb")
        mdl_dbname = DatabaseSetup.DBComp & CompID & ".mdb"
    End Sub

    ''' <summary>
    ''' True when at least one AssesseeForFyear row for Fyear has delflag 0. It returns False when
    ''' the database does not open or the query throws, because the Catch leaves out at False.
    ''' </summary>
    Public Function CheckPremiseExist(ByVal Fyear As Integer) As Boolean
        Dim con As New ConClass(mdl_dbname), cmd As OleDbCommand, out As Boolean = False
        Try

            If con.Open Then
                cmd = New OleDbCommand
                cmd.CommandType = CommandType.Text
                ' Fyear is an Integer, so it is appended as digits. Soft-deleted year rows
                ' (delflag 1, as DeleteRec sets) are not counted.
                cmd.CommandText = "Select Count(ID) from AssesseeForFyear Where delflag = 0 and Fyear = " & Fyear
                If con.ExecuteScalar(cmd) > 0 Then
                    out = True
                End If
            End If
        Catch ex As Exception
        Finally
            ' Runs whether or not Open succeeded, so every path closes the connection.
            con.Close()
            con = Nothing
            cmd = Nothing
        End Try
        Return out
    End Function

    ''' <summary>
    ''' Expects alist_Permisses in this fixed order: 0 AssesseeSTCDetail, 1 AssesseeForFyear, 2
    ''' Address, 3 AssesseeSTCAddress, 4 Telephone, 5 AssesseeSTCTelephone, 6 Mobile, 7
    ''' AssesseeSTCMobile, 8 AuthPersonDetail, 9 AssesseeSTCAuthPerson, 10 EfilingloginDetail, 11
    ''' AssesseeSTCefilingDetails. An item of the wrong type raises a cast exception, which the
    ''' Catch turns into "Failed" and a rollback.
    ''' </summary>
    Public Function Insert(ByVal alist_Permisses As ArrayList, ByVal alist_ApplicableServices As ArrayList, ByRef webexecption As BrasatiaException.BrasatiaException) As Boolean
        Dim con As New ConClass(mdl_dbname)
        Dim Address As Address
        Dim ApplicableServices As ApplicableServices
        Dim AssesseeForFyear As AssesseeForFyear
        Dim AssesseeSTCAddress As AssesseeSTCAddress
        Dim AssesseeSTCAuthPerson As AssesseeSTCAuthPerson
        Dim AssesseeSTCefilingDetails As AssesseeSTCefilingDetails
        Dim AssesseeSTCMobile As AssesseeSTCMobile
        Dim AssesseeSTCTelephone As AssesseeSTCTelephone
        Dim AuthPersonDetail As AuthPersonDetail
        Dim EfilingloginDetail As EfilingloginDetail
        Dim Mobile As Mobile
        Dim AssesseeSTCDetail As AssesseeSTCDetail
        Dim Telephone As Telephone
        Dim out As Boolean = True
        Dim AssesseeSTCDetailID, AssesseeForFyearID, AddressID, AssesseeSTCAddressID, TelephoneID, AssesseeSTCTelephoneID, MobileID, AssesseeSTCMobileID, AuthPersonDetailId, AssesseeSTCAuthPersonID, EfilingloginDetailID, AssesseeSTCEfilingDetailID As Integer
        Dim alist_Notification As IEnumerator
        Dim ApplicableServicesID As Integer
        Dim EachAppliaceNotification As ExemptionNotificationNo


        Try
            ' Message starts as "Failed" so that any exit before the final link row is written
            ' leaves the transaction to be rolled back.
            webex = webexecption
            webex.Message = "Failed"

            ' Each nested level runs only when the previous InsertTable returned an ID above zero.
            ' A zero at any depth falls straight to Finally with Message still "Failed".
            If con.Open Then
                If con.BeginTransaction Then
                    AssesseeSTCDetail = alist_Permisses(0)
                    ' The detail row goes in first because its new ID is the foreign key copied
                    ' into the year row and into every Assessee* link row below.
                    AssesseeSTCDetailID = InsertTable(AssesseeSTCDetail, con, "AssesseeSTCDetail")
                    If AssesseeSTCDetailID > 0 Then
                        AssesseeForFyear = alist_Permisses(1)
                        AssesseeForFyear.AssesseeSTCDetailID = AssesseeSTCDetailID
                        ' This ID, not the detail ID, is the parent key that the applicable
                        ' services are attached to further down.
                        AssesseeForFyearID = InsertTable(AssesseeForFyear, con, "AssesseeForFyear")
                        If AssesseeForFyearID > 0 Then
                            Address = alist_Permisses(2)
                            ' Address, Telephone, Mobile, AuthPersonDetail and EfilingloginDetail
                            ' are stand-alone rows. Each is inserted before its link row, which
                            ' then receives both the new child ID and the detail ID.
                            AddressID = InsertTable(Address, con, "Address")
                            If AddressID > 0 Then
                                AssesseeSTCAddress = alist_Permisses(3)
                                AssesseeSTCAddress.AddressID = AddressID
                                AssesseeSTCAddress.AssesseeSTCDetailID = AssesseeSTCDetailID
                                AssesseeSTCAddressID = InsertTable(AssesseeSTCAddress, con, "AssesseeSTCAddress")
                                If AssesseeSTCAddressID > 0 Then
                                    Telephone = alist_Permisses(4)
                                    TelephoneID = InsertTable(Telephone, con, "Telephone")
                                    If TelephoneID > 0 Then
                                        AssesseeSTCTelephone = alist_Permisses(5)
                                        AssesseeSTCTelephone.AssesseeSTCDetailID = AssesseeSTCDetailID
                                        AssesseeSTCTelephone.TelephoneID = TelephoneID
                                        AssesseeSTCTelephoneID = InsertTable(AssesseeSTCTelephone, con, "AssesseeSTCTelephone")
                                        If AssesseeSTCTelephoneID > 0 Then
                                            Mobile = alist_Permisses(6)
                                            MobileID = InsertTable(Mobile, con, "Mobile")
                                            If MobileID > 0 Then
                                                AssesseeSTCMobile = alist_Permisses(7)
                                                AssesseeSTCMobile.AssesseeSTCDetailID = AssesseeSTCDetailID
                                                AssesseeSTCMobile.MobileID = MobileID
                                                AssesseeSTCMobileID = InsertTable(AssesseeSTCMobile, con, "AssesseeSTCMobile")
                                                If AssesseeSTCMobileID > 0 Then
                                                    AuthPersonDetail = alist_Permisses(8)
                                                    AuthPersonDetailId = InsertTable(AuthPersonDetail, con, "AuthPersonDetail")
                                                    If AuthPersonDetailId > 0 Then
                                                        AssesseeSTCAuthPerson = alist_Permisses(9)
                                                        AssesseeSTCAuthPerson.AssesseeSTCDetailID = AssesseeSTCDetailID
                                                        AssesseeSTCAuthPerson.AuthPersonDetailId = AuthPersonDetailId
                                                        AssesseeSTCAuthPersonID = InsertTable(AssesseeSTCAuthPerson, con, "AssesseeSTCAuthPerson")
                                                        If AssesseeSTCAuthPersonID > 0 Then
                                                            EfilingloginDetail = alist_Permisses(10)
                                                            EfilingloginDetailID = InsertTable(EfilingloginDetail, con, "EfilingloginDetail")
                                                            If EfilingloginDetailID > 0 Then
                                                                AssesseeSTCefilingDetails = alist_Permisses(11)
                                                                AssesseeSTCefilingDetails.AssesseeSTCDetailID = AssesseeSTCDetailID
                                                                AssesseeSTCefilingDetails.EfilingloginDetailId = EfilingloginDetailID
                                                                AssesseeSTCEfilingDetailID = InsertTable(AssesseeSTCefilingDetails, con, "AssesseeSTCefilingDetails")


                                                                If AssesseeSTCEfilingDetailID > 0 Then
                                                                    ' Success is set before the service loop, and any
                                                                    ' failure inside the loop resets it. With an empty
                                                                    ' alist_ApplicableServices the premise rows alone
                                                                    ' are committed.
                                                                    webex.Message = "Success"
                                                                    For Each ApplicableServices In alist_ApplicableServices
                                                                        ' Each service is tied to the year row created
                                                                        ' above, so services belong to one financial year of
                                                                        ' the premise.
                                                                        ApplicableServices.AssesseeForFyearID = AssesseeForFyearID
                                                                        ApplicableServicesID = InsertTable(ApplicableServices, con, "ApplicableServices")
                                                                        If ApplicableServicesID > 0 Then


                                                                            ' NOTIFICATION_NUMBERS is walked by enumerator.
                                                                            ' Every notification is stamped with the new service
                                                                            ' ID before insert, and a zero ID aborts the whole
                                                                            ' call.
                                                                            alist_Notification = ApplicableServices.NOTIFICATION_NUMBERS.GetEnumerator

                                                                            While alist_Notification.MoveNext
                                                                                EachAppliaceNotification = alist_Notification.Current
                                                                                EachAppliaceNotification.ApplicableServicesID = ApplicableServicesID
                                                                                If InsertTable(EachAppliaceNotification, con, "ExemptionNotificationNo") = 0 Then
                                                                                    webex.Message = "Failed"
                                                                                    GoTo last
                                                                                End If
                                                                            End While

                                                                        Else
                                                                            webex.Message = "Failed"
                                                                            GoTo last
                                                                        End If

                                                                    Next
' Reached by GoTo after a failed service or notification insert, skipping the remaining services.
' Finally then sees "Failed" and rolls back everything, including the premise rows already
' inserted.
last:
                                                            End If

                                                            End If
                                                        End If
                                                    End If

                                                End If
                                            End If
                                        End If
                                    End If

                                End If
                            End If
                        End If
                    End If


                End If
            End If
        Catch ex As Exception
            ' DatabaseError carries the exception text back to the caller through the shared
            ' object.
            webex.Message = "Failed"
            webex.DatabaseError = ex.Message
        Finally
            ' Whether to commit depends solely on the Message text, so the Boolean result and
            ' Message agree: False exactly when the rollback ran.
            If webex.Message = "Success" Then
                con.Commit()
            Else
                con.RollBack()
                out = False
            End If
            con.Close()
            con = Nothing
        End Try
        Return out
    End Function

    ''' <summary>
    ''' Builds an INSERT for the entity through DatabaseSetup.GetInsertQuery, runs it, then asks
    ''' GetNewInsertedID for the new key of TableName. It returns 0 when the query cannot be built,
    ''' no row is inserted, or the ID lookup yields 0. Only the last case writes to webex. Callers
    ''' treat 0 as failure, for example Insert stops the chain when the Address insert returns 0.
    ''' </summary>
    Private Function InsertTable(ByVal objEntity As Entity_BaseClass, ByRef con As ConClass, ByVal TableName As String) As Integer

        Dim cmd = New OleDbCommand(), ID As Integer = 0
        If DatabaseSetup.GetInsertQuery(objEntity, cmd, TableName) Then

            If con.ExecuteNonQuery(cmd) > 0 Then
                ' The lookup gets the same ConClass that ran the insert, so it works on the
                ' connection holding the open transaction and the uncommitted row.
                ID = DatabaseSetup.GetNewInsertedID(con, TableName)
                If ID = 0 Then
                    webex.DatabaseError = "Invalid Inserted ID of " & TableName
                    webex.Message = "Failed"
                End If
            End If
        End If
        cmd = Nothing
        Return ID
    End Function

    ''' <summary>
    ''' Returns two tables for Fyear. AssesseeSTCDetail holds ID, PREMISES_CODE and STC_NUMBER of
    ''' live premises that have a live year row. AssesseeForFyear maps each of those year rows to
    ''' its detail ID. If Open fails or a query throws, the empty DataSet created above is returned.
    ''' </summary>
    Public Function GetPremises(ByVal Fyear As Integer) As DataSet
        Dim con As New ConClass(mdl_dbname), cmd As OleDbCommand
        Dim ds_export As New DataSet, select_query As New ArrayList, tableList As New ArrayList

        Try

            If con.Open Then
                cmd = New OleDbCommand
                ' The subquery drops a premise whose year row for Fyear is soft-deleted, even when
                ' its detail row still has delflag 0.
                select_query.Add("Select ID , PREMISES_CODE,STC_NUMBER  From AssesseeSTCDetail Where delflag = 0 And Id in ( Select AssesseeSTCDetailID From AssesseeForFyear Where delflag = 0 and Fyear = " & Fyear & " ) ")
                tableList.Add("AssesseeSTCDetail")
                select_query.Add("Select AssesseeSTCDetailID ,ID From AssesseeForFyear Where delflag = 0 and Fyear = " & Fyear)
                tableList.Add("AssesseeForFyear")
                cmd.CommandType = CommandType.Text
                ' select_query and tableList are parallel: the name at index i labels the result
                ' of the statement at index i.
                ds_export = con.GetDataSet(cmd, select_query, tableList)


            End If
        Catch ex As Exception
        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return ds_export
    End Function

    ''' <summary>
    ''' Same premise table as GetPremises, plus the SettingMaster row for Fyear and the AllHeads tree
    ''' of GetAllHeads. SettingMaster is filtered by year only, with no delflag test.
    ''' </summary>
    Public Function GetGlobalInitData(ByVal Fyear As Integer) As DataSet
        Dim con As New ConClass(mdl_dbname), cmd As OleDbCommand
        Dim ds_export As New DataSet, select_query As New ArrayList, tableList As New ArrayList

        Try

            If con.Open Then
                cmd = New OleDbCommand
                select_query.Add("Select ID , PREMISES_CODE,STC_NUMBER  From AssesseeSTCDetail Where delflag = 0 And Id in ( Select AssesseeSTCDetailID From AssesseeForFyear Where delflag = 0 and Fyear = " & Fyear & " ) ")
                tableList.Add("AssesseeSTCDetail")
                'changed on 14/02/2013 for Data entry type
                select_query.Add("Select id , DataEntryType From SettingMaster Where FYear= " & Fyear)
                tableList.Add("SettingMaster")
                cmd.CommandType = CommandType.Text
                ' The premise table and the SettingMaster rows are read first, then GetAllHeads
                ' opens its own ConClass while this one is still open. Its table and relation are
                ' merged in.
                ds_export = con.GetDataSet(cmd, select_query, tableList)
                ds_export.Merge(GetAllHeads)


            End If
        Catch ex As Exception
        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return ds_export
    End Function


    ''' <summary>
    ''' Lists every live year row of every live premise across all years. A premise therefore
    ''' appears once per year, carrying AssesseeForFyearId and Fyear alongside the commission,
    ''' division and range codes. The result table is named AssesseeSTCDetail.
    ''' </summary>
    Public Function GetPremisesList() As DataSet
        Dim con As New ConClass(mdl_dbname), cmd As OleDbCommand
        Dim ds_export As New DataSet, select_query As New ArrayList, tableList As New ArrayList

        Try
            'code updated on 04/04/2013 Commisiion/divi/range code added
            If con.Open Then
                cmd = New OleDbCommand
                ' With the left join, a year row whose detail is missing gets a null delflag. That
                ' row fails the AssesseeSTCDetail.delflag = 0 test and is not returned.
                select_query.Add("Select AssesseeSTCDetail.ID , PREMISES_CODE , STC_NUMBER ,CommissionName ,CommissionCode , DivisionCode , RangeCode , AssesseeForFyear.Id As AssesseeForFyearId ,Fyear  From  AssesseeForFyear left join AssesseeSTCDetail On AssesseeForFyear.AssesseeSTCDetailID = AssesseeSTCDetail.Id Where AssesseeForFyear.delflag = 0 And AssesseeSTCDetail.delflag = 0")

                tableList.Add("AssesseeSTCDetail")
                cmd.CommandType = CommandType.Text
                ds_export = con.GetDataSet(cmd, select_query, tableList)


            End If
        Catch ex As Exception
        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return ds_export
    End Function

    ''' <summary>
    ''' Returns the e-filing login rows linked to detail ID through AssesseeSTCefilingDetails. No
    ''' delflag is tested here.
    ''' </summary>
    Public Function GetDataEfiling(ByVal ID As Integer) As DataSet
        Dim con As New ConClass(mdl_dbname), cmd As OleDbCommand
        Dim ds_export As New DataSet, select_query As New ArrayList, tableList As New ArrayList

        Try

            If con.Open Then
                cmd = New OleDbCommand
                select_query.Add("Select ID ,LoginName ,LoginPassword From EfilingloginDetail Where Id in ( Select EfilingloginDetailId From AssesseeSTCefilingDetails Where AssesseeSTCDetailID = " & ID & ")")
                tableList.Add("EfilingloginDetail")

                cmd.CommandType = CommandType.Text
                ds_export = con.GetDataSet(cmd, select_query, tableList)


            End If
        Catch ex As Exception
        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return ds_export
    End Function

    ''' <summary>
    ''' Returns the full record of one premise in eight named tables: detail, address, mobile,
    ''' telephone, authorised person, e-filing login, applicable services and their exemption
    ''' notifications. Child rows are found through the link tables by detail ID.
    ''' </summary>
    Public Function GetPremiseDetail(ByVal ID As Integer) As DataSet
        Dim con As New ConClass(mdl_dbname), cmd As OleDbCommand
        Dim ds_export As New DataSet, select_query As New ArrayList, tableList As New ArrayList

        Try

            If con.Open Then
                cmd = New OleDbCommand
                select_query.Add("Select ID ,AssesseeID ,LTU_CITY , PREMISES_CODE , Is_LARGE_TAXPAYER , STC_NUMBER , IsInputServiceDistributor,CommissionName,CommissionCode,DivisionCode,RangeCode From AssesseeSTCDetail Where Id = " & ID)
                tableList.Add("AssesseeSTCDetail")
                'code upadated on 28-02-2013 email adedd
                select_query.Add("Select ID ,HouseNo ,Building , Area , City , Pin , StateId , Fax ,email  From Address Where Id in ( Select AddressID From AssesseeSTCAddress Where AssesseeSTCDetailID = " & ID & ")")
                tableList.Add("Address")
                select_query.Add("Select ID ,mobilenumber  From Mobile Where Id in ( Select MobileID From AssesseeSTCMobile Where AssesseeSTCDetailID = " & ID & ")")
                tableList.Add("Mobile")
                select_query.Add("Select ID ,Std , phone  From Telephone Where Id in ( Select TelephoneID From AssesseeSTCTelephone Where AssesseeSTCDetailID = " & ID & ")")
                tableList.Add("Telephone")
                select_query.Add("Select ID ,Name ,Designation From AuthPersonDetail Where Id in ( Select AuthPersonDetailId From AssesseeSTCAuthPerson Where AssesseeSTCDetailID = " & ID & ")")
                tableList.Add("AuthPersonDetail")
                select_query.Add("Select ID ,LoginName ,LoginPassword From EfilingloginDetail Where Id in ( Select EfilingloginDetailId From AssesseeSTCefilingDetails Where AssesseeSTCDetailID = " & ID & ")")
                tableList.Add("EfilingloginDetail")
                ' Services are selected through every AssesseeForFyear row of the premise, across
                ' all years and including soft-deleted ones, because the subquery tests only
                ' AssesseeSTCDetailID.
                select_query.Add("Select ID , ServiceID , AssesseeForFyearID , isServiceProvider , isServiceReceiver , isServiceToBeProvided , isBENEFIT_EXEMPTION_NOTIFICATION , NOTIFICATION_NUMBER , NOTIFICATION_SNO , isPROVISIONALLY_ASSESSED , PA_ORDER_NO  ,IsAbatementClaimed From ApplicableServices Where AssesseeForFyearID in ( Select Id From AssesseeForFyear Where AssesseeSTCDetailID = " & ID & ")")
                tableList.Add("ApplicableServices")
                ' Notifications are reached by two nested subqueries: detail ID to year row IDs,
                ' then year row IDs to service IDs, then service IDs to notifications.
                select_query.Add("Select ID , ApplicableServicesID , NotifcationNo , NotifcationYear  From ExemptionNotificationNo Where ApplicableServicesID in ( Select Id From ApplicableServices Where AssesseeForFyearID in  ( Select Id From AssesseeForFyear Where AssesseeSTCDetailID =  " & ID & "))")
                tableList.Add("ExemptionNotificationNo")

                cmd.CommandType = CommandType.Text
                ds_export = con.GetDataSet(cmd, select_query, tableList)


            End If
        Catch ex As Exception
        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return ds_export
    End Function

    ''' <summary>
    ''' Loads the whole AllHeads table and adds a self-relation from ID to ParentID. The nested flag
    ''' makes the DataSet write child heads inside their parent in XML. The False argument creates
    ''' no constraints, so a ParentID that matches no ID is accepted.
    ''' </summary>
    Public Function GetAllHeads() As DataSet
        Dim con As New ConClass(mdl_dbname), cmd As OleDbCommand
        Dim ds_export As New DataSet, select_query As New ArrayList, tableList As New ArrayList
        Try

            If con.Open Then

                cmd = New OleDbCommand

                select_query.Add("Select * from AllHeads")

                tableList.Add("AllHeads")


                cmd.CommandType = CommandType.Text

                ds_export = con.GetDataSet(cmd, select_query, tableList)


                ' The relation is named "1" and relies on Select * returning columns named ID and
                ' ParentID in the first table.
                Dim objdatat_Parent As New DataRelation("1", ds_export.Tables(0).Columns("ID"), ds_export.Tables(0).Columns("ParentID"), False)
                objdatat_Parent.Nested = True
                ds_export.Relations.Add(objdatat_Parent)

            End If
        Catch ex As Exception
        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return ds_export
    End Function


    ''' <summary>
    ''' Expects alist_Permisses in this order: 0 AssesseeSTCDetail, 1 Address, 2 Telephone, 3
    ''' Mobile, 4 AuthPersonDetail, 5 EfilingloginDetail. The year row and the link rows are not
    ''' touched. Each update must report at least one changed row, or the call fails and rolls back.
    ''' </summary>
    Public Function Update(ByVal alist_Permisses As ArrayList, ByVal alist_ApplicableServices As ArrayList, ByRef webexecption As BrasatiaException.BrasatiaException) As Boolean


        Dim con As New ConClass(mdl_dbname), cmd As OleDb.OleDbCommand
        Dim Address As Address
        Dim ApplicableServices As ApplicableServices
        Dim AuthPersonDetail As AuthPersonDetail
        Dim EfilingloginDetail As EfilingloginDetail
        Dim Out As Boolean = True
        Dim Mobile As Mobile
        Dim AssesseeSTCDetail As AssesseeSTCDetail
        Dim Telephone As Telephone
        Dim alist_Notification As IEnumerator
        Dim ApplicableServicesID As Integer
        Dim EachAppliaceNotification As ExemptionNotificationNo

        Try
            webex = webexecption
            webex.Message = "Failed"

            If con.Open Then

                If con.BeginTransaction Then

                    AssesseeSTCDetail = alist_Permisses(0)

                    ' A fresh command is made before each GetUpdateQuery, since that call fills
                    ' the command it is given.
                    cmd = New OleDb.OleDbCommand

                    If DatabaseSetup.GetUpdateQuery(AssesseeSTCDetail, cmd, "AssesseeSTCDetail") Then
                        If con.ExecuteNonQuery(cmd) > 0 Then
                            Address = alist_Permisses(1)
                            cmd = New OleDb.OleDbCommand
                            If DatabaseSetup.GetUpdateQuery(Address, cmd, "Address") Then
                                If con.ExecuteNonQuery(cmd) > 0 Then
                                    cmd = New OleDb.OleDbCommand
                                    Telephone = alist_Permisses(2)
                                    If DatabaseSetup.GetUpdateQuery(Telephone, cmd, "Telephone") Then
                                        If con.ExecuteNonQuery(cmd) > 0 Then
                                            cmd = New OleDb.OleDbCommand
                                            Mobile = alist_Permisses(3)
                                            If DatabaseSetup.GetUpdateQuery(Mobile, cmd, "Mobile") Then
                                                If con.ExecuteNonQuery(cmd) > 0 Then
                                                    cmd = New OleDb.OleDbCommand
                                                    AuthPersonDetail = alist_Permisses(4)
                                                    If DatabaseSetup.GetUpdateQuery(AuthPersonDetail, cmd, "AuthPersonDetail") Then
                                                        If con.ExecuteNonQuery(cmd) > 0 Then
                                                            cmd = New OleDb.OleDbCommand
                                                            EfilingloginDetail = alist_Permisses(5)
                                                            If DatabaseSetup.GetUpdateQuery(EfilingloginDetail, cmd, "EfilingloginDetail") Then
                                                                If con.ExecuteNonQuery(cmd) > 0 Then

                                                                    For Each ApplicableServices In alist_ApplicableServices
                                                                        ' A service with Id 0 is new and is inserted. Any
                                                                        ' other Id is updated in place.
                                                                        If ApplicableServices.Id = 0 Then
                                                                            ' Unlike Insert, this method does not set
                                                                            ' AssesseeForFyearID on a new service, so the caller
                                                                            ' must supply it on the entity.
                                                                            ApplicableServicesID = InsertTable(ApplicableServices, con, "ApplicableServices")
                                                                            If ApplicableServicesID > 0 Then


                                                                                alist_Notification = ApplicableServices.NOTIFICATION_NUMBERS.GetEnumerator

                                                                                While alist_Notification.MoveNext
                                                                                    EachAppliaceNotification = alist_Notification.Current
                                                                                    EachAppliaceNotification.ApplicableServicesID = ApplicableServicesID
                                                                                    If InsertTable(EachAppliaceNotification, con, "ExemptionNotificationNo") = 0 Then
                                                                                        webex.Message = "Failed"
                                                                                        GoTo last
                                                                                    End If
                                                                                End While

                                                                            Else
                                                                                webex.Message = "Failed"
                                                                                GoTo last
                                                                            End If
                                                                        Else


                                                                            cmd = New OleDb.OleDbCommand
                                                                            If DatabaseSetup.GetUpdateQuery(ApplicableServices, cmd, "ApplicableServices") Then
                                                                                If con.ExecuteNonQuery(cmd) > 0 Then

                                                                                    For Each EachAppliaceNotification In ApplicableServices.NOTIFICATION_NUMBERS
                                                                                        ' The notification Id picks update or insert. For
                                                                                        ' example, service Id 14 with notifications [Id 3,
                                                                                        ' Id 0] updates row 3, then inserts the second with
                                                                                        ' ApplicableServicesID 14.
                                                                                        If EachAppliaceNotification.Id > 0 Then
                                                                                            cmd = New OleDb.OleDbCommand
                                                                                            ' When GetUpdateQuery returns False for a
                                                                                            ' notification, that notification is passed over and
                                                                                            ' the loop goes on without failing.
                                                                                            If DatabaseSetup.GetUpdateQuery(EachAppliaceNotification, cmd, "ExemptionNotificationNo") Then
                                                                                                If con.ExecuteNonQuery(cmd) = 0 Then
                                                                                                    webex.Message = "Failed"
                                                                                                    GoTo last
                                                                                                End If
                                                                                            End If
                                                                                        Else
                                                                                            EachAppliaceNotification.ApplicableServicesID = ApplicableServices.Id
                                                                                            If InsertTable(EachAppliaceNotification, con, "ExemptionNotificationNo") = 0 Then
                                                                                                webex.Message = "Failed"
                                                                                                GoTo last
                                                                                            End If
                                                                                        End If
                                                                                    Next
                                                                                Else
                                                                                    webex.Message = "Failed"
                                                                                    GoTo last
                                                                                End If
                                                                            Else
                                                                                webex.Message = "Failed"
                                                                                GoTo last
                                                                            End If
                                                                        End If
                                                                    Next
                                                                    ' Reached only after every service and notification
                                                                    ' succeeded. Each failure jumps past it to the label
                                                                    ' with Message left as "Failed".
                                                                    webex.Message = "Success"
' The Else branches below mark each failed update of a parent row. If GetUpdateQuery itself
' returns False for the detail or address, there is no Else, and Message keeps the "Failed" set at
' the start.
last:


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
                                Else
                                    webex.Message = "Failed"
                                End If
                            End If
                        Else
                            webex.Message = "Failed"
                        End If
                    End If
                Else
                    webex.Message = "Failed"
                End If
            End If
        Catch ex As Exception
            webex.Message = "Failed"
            webex.DatabaseError = ex.Message
        Finally
            ' The same rule as Insert: commit only on "Success", otherwise roll back and return
            ' False.
            If webex.Message = "Success" Then
                con.Commit()
            Else
                con.RollBack()
                Out = False
            End If
            con.Close()
            con = Nothing
        End Try
        Return Out
    End Function


    ''' <summary>
    ''' Soft-deletes a premise by setting delFlag 1 on all its AssesseeForFyear rows, for every
    ''' year. The detail, address and other child rows stay unchanged. It returns True and commits
    ''' only when at least one year row was updated.
    ''' </summary>
    Public Function DeleteRec(ByVal id As Integer) As Boolean
        Dim Out As Boolean = False

        Dim cmd As System.Data.OleDb.OleDbCommand, con As New ConClass(mdl_dbname)
        Try
            If con.Open Then
                If con.BeginTransaction Then
                    cmd = New OleDb.OleDbCommand
                    cmd.CommandType = CommandType.Text
                    ' After this, CheckPremiseExist, GetPremises and GetPremiseCode no longer see
                    ' the premise for any year, since they require a year row with delflag 0.
                    cmd.CommandText = "update AssesseeForFyear set delFlag = 1 where AssesseeSTCDetailID = " & id

                    If con.ExecuteNonQuery(cmd) > 0 Then
                        Out = True
                    Else
                        Out = False
                    End If
                End If
            End If
        Catch ex As Exception
            Out = False
        Finally
            If Out Then
                con.Commit()
            Else
                con.RollBack()
            End If
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return Out
    End Function

    ''' <summary>
    ''' Hard-deletes one ApplicableServices row and then its notifications in one transaction.
    ''' Success depends only on the service row: an ID that matches nothing returns False and rolls
    ''' back.
    ''' </summary>
    Public Function DeleteServiceRec(ByVal id As Integer, ByRef webexecption As BrasatiaException.BrasatiaException) As Boolean
        Dim Out As Boolean = True, cmd As OleDb.OleDbCommand

        Dim con As New ConClass(mdl_dbname)
        Try
            webex = webexecption
            webex.Message = "Failed"

            If con.Open Then
                If con.BeginTransaction Then
                    cmd = New OleDb.OleDbCommand
                    cmd.CommandType = CommandType.Text
                    cmd.CommandText = "delete From ApplicableServices Where id =" & id
                    If con.ExecuteNonQuery(cmd) > 0 Then

                        webex.Message = "Success"
                        cmd = New OleDb.OleDbCommand
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = "delete From ExemptionNotificationNo Where ApplicableServicesID =" & id

                        ' The row count is ignored, so a service with no notifications still
                        ' commits. An exception here sets "Failed" and rolls back the service
                        ' delete as well.
                        con.ExecuteNonQuery(cmd)
                        cmd = Nothing


                    End If

                End If
            End If
        Catch ex As Exception
            webex.Message = "Failed"
            webex.DatabaseError = ex.Message
        Finally
            If webex.Message = "Success" Then
                con.Commit()
            Else
                con.RollBack()
                Out = False
            End If
            con.Close()
            con = Nothing
        End Try
        Return Out
    End Function

    ''' <summary>
    ''' Returns, for Fyear, the live premises with the year row ID and the input-service-distributor
    ''' flag. It also returns the services attached to that year's live year rows, as ID plus
    ''' AssesseeForFyearID, for the caller to relate.
    ''' </summary>
    Public Function GetPremiseCode(ByVal Fyear As Integer) As DataSet
        Dim con As New ConClass(mdl_dbname), cmd As OleDb.OleDbCommand
        Dim ds_export As New DataSet, select_query As New ArrayList, tableList As New ArrayList

        Try

            If con.Open Then
                cmd = New OleDb.OleDbCommand

                ' The join condition matches on detail ID only. A premise that qualifies for Fyear
                ' therefore yields one row per year row it has in any year. For example, a premise
                ' with year rows 10 and 11 gives two rows with AssesseeForFyearId 10 and 11.
                select_query.Add("Select A.ID ,AssesseeForFyear.Id as AssesseeForFyearId , PREMISES_CODE , STC_NUMBER , IsInputServiceDistributor From AssesseeSTCDetail As A Left Join AssesseeForFyear On A.Id = AssesseeForFyear.AssesseeSTCDetailID Where A.delflag = 0 And A.Id in ( Select AssesseeSTCDetailID From AssesseeForFyear Where AssesseeForFyear.delflag = 0 and Fyear = " & Fyear & " ) ")

                tableList.Add("AssesseeSTCDetail")
                select_query.Add("Select ID , AssesseeForFyearID From ApplicableServices Where AssesseeForFyearID in ( Select Id From AssesseeForFyear Where delflag = 0 And Fyear = " & Fyear & " ) ")
                tableList.Add("ApplicableServices")

                cmd.CommandType = CommandType.Text
                ds_export = con.GetDataSet(cmd, select_query, tableList)


            End If
        Catch ex As Exception

        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return ds_export
    End Function

    ''' <summary>
    ''' Deletes one notification row outside any transaction. It returns False when no row matched
    ''' the ID, the database does not open or the delete throws.
    ''' </summary>
    Public Function DeleteNotification(ByVal Id As Integer) As Boolean
        Dim Out As Boolean = True
        Dim cmd As OleDb.OleDbCommand
        Dim con As New ConClass(mdl_dbname)
        Try
            If con.Open Then
                cmd = New OleDb.OleDbCommand
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "delete From ExemptionNotificationNo Where ID=" & Id
                ' With no transaction begun, the delete takes effect as soon as it runs, and
                ' Finally neither commits nor rolls back.
                If con.ExecuteNonQuery(cmd) = 0 Then
                    Out = False
                End If

            Else
                Out = False
            End If
        Catch ex As Exception
            Out = False
        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return Out
    End Function

    ''' <summary>
    ''' True when a live premise with a live year row for Fyear has STC_NUMBER equal to the trimmed
    ''' PremiseCode. For example, " X1 " is compared as "X1". A failed open or a thrown query
    ''' returns False.
    ''' </summary>
    Public Function CheckPremiseCodeExist(ByVal PremiseCode As String, ByVal Fyear As Integer) As Boolean
        Dim con As New ConClass(mdl_dbname), cmd As OleDb.OleDbCommand, out As Boolean = False
        Try

            If con.Open Then
                cmd = New OleDb.OleDbCommand
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "Select Count(ID) from AssesseeSTCDetail  where Id in (Select AssesseeSTCDetailID From AssesseeForFyear Where delFlag = 0 And Fyear = " & Fyear & ") And delflag =0 and STC_NUMBER = ?"
                ' OleDb binds the ? marker by position, so the "@STC_NUMBER" name plays no part in
                ' matching.
                cmd.Parameters.AddWithValue("@STC_NUMBER", PremiseCode.Trim)
                If con.ExecuteScalar(cmd) > 0 Then
                    out = True
                End If
            End If
        Catch ex As Exception
        Finally
            con.Close()
            con = Nothing
            cmd = Nothing
        End Try
        Return out

    End Function


    ''' <summary>
    ''' Deletes each notification ID in alist_rec inside one transaction and reports only a Boolean.
    ''' webex is a new object here, so its Message and DatabaseError do not reach the caller.
    ''' Message is written only inside the loop, so with an empty list the decision rests on
    ''' whatever a new BrasatiaException holds.
    ''' </summary>
    Public Function DeleteAllNotification(ByVal alist_rec As ArrayList) As Boolean
        Dim cmd As OleDb.OleDbCommand, Out As Boolean = True

        Dim con As New ConClass(mdl_dbname)

        Dim items As IEnumerator = alist_rec.GetEnumerator
        Try
            webex = New BrasatiaException.BrasatiaException
            If con.Open Then
                If con.BeginTransaction Then
                    While items.MoveNext

                        cmd = New OleDb.OleDbCommand
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = "delete From ExemptionNotificationNo Where ID=?"
                        ' The list item is bound as the positional parameter as it stands, with no
                        ' conversion to Integer here.
                        cmd.Parameters.AddWithValue("@ID", items.Current)
                        ' The first ID not found ends the loop and rolls back every pass. For
                        ' example, with IDs [5, 9], if 5 is not found, 9 is not deleted either.
                        If con.ExecuteNonQuery(cmd) = 0 Then
                            webex.Message = "Failed"
                            Exit While
                        Else
                            webex.Message = "Success"
                        End If
                    End While
                End If
            End If
        Catch ex As Exception
            webex.Message = "Failed"
            webex.DatabaseError = ex.Message
        Finally
            If webex.Message = "Success" Then
                con.Commit()
            Else
                con.RollBack()
                Out = False
            End If
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return Out
    End Function

    ''' <summary>
    ''' Returns a reduced premise record for reporting. It has fewer detail columns, plus address,
    ''' mobile, telephone and the premise's services across all its year rows. There are no
    ''' authorised person, login or notification tables.
    ''' </summary>
    Public Function GetPremiseforReport(ByVal ID As Integer) As DataSet
        Dim con As New ConClass(mdl_dbname), cmd As OleDbCommand
        Dim ds_export As New DataSet, select_query As New ArrayList, tableList As New ArrayList

        Try

            If con.Open Then
                cmd = New OleDbCommand
                select_query.Add("Select ID ,AssesseeID , PREMISES_CODE ,  STC_NUMBER  From AssesseeSTCDetail Where Id = " & ID)
                tableList.Add("AssesseeSTCDetail")
                select_query.Add("Select ID ,HouseNo ,Building , Area , City , Pin , StateId , Fax ,email  From Address Where Id in ( Select AddressID From AssesseeSTCAddress Where AssesseeSTCDetailID = " & ID & ")")
                tableList.Add("Address")
                select_query.Add("Select ID ,mobilenumber  From Mobile Where Id in ( Select MobileID From AssesseeSTCMobile Where AssesseeSTCDetailID = " & ID & ")")
                tableList.Add("Mobile")
                select_query.Add("Select ID ,Std , phone  From Telephone Where Id in ( Select TelephoneID From AssesseeSTCTelephone Where AssesseeSTCDetailID = " & ID & ")")
                tableList.Add("Telephone")

                select_query.Add("Select ID , ServiceID , AssesseeForFyearID , isServiceProvider , isServiceReceiver , isServiceToBeProvided , isBENEFIT_EXEMPTION_NOTIFICATION , NOTIFICATION_NUMBER , NOTIFICATION_SNO , isPROVISIONALLY_ASSESSED , PA_ORDER_NO  ,IsAbatementClaimed From ApplicableServices Where AssesseeForFyearID in ( Select Id From AssesseeForFyear Where AssesseeSTCDetailID = " & ID & ")")
                tableList.Add("ApplicableServices")

                cmd.CommandType = CommandType.Text
                ds_export = con.GetDataSet(cmd, select_query, tableList)


            End If
        Catch ex As Exception
        Finally
            con.Close()
            cmd = Nothing
            con = Nothing
        End Try
        Return ds_export
    End Function


    ' IDisposable
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' Follows the standard dispose pattern. No field holds an open resource, because each method
    ''' closes its own ConClass, so disposing only sets the flag and suppresses finalization.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' The disposing branch is empty, so both paths only mark the object as disposed. Nothing
    ''' checks disposedValue, and later calls still work.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

            End If

        End If
        Me.disposedValue = True
    End Sub

End Class
