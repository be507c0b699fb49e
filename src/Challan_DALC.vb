' Reads and writes challan records (tax, cess, payment and extra-expense amounts) in a per-company
' Access database through ConClass and DatabaseSetup. A challan is a Challan row plus
' Challan_PaymentDetail, Challan_TaxDetail and any Challan_OtherExpense rows linked by ChallanId.
' Insert writes the parent first and copies its new ID into the children, Update rewrites them,
' and DeleteChallan removes all four. Every public method opens its own ConClass on the file named
' in the constructor and closes it in Finally. Write methods run in one transaction and commit or
' roll back solely on the Message of the shared webex object, which InsertTable also sets.
Imports Entity
Public Class Challan_DALC
    Implements IDisposable
    ''' <summary>
    ''' Holds the error object passed to the most recent write method. InsertTable reads and writes
    ''' this field, so Update and both Insert overloads assign it before any InsertTable call.
    ''' </summary>
    Dim webex As BrasatiaException.BrasatiaException
    ''' <summary>
    ''' File name built once in the constructor. Every method passes it to a new ConClass, so all
    ''' calls on one instance work on the same company database.
    ''' </summary>
    Dim mdl_dbname As String
    Public Sub New(ByVal CompID As Integer)
        ' The file name is DBComp followed by the company number and ".mdb", for example CompID 7
        ' gives DBComp & "7.mdb", opened under DBPath as user "admin". The next line rebuilds the
        ' same name so that later ConClass instances match it.
        ConClass.CreateAccessConnection(DatabaseSetup.DBPath, "admin", DatabaseSetup.DBCompPwd, DatabaseSetup.DBComp & CompID & ".mdb")
        mdl_dbname = DatabaseSetup.DBComp & CompID & ".mdb"
    End Sub
    ''' <summary>
    ''' Loads two tables into one DataSet: the year's ApplicableServices rows and the BankMaster
    ''' rows whose delflag is 0. If the connection does not open or anything throws, the new empty
    ''' DataSet is returned instead.
    ''' </summary>
    Public Function GetDataChallanMas(ByVal AssesseeForFyearID As Integer) As DataSet
        Dim con As New ConClass(mdl_dbname)
        Dim ds As New DataSet
        Dim alQuery As New ArrayList
        Dim alTable As New ArrayList
        Dim Command As OleDb.OleDbCommand
        Try
            If con.Open Then
                Command = New OleDb.OleDbCommand
                ' Each query is followed by its table name, so alQuery and alTable stay in step
                ' with one name per query in the same order when GetDataSet receives them.
                alQuery.Add("Select ID , ServiceID , isServiceProvider , isServiceReceiver    From ApplicableServices Where  AssesseeForFyearID = " & AssesseeForFyearID)
                alTable.Add("ApplicableServices")
                alQuery.Add("Select Id , BsrCode From BankMaster Where delflag = 0")
                alTable.Add("BankMaster")
                ds = con.GetDataSet(Command, alQuery, alTable)
            End If


        Catch ex As Exception

        Finally
            ' Close runs whether or not Open succeeded.
            con.Close()
            Command = Nothing
            con = Nothing
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Rewrites each ChallanDetail with update commands from GetUpdateQuery. A challan passes only
    ''' when its Challan, PaymentDetail and TaxDetail updates each affect at least one row. Other
    ''' expenses with ID 0 are inserted and the rest are updated. The first failure stops the loop
    ''' and Finally rolls back the whole list, so the batch is all or nothing. Returns False
    ''' whenever it rolls back.
    ''' </summary>
    Public Function Update(ByVal alist_Challan As ArrayList, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim con As New ConClass(mdl_dbname)
        Dim blnsuccess As Boolean = True
        Try
            webex = Webexeption
            ' Starting at "Failed" means that if Open or BeginTransaction returns False, Finally
            ' rolls back and the method returns False.
            webex.Message = "Failed"
            If con.Open Then
                If con.BeginTransaction = True Then
                    For Each ChallanDetail As ChallanDetail In alist_Challan

                        Dim cmdChallan As New OleDb.OleDbCommand
                        If DatabaseSetup.GetUpdateQuery(ChallanDetail.Challan, cmdChallan, "Challan") Then
                            If con.ExecuteNonQuery(cmdChallan) > 0 Then
                                cmdChallan = New OleDb.OleDbCommand
                                If DatabaseSetup.GetUpdateQuery(ChallanDetail.PaymentDetail, cmdChallan, "Challan_PaymentDetail") Then
                                    If con.ExecuteNonQuery(cmdChallan) > 0 Then
                                        cmdChallan = New OleDb.OleDbCommand
                                        If DatabaseSetup.GetUpdateQuery(ChallanDetail.TaxDetail, cmdChallan, "Challan_TaxDetail") Then
                                            If con.ExecuteNonQuery(cmdChallan) > 0 Then
                                                ' Success is set before the other expenses are
                                                ' written. Any later failure, in this challan's
                                                ' expenses or in a following challan, sets it back
                                                ' to Failed.
                                                webex.Message = "Success"
                                                For Each Ch_OtherExpense As Challan_OtherExpense In ChallanDetail.OtherExpense
                                                    ' An ID of 0 marks an expense not yet stored.
                                                    ' InsertTable returns 0 when the insert fails in any
                                                    ' way.
                                                    If Ch_OtherExpense.ID = 0 Then
                                                        If InsertTable(Ch_OtherExpense, con, "Challan_OtherExpense") = 0 Then
                                                            webex.Message = "Failed"
                                                        End If
                                                    Else
                                                        cmdChallan = New OleDb.OleDbCommand
                                                        If DatabaseSetup.GetUpdateQuery(Ch_OtherExpense, cmdChallan, "Challan_OtherExpense") Then
                                                            If con.ExecuteNonQuery(cmdChallan) = 0 Then
                                                                webex.Message = "Failed"
                                                            End If
                                                        Else
                                                            webex.Message = "Failed"
                                                        End If
                                                    End If
                                                    ' This Exit For leaves only the expense loop. The
                                                    ' check after the loop carries the failure out to
                                                    ' the challan loop, so no further challans are
                                                    ' processed.
                                                    If webex.Message = "Failed" Then
                                                        Exit For
                                                    End If
                                                Next
                                                If webex.Message = "Failed" Then
                                                    Exit For
                                                End If
                                            Else
                                                webex.Message = "Failed"
                                                Exit For
                                            End If
                                        Else
                                            webex.Message = "Failed"
                                            Exit For
                                        End If

                                    Else
                                        webex.Message = "Failed"
                                        Exit For
                                    End If

                                Else
                                    webex.Message = "Failed"
                                    Exit For
                                End If
                            Else
                                webex.Message = "Failed"
                                Exit For
                            End If

                        Else
                            webex.Message = "Failed"
                            Exit For
                        End If


                    Next

                End If
            End If
        Catch ex As Exception
            ' DatabaseError receives the full exception text, and Finally then rolls back.
            webex.Message = "Failed"
            webex.DatabaseError = ex.ToString
        Finally
            ' Commit depends only on Message, which an empty list leaves at "Failed".
            If webex.Message = "Success" Then
                con.Commit()
            Else
                con.RollBack()
                blnsuccess = False
            End If
            con.Close()
            con = Nothing
        End Try
        Return blnsuccess
    End Function
    ''' <summary>
    ''' Inserts each ChallanDetail, beginning with the Challan row. The ID it returns becomes the
    ''' ChallanId of the payment detail, the tax detail and each other expense, so the parent must
    ''' be inserted first. Expenses with a nonzero ID are neither inserted nor updated. The batch
    ''' follows the same all-or-nothing rule as Update.
    ''' </summary>
    Public Function Insert(ByVal alist_Challan As ArrayList, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim con As New ConClass(mdl_dbname)
        Dim blnsuccess As Boolean = True
        Dim lngChallanId As Integer
        Try
            webex = Webexeption
            webex.Message = "Failed"
            If con.Open Then
                If con.BeginTransaction = True Then
                    For Each ChallanDetail As ChallanDetail In alist_Challan
                        ' InsertTable returns 0 on any failure, so a positive value doubles as the
                        ' success test and as the new parent key.
                        lngChallanId = InsertTable(ChallanDetail.Challan, con, "Challan")
                        If lngChallanId > 0 Then

                            ' The parent key is copied into the child entity before the child is
                            ' inserted.
                            ChallanDetail.PaymentDetail.ChallanId = lngChallanId
                            If InsertTable(ChallanDetail.PaymentDetail, con, "Challan_PaymentDetail") > 0 Then

                                ChallanDetail.TaxDetail.ChallanId = lngChallanId
                                If InsertTable(ChallanDetail.TaxDetail, con, "Challan_TaxDetail") > 0 Then
                                    webex.Message = "Success"
                                    For Each Ch_OtherExpense As Challan_OtherExpense In ChallanDetail.OtherExpense
                                        Ch_OtherExpense.ChallanId = lngChallanId
                                        ' An expense with a nonzero ID is not written, although
                                        ' the line above has already changed its ChallanId in
                                        ' memory.
                                        If Ch_OtherExpense.ID = 0 Then
                                            If InsertTable(Ch_OtherExpense, con, "Challan_OtherExpense") = 0 Then
                                                webex.Message = "Failed"
                                            End If
                                        End If
                                        If webex.Message = "Failed" Then
                                            Exit For
                                        End If
                                    Next
                                    If webex.Message = "Failed" Then
                                        Exit For
                                    End If
                                Else
                                    webex.Message = "Failed"
                                    Exit For
                                End If
                            Else
                                webex.Message = "Failed"
                                Exit For
                            End If
                        Else
                            webex.Message = "Failed"
                            Exit For
                        End If

                    Next

                End If
            End If
        Catch ex As Exception
            webex.Message = "Failed"
            webex.DatabaseError = ex.ToString
        Finally
            ' Commit depends only on Message, which an empty list leaves at "Failed".
            If webex.Message = "Success" Then
                con.Commit()
            Else
                con.RollBack()
                blnsuccess = False
            End If
            con.Close()
            con = Nothing
        End Try
        Return blnsuccess
    End Function
    ''' <summary>
    ''' Builds an INSERT with GetInsertQuery, runs it on the caller's connection and then asks
    ''' GetNewInsertedID for the new key. It returns that key, or 0 when the query cannot be built,
    ''' no row is affected or the key read back is 0. Only that last case writes to webex, so
    ''' callers set Failed themselves in the other cases.
    ''' </summary>
    Private Function InsertTable(ByVal objEntity As Entity_BaseClass, ByRef con As ConClass, ByVal TableName As String) As Integer
        Dim command As New OleDb.OleDbCommand
        Dim lngInsertId As Integer = 0
        If DatabaseSetup.GetInsertQuery(objEntity, command, TableName) Then
            If con.ExecuteNonQuery(command) > 0 Then
                lngInsertId = DatabaseSetup.GetNewInsertedID(con, TableName)
                If lngInsertId = 0 Then
                    webex.DatabaseError = "Invalid Inserted ID of " & TableName
                    webex.Message = "Failed"
                End If

            End If

        End If
        command = Nothing
        Return lngInsertId
    End Function
    ''' <summary>
    ''' Turns a comma-separated period list into an IN list by parsing each part as an integer with
    ''' invariant culture and formatting it again. For example, " 3, 4 ,5" becomes "3,4,5". An empty
    ''' part, as in "" or "3,,4", makes Integer.Parse throw FormatException, which each caller's
    ''' Catch block handles.
    ''' </summary>
    Private Shared Function ToIdList(ByVal Period As String) As String
        Dim parts As String() = Period.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            parts(i) = Integer.Parse(parts(i).Trim(), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' Deletes the Challan row with this ID, then its rows in the three detail tables, all in one
    ''' transaction. Only the parent delete's row count decides the outcome. Unlike the other write
    ''' methods, DatabaseError receives only ex.Message. Returns False whenever it rolls back.
    ''' </summary>
    Public Function DeleteChallan(ByVal ChallanId As Integer, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim blnsuccess As Boolean = True
        Dim con As New ConClass(mdl_dbname)
        Try
            webex = Webexeption
            webex.Message = "Failed"
            If con.Open Then
                If con.BeginTransaction Then
                    Dim Command As New OleDb.OleDbCommand
                    Command.CommandType = CommandType.Text
                    Command.CommandText = "delete From Challan Where id =" & ChallanId
                    ' If no Challan row has this ID, Message stays "Failed" and the delete rolls
                    ' back.
                    If con.ExecuteNonQuery(Command) > 0 Then
                        ' The child deletes' row counts are ignored, so a challan without detail
                        ' rows still commits. An exception from any child delete goes to Catch and
                        ' rolls back the parent delete as well.
                        webex.Message = "Success"
                        Command = New OleDb.OleDbCommand
                        Command.CommandType = CommandType.Text
                        Command.CommandText = "delete From Challan_PaymentDetail Where ChallanId =" & ChallanId
                        con.ExecuteNonQuery(Command)
                        Command = New OleDb.OleDbCommand
                        Command.CommandType = CommandType.Text
                        Command.CommandText = "delete From Challan_TaxDetail Where ChallanId =" & ChallanId
                        con.ExecuteNonQuery(Command)
                        Command = New OleDb.OleDbCommand
                        Command.CommandType = CommandType.Text
                        Command.CommandText = "delete From Challan_OtherExpense Where ChallanId =" & ChallanId
                        con.ExecuteNonQuery(Command)
                        Command = Nothing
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
                blnsuccess = False
            End If
            con.Close()
            con = Nothing
        End Try
        Return blnsuccess
    End Function
    ''' <summary>
    ''' Returns three tables. "Challan" holds joined rows for challans with delFlag 0 whose
    ''' ApplicableServices row belongs to the year and whose Month_QrtId equals MonthQrtId. The left
    ''' joins keep challans that lack a bank, service, payment or tax row, with nulls in those
    ''' columns. "Challan_OtherExpense" holds every expense row in the database, unfiltered.
    ''' "FullChallanDetail" repeats the join for all months of the year and adds Month_QrtId.
    ''' </summary>
    Public Function GetDataChallanList(ByVal AssesseeForFyearID As Integer, ByVal MonthQrtId As Integer) As DataSet
        Dim con As New ConClass(mdl_dbname)
        Dim ds As New DataSet
        Dim alQuery As New ArrayList
        Dim alTable As New ArrayList
        Dim Command As OleDb.OleDbCommand
        Try
            If con.Open Then
                Command = New OleDb.OleDbCommand
                alQuery.Add("SELECT Challan.Id  As ChallanId, Challan.ApplicableServicesID , Challan.ServiceType , Challan.Challan_No , BsrCode , Challan.challan_date , Challan_PaymentDetail.Id  As PaymentDetailID ,cheque_No ,Cheque_Date , DrawnOn ,  ApplicableServices.ServiceID , ServiceTax , Edu_Cess , Higher_Edu_Cess , ServiceTax_Interest , Cess_Interest , Challan_PayModeId , Challan_TaxDetail.Id as TaxDetailId FROM (((Challan Left Join BankMaster On Challan.BSRCodeId = BankMaster.Id )  Left Join ApplicableServices On Challan.ApplicableServicesID = ApplicableServices.ID )LEFT JOIN Challan_PaymentDetail ON Challan.Id = Challan_PaymentDetail.ChallanId) LEFT JOIN Challan_TaxDetail ON Challan.Id = Challan_TaxDetail.ChallanId WHERE Challan.delFlag = 0 And  Challan.ApplicableServicesID In (Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And Challan.Month_QrtId = " & MonthQrtId)
                alTable.Add("Challan")
                alQuery.Add("Select Id, Other_Amt ,AllHeadID ,ChallanId ,Remarks From Challan_OtherExpense")
                alTable.Add("Challan_OtherExpense")
                alQuery.Add("SELECT Challan.Id  As ChallanId, Challan.ApplicableServicesID , Challan.ServiceType , Challan.Challan_No ,Month_QrtId, BsrCode , Challan.challan_date , Challan_PaymentDetail.Id  As PaymentDetailID ,cheque_No ,Cheque_Date , DrawnOn ,  ApplicableServices.ServiceID , ServiceTax , Edu_Cess , Higher_Edu_Cess , ServiceTax_Interest , Cess_Interest , Challan_PayModeId , Challan_TaxDetail.Id as TaxDetailId FROM (((Challan Left Join BankMaster On Challan.BSRCodeId = BankMaster.Id )  Left Join ApplicableServices On Challan.ApplicableServicesID = ApplicableServices.ID )LEFT JOIN Challan_PaymentDetail ON Challan.Id = Challan_PaymentDetail.ChallanId) LEFT JOIN Challan_TaxDetail ON Challan.Id = Challan_TaxDetail.ChallanId WHERE Challan.delFlag = 0 And  Challan.ApplicableServicesID In (Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & " )")
                alTable.Add("FullChallanDetail")
                ds = con.GetDataSet(Command, alQuery, alTable)
            End If


        Catch ex As Exception

        Finally
            con.Close()
            Command = Nothing
            con = Nothing
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Collects report data for one challan and one premise in five tables: the joined challan row,
    ''' its expenses, the AssesseeSTCDetail row whose ID is Premiseid, and the addresses and
    ''' telephones linked to that premise through AssesseeSTCAddress and AssesseeSTCTelephone. The
    ''' challan query has no delFlag filter.
    ''' </summary>
    Public Function Challan_GetChallanReportData(ByVal ChallanId As Integer, ByVal Premiseid As Integer) As DataSet
        Dim con As New ConClass(mdl_dbname)
        Dim ds As New DataSet
        Dim alQuery As New ArrayList
        Dim alTable As New ArrayList
        Dim Command As OleDb.OleDbCommand
        Try
            If con.Open Then
                Command = New OleDb.OleDbCommand
                alQuery.Add("Select Month_QrtId , ServiceID ,ServiceTax ,Edu_Cess,Higher_Edu_Cess,ServiceTax_Interest,Cess_Interest,cheque_No,DrawnOn,Cheque_Date,Challan_PayModeId  From (((Challan  Left Join Challan_PaymentDetail On Challan.Id = Challan_PaymentDetail.ChallanId ) Left Join Challan_TaxDetail On Challan.Id =  Challan_TaxDetail.ChallanId ) Left Join ApplicableServices On Challan.ApplicableServicesID = ApplicableServices.Id ) Where Challan.Id = " & ChallanId)
                alTable.Add("Challan")
                alQuery.Add("Select Id, Other_Amt ,AllHeadID ,Remarks From Challan_OtherExpense Where ChallanId = " & ChallanId)
                alTable.Add("Challan_OtherExpense")
                alQuery.Add("Select ID , AssesseeID ,CommissionName,STC_NUMBER,CommissionCode,DivisionCode,RangeCode From AssesseeSTCDetail where ID=" & Premiseid & "")
                alTable.Add("AssesseeSTCDetail")
                alQuery.Add("Select ID,HouseNo,Building,Area,City,Pin,StateId From Address Where Id in ( Select AddressID From AssesseeSTCAddress Where AssesseeSTCDetailID = " & Premiseid & ")")
                alTable.Add("Address")
                alQuery.Add("Select ID, std , phone From Telephone  Where Id in (Select TelephoneID From AssesseeSTCTelephone Where AssesseeSTCDetailID = " & Premiseid & ")")
                alTable.Add("Telephone")
                ds = con.GetDataSet(Command, alQuery, alTable)
            End If


        Catch ex As Exception

        Finally
            con.Close()
            Command = Nothing
            con = Nothing
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Counts challans for the year's services whose Month_QrtId is in the Period list and whose
    ''' RevisedID and RevisedSr match. Unlike GetMaxRevised_SR, it applies no delFlag or IsLatest
    ''' filter. Errors and a failed open both return 0, the same as no match.
    ''' </summary>
    Public Function CheckRecordExist(ByVal AssesseeForFyearID As Integer, ByVal RevisedID As Integer, ByVal RevisedSr As Integer, ByVal Period As String) As Integer
        Dim con As New ConClass(mdl_dbname)
        Dim Command As OleDb.OleDbCommand
        Dim RecordCnt As Integer = 0
        Try
            If con.Open Then
                Command = New OleDb.OleDbCommand
                Command.CommandType = CommandType.Text
                Command.CommandText = "Select count(ID) From Challan Where ApplicableServicesID in ( Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And Month_QrtId in (" & ToIdList(Period) & ") And RevisedID = " & RevisedID & " And RevisedSr = " & RevisedSr
                ' COUNT always yields one row, so CInt receives a number here.
                RecordCnt = CInt(con.ExecuteScalar(Command))
            End If


        Catch ex As Exception
        Finally
            con.Close()
            Command = Nothing
            con = Nothing
        End Try
        Return RecordCnt
    End Function
    ''' <summary>
    ''' Finds the highest RevisedSr among challans with delFlag 0 and IsLatest 1 for the year's
    ''' services and the Period months.
    ''' </summary>
    Public Function GetMaxRevised_SR(ByVal AssesseeForFyearID As Integer, ByVal Period As String) As Integer
        Dim con As New ConClass(mdl_dbname)
        Dim lngRevisedSr As Integer = 0
        Dim Command As OleDb.OleDbCommand
        Try
            If con.Open Then
                Command = New OleDb.OleDbCommand
                Command.CommandType = CommandType.Text
                Command.CommandText = "Select MAX(RevisedSr)From Challan Where delFlag = 0 And  ApplicableServicesID in (Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And Month_QrtId in ( " & ToIdList(Period) & ") And IsLatest = 1"
                ' When no rows match, MAX yields NULL. CInt of DBNull throws InvalidCastException,
                ' and Catch sets 0, so "no rows" and "highest is 0" both return 0.
                lngRevisedSr = CInt(con.ExecuteScalar(Command))
            End If
        Catch ex As Exception
            lngRevisedSr = 0
        Finally
            con.Close()
            Command = Nothing
            con = Nothing
        End Try
        Return lngRevisedSr
    End Function
    ''' <summary>
    ''' Works like GetDataChallanList but is filtered by RevisedID, RevisedSr and the Period list.
    ''' "Challan" and "FullChallanDetail" use the same filter with slightly different columns;
    ''' "Challan" adds BSRCodeId and lists Month_QrtId first. "Challan_OtherExpense" returns expense
    ''' rows together with their challan's Month_QrtId.
    ''' </summary>
    Public Function GetDataChallan(ByVal AssesseeForFyearID As Integer, ByVal RevisedID As Integer, ByVal RevisedSr As Integer, ByVal Period As String) As DataSet
        Dim con As New ConClass(mdl_dbname)
        Dim ds As New DataSet
        Dim alQuery As New ArrayList
        Dim alTable As New ArrayList
        Dim Command As OleDb.OleDbCommand
        Try
            If con.Open Then
                Command = New OleDb.OleDbCommand
                alQuery.Add("SELECT Challan.Month_QrtId , Challan.BSRCodeId, Challan.Id  As ChallanId, Challan.ApplicableServicesID , Challan.ServiceType , Challan.Challan_No , BsrCode , Challan.challan_date , Challan_PaymentDetail.Id  As PaymentDetailID ,cheque_No ,Cheque_Date , DrawnOn ,  ApplicableServices.ServiceID , ServiceTax , Edu_Cess , Higher_Edu_Cess , ServiceTax_Interest , Cess_Interest , Challan_PayModeId , Challan_TaxDetail.Id as TaxDetailId FROM (((Challan Left Join BankMaster On Challan.BSRCodeId = BankMaster.Id )  Left Join ApplicableServices On Challan.ApplicableServicesID = ApplicableServices.ID )LEFT JOIN Challan_PaymentDetail ON Challan.Id = Challan_PaymentDetail.ChallanId) LEFT JOIN Challan_TaxDetail ON Challan.Id = Challan_TaxDetail.ChallanId WHERE Challan.delFlag = 0 And  Challan.ApplicableServicesID In (Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And Challan.RevisedId = " & RevisedID & " And Challan.RevisedSr = " & RevisedSr & " And  Challan.Month_QrtId in ( " & ToIdList(Period) & ")")
                alTable.Add("Challan")
                alQuery.Add("Select Challan_OtherExpense.Id, Other_Amt ,AllHeadID ,ChallanId ,Remarks , Month_QrtId  From Challan Left Join Challan_OtherExpense On Challan.ID = Challan_OtherExpense.ChallanId Where ChallanId in (Select Id From Challan WHERE Challan.delFlag = 0 And  Challan.ApplicableServicesID In (Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And Challan.Month_QrtId in ( " & ToIdList(Period) & " ) and Challan.RevisedId = " & RevisedID & " And  Challan.RevisedSr =  " & RevisedSr & ")")
                alTable.Add("Challan_OtherExpense")
                alQuery.Add("SELECT Challan.Id  As ChallanId, Challan.ApplicableServicesID , Challan.ServiceType , Challan.Challan_No ,Month_QrtId, BsrCode , Challan.challan_date , Challan_PaymentDetail.Id  As PaymentDetailID ,cheque_No ,Cheque_Date , DrawnOn ,  ApplicableServices.ServiceID , ServiceTax , Edu_Cess , Higher_Edu_Cess , ServiceTax_Interest , Cess_Interest , Challan_PayModeId , Challan_TaxDetail.Id as TaxDetailId FROM (((Challan Left Join BankMaster On Challan.BSRCodeId = BankMaster.Id )  Left Join ApplicableServices On Challan.ApplicableServicesID = ApplicableServices.ID )LEFT JOIN Challan_PaymentDetail ON Challan.Id = Challan_PaymentDetail.ChallanId) LEFT JOIN Challan_TaxDetail ON Challan.Id = Challan_TaxDetail.ChallanId WHERE Challan.delFlag = 0 And  Challan.ApplicableServicesID In (Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And Challan.RevisedId = " & RevisedID & " And Challan.RevisedSr = " & RevisedSr & " And  Challan.Month_QrtId in ( " & ToIdList(Period) & ")")
                alTable.Add("FullChallanDetail")
                ds = con.GetDataSet(Command, alQuery, alTable)
            End If


        Catch ex As Exception

        Finally
            con.Close()
            Command = Nothing
            con = Nothing
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Runs the same per-challan inserts as the other Insert. Then, if RevisedID is at least 0 and
    ''' every insert succeeded, it sets IsLatest to 0 on each challan with delFlag 0 that matches
    ''' the year, RevisedID, RevisedSr and Period months. That query runs after the inserts, so rows
    ''' just inserted are included if they carry those values. Everything uses one connection and
    ''' commits once in Finally.
    ''' </summary>
    Public Function Insert(ByVal AssesseeForFyearID As Integer, ByVal RevisedID As Integer, ByVal RevisedSr As Integer, ByVal Period As String, ByVal alist_Challan As ArrayList, ByRef Webexeption As BrasatiaException.BrasatiaException) As Boolean
        Dim con As New ConClass(mdl_dbname)
        Dim blnsuccess As Boolean = True
        Dim alQuery As New ArrayList
        Dim alTable As New ArrayList
        ' Collects the matching challan IDs as a comma-separated list for the UPDATE's IN clause.
        Dim LatestChallanID As String = ""
        Dim lngChallanId As Integer
        Try
            webex = Webexeption
            webex.Message = "Failed"
            If con.Open Then
                If con.BeginTransaction = True Then
                    For Each ChallanDetail As ChallanDetail In alist_Challan
                        lngChallanId = InsertTable(ChallanDetail.Challan, con, "Challan")
                        If lngChallanId > 0 Then

                            ChallanDetail.PaymentDetail.ChallanId = lngChallanId
                            If InsertTable(ChallanDetail.PaymentDetail, con, "Challan_PaymentDetail") > 0 Then

                                ChallanDetail.TaxDetail.ChallanId = lngChallanId
                                If InsertTable(ChallanDetail.TaxDetail, con, "Challan_TaxDetail") > 0 Then
                                    webex.Message = "Success"
                                    For Each Ch_OtherExpense As Challan_OtherExpense In ChallanDetail.OtherExpense
                                        Ch_OtherExpense.ChallanId = lngChallanId
                                        If Ch_OtherExpense.ID = 0 Then
                                            If InsertTable(Ch_OtherExpense, con, "Challan_OtherExpense") = 0 Then
                                                webex.Message = "Failed"
                                            End If
                                        End If
                                        If webex.Message = "Failed" Then
                                            Exit For
                                        End If
                                    Next
                                    If webex.Message = "Failed" Then
                                        Exit For
                                    End If
                                Else
                                    webex.Message = "Failed"
                                    Exit For
                                End If
                            Else
                                webex.Message = "Failed"
                                Exit For
                            End If
                        Else
                            webex.Message = "Failed"
                            Exit For
                        End If

                    Next

                End If
            End If

            ' A RevisedID below 0 skips the IsLatest step, so the inserts alone decide the commit.
            If RevisedID >= 0 Then
                If webex.Message = "Success" Then
                    Dim lngLatest As Integer = 0
                    Dim cmdLatestChallan = New OleDb.OleDbCommand
                    Dim dsLatestChallan As DataSet
                    ' The lists are still empty here, so this query and its table name are the
                    ' only pair GetDataSet receives.
                    alQuery.Add("Select Id From Challan Where delFlag = 0 And  ApplicableServicesID in (Select Id From ApplicableServices Where AssesseeForFyearID = " & AssesseeForFyearID & ") And RevisedId = " & RevisedID & " And RevisedSr = " & RevisedSr & " And  Month_QrtId in ( " & ToIdList(Period) & ")")
                    alTable.Add("Challan")
                    cmdLatestChallan.CommandType = CommandType.Text
                    dsLatestChallan = con.GetDataSet(cmdLatestChallan, alQuery, alTable)
                    If Not dsLatestChallan Is Nothing Then
                        If Not dsLatestChallan.Tables("Challan") Is Nothing Then
                            ' For example, rows with Id 10, 11 and 12 give "10,11,12"; only the
                            ' last row is added without a trailing comma.
                            For i As Integer = 0 To dsLatestChallan.Tables("Challan").Rows.Count - 1
                                If i = dsLatestChallan.Tables("Challan").Rows.Count - 1 Then
                                    LatestChallanID = LatestChallanID & dsLatestChallan.Tables("Challan").Rows(i).Item("Id")
                                Else

                                    LatestChallanID = LatestChallanID & dsLatestChallan.Tables("Challan").Rows(i).Item("Id") & ","

                                End If
                            Next
                            ' With no matching rows there is no update, Message stays "Success"
                            ' and the inserts commit.
                            If dsLatestChallan.Tables("Challan").Rows.Count > 0 Then
                                cmdLatestChallan = New OleDb.OleDbCommand
                                cmdLatestChallan.CommandType = CommandType.Text
                                cmdLatestChallan.CommandText = "Update Challan Set IsLatest = @IsLatest Where ID in (" & LatestChallanID & ")"
                                ' OleDb binds parameters in text commands by position, so the name
                                ' @IsLatest is only a label. The value bound is lngLatest, which
                                ' is 0.
                                cmdLatestChallan.Parameters.Add(DatabaseSetup.AddParameter("@IsLatest", lngLatest, OleDb.OleDbType.Integer))
                                ' If the update touches no rows, the whole batch rolls back,
                                ' including the inserts.
                                If con.ExecuteNonQuery(cmdLatestChallan) = 0 Then
                                    webex.Message = "Failed"
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            webex.Message = "Failed"
            webex.DatabaseError = ex.ToString
        Finally
            ' Commit depends only on Message. It is "Success" only if every challan passed; an
            ' empty list leaves it at "Failed".
            If webex.Message = "Success" Then
                con.Commit()
            Else
                con.RollBack()
                blnsuccess = False
            End If
            con.Close()
            con = Nothing
        End Try
        Return blnsuccess
    End Function

#Region "IDisposable Support"
    ''' <summary>
    ''' Set on the first Dispose. No other cleanup follows, because each method opens and closes its
    ''' own connection.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Neither branch releases anything, whether disposing is True or False; only the flag
        ' changes.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' The class defines no Finalize override, so this call has no finalizer of its own to
        ' skip.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
