Option Strict Off
Option Explicit On

Imports System.Web.Script.Serialization
Imports System.IO
Imports ADODB

''' <summary>
''' Every public method follows one sequence. It passes the user and organisation IDs to
''' GetDatabaseDetails, opens uDBase only if it is not already set, builds a fresh stored-procedure
''' Command, and then does one of two things. The read methods map every recordset row into a list.
''' The Save and Update methods deserialize a JSON body into parameters and read back a single
''' identifier. Read methods log and rethrow failures; Save and Update methods turn them into an
''' SQLResult. Option Strict Off lets the Object values from recordset fields be assigned to typed
''' properties through implicit conversion.
''' </summary>
Public Class Lordedor
    Implements ILordedor

    ''' <summary>
    ''' Returns one Worx24Client for each row that API_GetClient produces for the search text. A
    ''' search with no matches gives an empty list, not Nothing. Null columns become 0 for ClientID
    ''' and an empty string for the text fields, so callers never receive DBNull.
    ''' </summary>
    Public Function GetClient(sUserID As String, sOrganisationID As String, sSearchString As String) As List(Of Worx24Client) Implements ILordedor.GetClient

        Dim rsTemp As Recordset
        Dim ClientList As New List(Of Worx24Client)   'our return value

        Try

            ' DS and U start empty and are passed first to GetDatabaseDetails and then to
            ' OpenConnection, so OpenConnection works with whatever values GetDatabaseDetails
            ' leaves in them.
            Dim DS As String = ""
            Dim U As String = ""
            GetDatabaseDetails(DS, U, sUserID, sOrganisationID)

            ' An existing uDBase is reused rather than reopened. The Finally block calls
            ' CloseConnection whenever bConnection is True, whether the method returns normally or
            ' throws.
            If uDBase Is Nothing Then
                OpenConnection(DS, U)
                ' bConnection is set only after OpenConnection returns. If opening throws, this
                ' call does not set the flag, and the Finally block closes nothing on its behalf.
                bConnection = True
            End If

            ' A new Command is created on every call, so parameters appended by an earlier call
            ' never carry over into this one.
            uCommand = New Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = CommandTypeEnum.adCmdStoredProc
                ' A CommandTimeout of 0 makes ADO wait without limit for the stored procedure to
                ' finish.
                .CommandTimeout = 0
                ' The search text travels as a varchar parameter of up to 100 characters instead
                ' of being concatenated into SQL text.
                .Parameters.Append(.CreateParameter("@SearchValue", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 100, sSearchString))

                .CommandText = "API_GetClient"
                ' Execute returns the procedure's result set as a Recordset positioned on its
                ' first row, or at EOF when there are no rows.
                rsTemp = .Execute
            End With

            ' Rows are read forward until EOF. The MoveNext at the end of each pass is what ends
            ' the loop; without it the loop would keep reading the first row forever.
            Do While rsTemp.EOF = False
                Dim Client As New Worx24Client
                ' The IsDBNull test is needed because assigning DBNull to a typed property raises
                ' a cast error. Each column instead falls back to 0 for the ID or an empty string
                ' for text.
                Client.ClientID = If(IsDBNull(rsTemp.Fields("ClientID").Value), 0, rsTemp.Fields("ClientID").Value)
                Client.CompanyName = If(IsDBNull(rsTemp.Fields("ClientName").Value), "", rsTemp.Fields("ClientName").Value)
                Client.Address1 = If(IsDBNull(rsTemp.Fields("Address1").Value), "", rsTemp.Fields("Address1").Value)
                Client.Address2 = If(IsDBNull(rsTemp.Fields("Address2").Value), "", rsTemp.Fields("Address2").Value)
                Client.Address3 = If(IsDBNull(rsTemp.Fields("Address3").Value), "", rsTemp.Fields("Address3").Value)
                Client.Town = If(IsDBNull(rsTemp.Fields("Town").Value), "", rsTemp.Fields("Town").Value)
                Client.Postcode = If(IsDBNull(rsTemp.Fields("Postcode").Value), "", rsTemp.Fields("Postcode").Value)
                Client.CompanyPhoneNo = If(IsDBNull(rsTemp.Fields("PhoneNo").Value), "", rsTemp.Fields("PhoneNo").Value)
                ClientList.Add(Client)
                rsTemp.MoveNext()
            Loop
            rsTemp = Nothing

        Catch ex As Exception
            ' The message is written to the console only when Err.Number, which reflects the
            ' caught exception, is nonzero. Throw then rethrows the same exception in either case,
            ' keeping its original stack trace.
            If Err.Number <> 0 Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            ' Runs on normal return and on rethrow alike, and releases the connection when
            ' bConnection is True.
            If bConnection Then CloseConnection()
        End Try

        Return ClientList

    End Function
    ''' <summary>
    ''' Lists the contacts of one client as ID/Value pairs from GetClientContactByClientID.
    ''' sClientID goes through Val, so "15" gives 15, "15x" gives 15, and a blank or non-numeric
    ''' string gives 0, which still runs the procedure.
    ''' </summary>
    Public Function GetClientContactList(sUserID As String, sOrganisationID As String, sClientID As String) As List(Of ComboLookup) Implements ILordedor.GetClientContactList

        Dim rsTemp As Recordset
        Dim ComboList As New List(Of ComboLookup)   'our return value

        Try

            Dim DS As String = ""
            Dim U As String = ""
            GetDatabaseDetails(DS, U, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(DS, U)
                bConnection = True
            End If

            uCommand = New Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' For an adInteger parameter ADO uses the fixed width of the type, so the size of
                ' 100 has no effect. The Double returned by Val is converted to the integer
                ' parameter.
                .Parameters.Append(.CreateParameter("@ClientID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 100, Val(sClientID)))
                .CommandText = "GetClientContactByClientID"
                rsTemp = .Execute
            End With

            ' Each row becomes one ComboLookup, in the order the procedure returns the rows; no
            ' sorting or de-duplication happens here.
            Do While rsTemp.EOF = False
                Dim Combo As New ComboLookup
                Combo.TypeID = If(IsDBNull(rsTemp.Fields("ID").Value), 0, rsTemp.Fields("ID").Value)
                ' A null Value column falls back to the number 0, unlike the empty-string fallback
                ' that the record loaders use for text columns.
                Combo.TypeDescription = If(IsDBNull(rsTemp.Fields("Value").Value), 0, rsTemp.Fields("Value").Value)
                ComboList.Add(Combo)
                rsTemp.MoveNext()
            Loop
            rsTemp = Nothing

        Catch ex As Exception
            ' Callers of the read methods receive the original exception after it is logged. The
            ' Save and Update methods differ: they return an SQLResult describing the failure
            ' instead.
            If Err.Number <> 0 Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try

        Return ComboList

    End Function
    ''' <summary>
    ''' Loads the contact identified by both a client ID and a contact ID through
    ''' ClientContact_LoadRecord and returns it wrapped in a list. Zero rows give an empty list, and
    ''' the loop adds every row the procedure returns rather than stopping after one.
    ''' </summary>
    Public Function GetClientContact(sUserID As String, sOrganisationID As String, sClientID As String, sContactID As String) As List(Of Worx24ClientContact) Implements ILordedor.GetClientContact

        Dim rsTemp As Recordset
        Dim ClientContactList As New List(Of Worx24ClientContact)   'our return value

        Try

            Dim DS As String = ""
            Dim U As String = ""
            GetDatabaseDetails(DS, U, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(DS, U)
                bConnection = True
            End If

            uCommand = New Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' Both IDs pass through Val before being sent. For example, sClientID "7" and
                ' sContactID "" send 7 and 0.
                .Parameters.Append(uCommand.CreateParameter("@ClientID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 0, Val(sClientID)))
                .Parameters.Append(uCommand.CreateParameter("@ContactID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 0, Val(sContactID)))
                .CommandText = "ClientContact_LoadRecord"
                rsTemp = .Execute
            End With

            Do While rsTemp.EOF = False
                Dim ClientContact As New Worx24ClientContact

                ' Integer IDs fall back to 0 and every text column to an empty string, so a
                ' partially filled record still produces a complete Worx24ClientContact.
                ClientContact.ClientID = If(IsDBNull(rsTemp.Fields("ClientID").Value), 0, rsTemp.Fields("ClientID").Value)
                ClientContact.ContactID = If(IsDBNull(rsTemp.Fields("ContactID").Value), 0, rsTemp.Fields("ContactID").Value)
                ClientContact.Title = If(IsDBNull(rsTemp.Fields("Title").Value), "", rsTemp.Fields("Title").Value)
                ClientContact.Forename = If(IsDBNull(rsTemp.Fields("Forename").Value), "", rsTemp.Fields("Forename").Value)
                ClientContact.Surname = If(IsDBNull(rsTemp.Fields("Surname").Value), "", rsTemp.Fields("Surname").Value)
                ClientContact.Position = If(IsDBNull(rsTemp.Fields("Position").Value), "", rsTemp.Fields("Position").Value)
                ClientContact.PhoneNo = If(IsDBNull(rsTemp.Fields("PhoneNo").Value), "", rsTemp.Fields("PhoneNo").Value)
                ClientContact.MobileNo = If(IsDBNull(rsTemp.Fields("MobileNo").Value), "", rsTemp.Fields("MobileNo").Value)
                ClientContact.EmailAddress = If(IsDBNull(rsTemp.Fields("EMailAddress").Value), "", rsTemp.Fields("EMailAddress").Value)
                ClientContactList.Add(ClientContact)
                rsTemp.MoveNext()
            Loop
            rsTemp = Nothing

        Catch ex As Exception
            If Err.Number <> 0 Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try

        Return ClientContactList

    End Function
    ''' <summary>
    ''' Reads a JSON Worx24ClientContact from the request stream, sends its fields to
    ''' API_SaveClientContact, and reports the outcome in an SQLResult rather than by throwing. On
    ''' success WasSuccessful is 1 and ReturnValue holds the NewContactID column; on failure
    ''' WasSuccessful is 0 and Exception holds the message.
    ''' </summary>
    Public Function SaveClientContact(JSONDataStream As Stream, sUserID As String, sOrganisationID As String) As SQLResult Implements ILordedor.SaveClientContact

        Dim rsTemp As Recordset
        Dim ClientContactSave As New SQLResult


        Try

            ' The whole body is read into one string. JavaScriptSerializer then maps its JSON
            ' properties onto Worx24ClientContact by name.
            Dim sJSONString As String = New StreamReader(JSONDataStream).ReadToEnd
            Dim jSerializer = New JavaScriptSerializer()
            Dim ClientContact As Worx24ClientContact = jSerializer.Deserialize(Of Worx24ClientContact)(sJSONString)
            ' A JSON body of null deserializes to Nothing and gets a failure result before any
            ' database work starts. Malformed JSON throws instead and is handled by the Catch. The
            ' Finally block still runs after this early Return.
            If ClientContact Is Nothing Then
                ClientContactSave.WasSuccessful = 0
                ClientContactSave.Exception = "Unable to deserialize the JSON data."
                Return ClientContactSave
            End If

            Dim DS As String = ""
            Dim U As String = ""
            GetDatabaseDetails(DS, U, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(DS, U)
                bConnection = True
            End If

            uCommand = New Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' Values come straight from the deserialized object, not through Val as the IDs do
                ' in the read methods.
                .Parameters.Append(uCommand.CreateParameter("@ClientID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 0, ClientContact.ClientID))
                .Parameters.Append(uCommand.CreateParameter("@ContactID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 0, ClientContact.ContactID))
                .Parameters.Append(uCommand.CreateParameter("@Title", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 20, ClientContact.Title))
                .Parameters.Append(uCommand.CreateParameter("@Forename", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 400, ClientContact.Forename))
                .Parameters.Append(uCommand.CreateParameter("@Surname", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 400, ClientContact.Surname))
                .Parameters.Append(uCommand.CreateParameter("@Position", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 30, ClientContact.Position))
                .Parameters.Append(uCommand.CreateParameter("@PhoneNo", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 30, ClientContact.PhoneNo))
                .Parameters.Append(uCommand.CreateParameter("@MobileNo", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 30, ClientContact.MobileNo))
                .Parameters.Append(uCommand.CreateParameter("@EmailAddress", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 200, ClientContact.EmailAddress))
                .CommandText = "API_SaveClientContact"
                rsTemp = .Execute
                ' NewContactID is read from the current row of the returned recordset, with null
                ' mapped to 0. If the procedure returns no row, ADO raises an error on the field
                ' read, and the Catch turns it into a failure result.
                ClientContactSave.ReturnValue = If(IsDBNull(rsTemp.Fields("NewContactID").Value), 0, rsTemp.Fields("NewContactID").Value)
            End With


            rsTemp = Nothing
            ' Success is recorded only after both Execute and the field read have completed
            ' without an exception.
            ClientContactSave.WasSuccessful = 1
            ClientContactSave.Exception = ""


        Catch ex As Exception
            ' A failure is reported only when Err.Number, reflecting the caught exception, is
            ' nonzero. Otherwise control falls through to the final Return with only the fields
            ' set before the exception.
            If Err.Number <> 0 Then
                ClientContactSave.WasSuccessful = 0
                ClientContactSave.Exception = ex.Message
                Return ClientContactSave
            End If
        Finally
            ' Also runs after the early Return for an undeserializable body and after the Return
            ' inside the Catch.
            If bConnection Then CloseConnection()
        End Try

        Return ClientContactSave

    End Function
    ''' <summary>
    ''' Returns the jobs of one client as ID/Value pairs from API_GetClientJobList. A non-numeric
    ''' sClientID is not rejected; Val turns it into 0 and the procedure runs with that value.
    ''' </summary>
    Public Function GetClientJobList(sUserID As String, sOrganisationID As String, sClientID As String) As List(Of ComboLookup) Implements ILordedor.GetClientJobList

        Dim rsTemp As Recordset
        Dim JobList As New List(Of ComboLookup)   'our return value

        Try

            Dim DS As String = ""
            Dim U As String = ""
            GetDatabaseDetails(DS, U, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(DS, U)
                bConnection = True
            End If

            uCommand = New Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                .Parameters.Append(.CreateParameter("@ClientID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 100, Val(sClientID)))
                .CommandText = "API_GetClientJobList"
                rsTemp = .Execute
            End With

            ' An empty result set skips the loop entirely, and the method returns the empty list
            ' created at the start.
            Do While rsTemp.EOF = False
                Dim Job As New ComboLookup
                Job.TypeID = If(IsDBNull(rsTemp.Fields("ID").Value), 0, rsTemp.Fields("ID").Value)
                Job.TypeDescription = If(IsDBNull(rsTemp.Fields("Value").Value), 0, rsTemp.Fields("Value").Value)
                JobList.Add(Job)
                rsTemp.MoveNext()
            Loop
            rsTemp = Nothing

        Catch ex As Exception
            If Err.Number <> 0 Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try

        Return JobList

    End Function
    Public Function GetClientJobListByStatus(sUserID As String, sOrganisationID As String, sStatusID As String) As List(Of ComboLookup) Implements ILordedor.GetClientJobListByStatus

        Dim rsTemp As Recordset
        Dim JobList As New List(Of ComboLookup)   'our return value

        Try

            Dim DS As String = ""
            Dim U As String = ""
            GetDatabaseDetails(DS, U, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(DS, U)
                bConnection = True
            End If

            uCommand = New Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                .Parameters.Append(.CreateParameter("@UserID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 0, Val(sUserID)))
                ' @StatusID is declared adBigInt here, the same type UpdateClientJob uses when it
                ' writes a status.
                .Parameters.Append(.CreateParameter("@StatusID", DataTypeEnum.adBigInt, ParameterDirectionEnum.adParamInput, 0, Val(sStatusID)))
                .CommandText = "API_GetClientJobListByStatus"
                rsTemp = .Execute
            End With

            Do While rsTemp.EOF = False
                Dim Job As New ComboLookup
                Job.TypeID = If(IsDBNull(rsTemp.Fields("ID").Value), 0, rsTemp.Fields("ID").Value)
                Job.TypeDescription = If(IsDBNull(rsTemp.Fields("Value").Value), 0, rsTemp.Fields("Value").Value)
                JobList.Add(Job)
                rsTemp.MoveNext()
            Loop
            rsTemp = Nothing

        Catch ex As Exception
            If Err.Number <> 0 Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try

        Return JobList

    End Function
    ''' <summary>
    ''' Loads one job by ID through Job_LoadRecord. Several columns map to properties with different
    ''' names: Notes fills Description, UserName fills EngineerName, and FinancialValue fills Value.
    ''' </summary>
    Public Function GetClientJob(sUserID As String, sOrganisationID As String, sJobID As String) As List(Of Worx24Job) Implements ILordedor.GetClientJob

        Dim rsTemp As Recordset
        Dim ClientJobList As New List(Of Worx24Job)   'our return value

        Try

            Dim DS As String = ""
            Dim U As String = ""
            GetDatabaseDetails(DS, U, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(DS, U)
                bConnection = True
            End If

            uCommand = New Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' Only the job ID is sent; no client ID is needed to load the job.
                .Parameters.Append(uCommand.CreateParameter("@JobID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 0, Val(sJobID)))
                .CommandText = "Job_LoadRecord"
                rsTemp = .Execute
            End With

            Do While rsTemp.EOF = False
                Dim ClientJob As New Worx24Job

                ClientJob.JobID = If(IsDBNull(rsTemp.Fields("JobID").Value), 0, rsTemp.Fields("JobID").Value)
                ClientJob.JobTitle = If(IsDBNull(rsTemp.Fields("JobTitle").Value), "", rsTemp.Fields("JobTitle").Value)
                ClientJob.Description = If(IsDBNull(rsTemp.Fields("Notes").Value), "", rsTemp.Fields("Notes").Value)
                ClientJob.StatusID = If(IsDBNull(rsTemp.Fields("StatusID").Value), 0, rsTemp.Fields("StatusID").Value)
                ClientJob.StatusDescription = If(IsDBNull(rsTemp.Fields("StatusDescription").Value), "", rsTemp.Fields("StatusDescription").Value)
                ClientJob.EngineerName = If(IsDBNull(rsTemp.Fields("UserName").Value), "", rsTemp.Fields("UserName").Value)
                ' CDbl is applied after the null check, so a null FinancialValue becomes 0.0 and a
                ' stored 125.50 becomes the Double 125.5.
                ClientJob.Value = CDbl(If(IsDBNull(rsTemp.Fields("FinancialValue").Value), 0, rsTemp.Fields("FinancialValue").Value))
                ClientJobList.Add(ClientJob)
                rsTemp.MoveNext()
            Loop
            rsTemp = Nothing

        Catch ex As Exception
            If Err.Number <> 0 Then
                Console.WriteLine(ex.Message)
            End If
            ' The exception propagates to the caller after logging, and no partially built list is
            ' returned.
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try

        Return ClientJobList

    End Function
    ''' <summary>
    ''' Applies a JSON Worx24Job to an existing job through API_UpdateClientJob. Only JobID,
    ''' Description and StatusID are sent, so any other properties in the body, such as JobTitle or
    ''' Value, have no effect in this method.
    ''' </summary>
    Public Function UpdateClientJob(JSONDataStream As Stream, sUserID As String, sOrganisationID As String) As SQLResult Implements ILordedor.UpdateClientJob

        Dim rsTemp As Recordset
        Dim ClientJobUpdate As New SQLResult

        Try

            Dim sJSONString As String = New StreamReader(JSONDataStream).ReadToEnd
            Dim jSerializer = New JavaScriptSerializer()
            Dim ClientJob As Worx24Job = jSerializer.Deserialize(Of Worx24Job)(sJSONString)
            ' A body of null yields Nothing and gets a failure result before the database is
            ' touched.
            If ClientJob Is Nothing Then
                ClientJobUpdate.WasSuccessful = 0
                ClientJobUpdate.Exception = "Unable to deserialize the JSON data."
                Return ClientJobUpdate
            End If

            Dim DS As String = ""
            Dim U As String = ""
            GetDatabaseDetails(DS, U, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(DS, U)
                bConnection = True
            End If

            uCommand = New Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                .Parameters.Append(uCommand.CreateParameter("@JobID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 0, ClientJob.JobID))
                ' Description is sent as varchar of up to 2000 characters. It is the same property
                ' GetClientJob fills from the Notes column.
                .Parameters.Append(uCommand.CreateParameter("@Description", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 2000, ClientJob.Description))
                .Parameters.Append(uCommand.CreateParameter("@StatusID", DataTypeEnum.adBigInt, ParameterDirectionEnum.adParamInput, 0, ClientJob.StatusID))
                .CommandText = "API_UpdateClientJob"
                rsTemp = .Execute
                ' ReturnValue takes the JobID column of the returned row, with null mapped to 0.
                ' If no row is returned, the field read raises an error and the method produces a
                ' failure result instead.
                ClientJobUpdate.ReturnValue = If(IsDBNull(rsTemp.Fields("JobID").Value), 0, rsTemp.Fields("JobID").Value)
            End With


            rsTemp = Nothing
            ClientJobUpdate.WasSuccessful = 1
            ClientJobUpdate.Exception = ""

        Catch ex As Exception
            ' A failure sets WasSuccessful to 0 and copies the exception message into Exception,
            ' so callers check the result object rather than catching an exception.
            If Err.Number <> 0 Then
                ClientJobUpdate.WasSuccessful = 0
                ClientJobUpdate.Exception = ex.Message
                Return ClientJobUpdate
            End If
        Finally
            If bConnection Then CloseConnection()
        End Try

        Return ClientJobUpdate

    End Function
    ''' <summary>
    ''' Returns the job statuses as ID/Value pairs. Job_GetStatuses receives no parameters, so the
    ''' user and organisation IDs only decide which database GetDatabaseDetails resolves.
    ''' </summary>
    Public Function GetClientJobStatusList(sUserID As String, sOrganisationID As String) As List(Of ComboLookup) Implements ILordedor.GetClientJobStatusList

        Dim rsTemp As Recordset
        Dim ComboList As New List(Of ComboLookup)   'our return value

        Try

            Dim DS As String = ""
            Dim U As String = ""
            GetDatabaseDetails(DS, U, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(DS, U)
                bConnection = True
            End If

            uCommand = New Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                .CommandText = "Job_GetStatuses"
                rsTemp = .Execute
            End With

            ' Every status row becomes one ComboLookup, with a null ID becoming 0 and a null Value
            ' becoming the number 0.
            Do While rsTemp.EOF = False
                Dim Combo As New ComboLookup
                Combo.TypeID = If(IsDBNull(rsTemp.Fields("ID").Value), 0, rsTemp.Fields("ID").Value)
                Combo.TypeDescription = If(IsDBNull(rsTemp.Fields("Value").Value), 0, rsTemp.Fields("Value").Value)
                ComboList.Add(Combo)
                rsTemp.MoveNext()
            Loop
            rsTemp = Nothing

        Catch ex As Exception
            If Err.Number <> 0 Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try

        Return ComboList

    End Function
    ''' <summary>
    ''' Lists one client's products and services as ID/Value pairs from
    ''' API_GetClientProductServiceList, in the same shape the other list methods use.
    ''' </summary>
    Public Function GetClientProductServiceList(sUserID As String, sOrganisationID As String, sClientID As String) As List(Of ComboLookup) Implements ILordedor.GetClientProductServiceList

        Dim rsTemp As Recordset
        Dim ComboList As New List(Of ComboLookup)   'our return value

        Try

            Dim DS As String = ""
            Dim U As String = ""
            GetDatabaseDetails(DS, U, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(DS, U)
                bConnection = True
            End If

            uCommand = New Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' The client ID is sent with size 0, which is enough for a fixed-width adInteger
                ' parameter.
                .Parameters.Append(.CreateParameter("@ClientID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 0, Val(sClientID)))
                .CommandText = "API_GetClientProductServiceList"
                rsTemp = .Execute
            End With

            Do While rsTemp.EOF = False
                Dim Combo As New ComboLookup
                Combo.TypeID = If(IsDBNull(rsTemp.Fields("ID").Value), 0, rsTemp.Fields("ID").Value)
                Combo.TypeDescription = If(IsDBNull(rsTemp.Fields("Value").Value), 0, rsTemp.Fields("Value").Value)
                ComboList.Add(Combo)
                rsTemp.MoveNext()
            Loop
            rsTemp = Nothing

        Catch ex As Exception
            If Err.Number <> 0 Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try

        Return ComboList

    End Function
    Public Function GetClientProductService(sUserID As String, sOrganisationID As String, sClientID As String, sServiceProductID As String) As List(Of Worx24ClientProductService) Implements ILordedor.GetClientProductService

        Dim rsTemp As Recordset
        Dim ClientProductServiceList As New List(Of Worx24ClientProductService)   'our return value

        Try

            Dim DS As String = ""
            Dim U As String = ""
            GetDatabaseDetails(DS, U, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(DS, U)
                bConnection = True
            End If

            uCommand = New Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                .Parameters.Append(uCommand.CreateParameter("@ClientID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 0, Val(sClientID)))
                .Parameters.Append(uCommand.CreateParameter("@ProductServiceID", DataTypeEnum.adBigInt, ParameterDirectionEnum.adParamInput, 0, Val(sServiceProductID)))
                .CommandText = "API_GetClientProductService"
                rsTemp = .Execute
            End With

            Do While rsTemp.EOF = False
                Dim ClientProductService As New Worx24ClientProductService

                ' A null ProductServiceID falls back to an empty string rather than 0. Under
                ' Option Strict Off, converting that value to the property's declared type happens
                ' at run time.
                ClientProductService.ProductServiceID = If(IsDBNull(rsTemp.Fields("ProductServiceID").Value), "", rsTemp.Fields("ProductServiceID").Value)
                ClientProductService.Description = If(IsDBNull(rsTemp.Fields("Description").Value), "", rsTemp.Fields("Description").Value)
                ClientProductService.AccountRef = If(IsDBNull(rsTemp.Fields("AccountRef").Value), "", rsTemp.Fields("AccountRef").Value)
                ClientProductService.UserName = If(IsDBNull(rsTemp.Fields("UserName").Value), "", rsTemp.Fields("UserName").Value)
                ClientProductService.Password = If(IsDBNull(rsTemp.Fields("Password").Value), "", rsTemp.Fields("Password").Value)
                ClientProductService.Notes = If(IsDBNull(rsTemp.Fields("Notes").Value), "", rsTemp.Fields("Notes").Value)
                ClientProductServiceList.Add(ClientProductService)
                rsTemp.MoveNext()
            Loop
            ' By this point every row has been copied into the list, and no field of the recordset
            ' is read after the loop.
            rsTemp = Nothing

        Catch ex As Exception
            If Err.Number <> 0 Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try

        Return ClientProductServiceList

    End Function
    ''' <summary>
    ''' Saves a JSON Worx24ClientProductService through ClientProductService_SaveRecord and returns
    ''' the NewProductServiceID column as ReturnValue. It reports success and failure the same way
    ''' SaveClientContact does.
    ''' </summary>
    Public Function SaveClientProductService(JSONDataStream As Stream, sUserID As String, sOrganisationID As String) As SQLResult Implements ILordedor.SaveClientProductService

        Dim rsTemp As Recordset
        Dim ClientProductServiceSave As New SQLResult

        Try

            Dim sJSONString As String = New StreamReader(JSONDataStream).ReadToEnd
            Dim jSerializer = New JavaScriptSerializer()
            Dim ClientProductService As Worx24ClientProductService = jSerializer.Deserialize(Of Worx24ClientProductService)(sJSONString)
            ' A body of null yields Nothing, and a failure result is returned before any
            ' connection work.
            If ClientProductService Is Nothing Then
                ClientProductServiceSave.WasSuccessful = 0
                ClientProductServiceSave.Exception = "Unable to deserialize the JSON data."
                Return ClientProductServiceSave
            End If

            Dim DS As String = ""
            Dim U As String = ""
            GetDatabaseDetails(DS, U, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(DS, U)
                bConnection = True
            End If

            uCommand = New Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' ClientID and ProductServiceID use the same adInteger and adBigInt types that
                ' GetClientProductService uses when it reads the record.
                .Parameters.Append(uCommand.CreateParameter("@ClientID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 0, ClientProductService.ClientID))
                .Parameters.Append(uCommand.CreateParameter("@ProductServiceID", DataTypeEnum.adBigInt, ParameterDirectionEnum.adParamInput, 0, ClientProductService.ProductServiceID))
                .Parameters.Append(uCommand.CreateParameter("@Description", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 60, ClientProductService.Description))
                .Parameters.Append(uCommand.CreateParameter("@AccountRef", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 80, ClientProductService.AccountRef))
                .Parameters.Append(uCommand.CreateParameter("@UserName", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 80, ClientProductService.UserName))
                .Parameters.Append(uCommand.CreateParameter("@Password", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 20, ClientProductService.Password))
                .Parameters.Append(uCommand.CreateParameter("@Notes", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 3000, ClientProductService.Notes))
                ' @Supplier is always sent as 0; no value from the JSON body reaches it.
                .Parameters.Append(uCommand.CreateParameter("@Supplier", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 0, 0))
                .CommandText = "ClientProductService_SaveRecord"
                rsTemp = .Execute
                ' The new ID is read from the current row of the returned recordset, with null
                ' mapped to 0. An empty result raises on this read and produces a failure result.
                ClientProductServiceSave.ReturnValue = If(IsDBNull(rsTemp.Fields("NewProductServiceID").Value), 0, rsTemp.Fields("NewProductServiceID").Value)
            End With


            rsTemp = Nothing
            ClientProductServiceSave.WasSuccessful = 1
            ClientProductServiceSave.Exception = ""

        Catch ex As Exception
            ' When Err.Number is nonzero, the message becomes Exception and WasSuccessful is 0.
            ' The Return inside the Catch still lets the Finally block run.
            If Err.Number <> 0 Then
                ClientProductServiceSave.WasSuccessful = 0
                ClientProductServiceSave.Exception = ex.Message
                Return ClientProductServiceSave
            End If
        Finally
            If bConnection Then CloseConnection()
        End Try

        Return ClientProductServiceSave

    End Function
    ''' <summary>
    ''' Lists a client's devices as ID/Value pairs from API_GetClientDeviceList. A client with no
    ''' devices gives an empty list.
    ''' </summary>
    Public Function GetClientDeviceList(sUserID As String, sOrganisationID As String, sClientID As String) As List(Of ComboLookup) Implements ILordedor.GetClientDeviceList

        Dim rsTemp As Recordset
        Dim DeviceList As New List(Of ComboLookup)   'our return value

        Try

            Dim DS As String = ""
            Dim U As String = ""
            GetDatabaseDetails(DS, U, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(DS, U)
                bConnection = True
            End If

            uCommand = New Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                .Parameters.Append(.CreateParameter("@ClientID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 0, Val(sClientID)))
                .CommandText = "API_GetClientDeviceList"
                rsTemp = .Execute
            End With

            ' Each device row becomes one ComboLookup, with a null ID becoming 0 and a null Value
            ' becoming the number 0.
            Do While rsTemp.EOF = False
                Dim Device As New ComboLookup
                Device.TypeID = If(IsDBNull(rsTemp.Fields("ID").Value), 0, rsTemp.Fields("ID").Value)
                Device.TypeDescription = If(IsDBNull(rsTemp.Fields("Value").Value), 0, rsTemp.Fields("Value").Value)
                DeviceList.Add(Device)
                rsTemp.MoveNext()
            Loop
            rsTemp = Nothing

        Catch ex As Exception
            If Err.Number <> 0 Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try

        Return DeviceList

    End Function
    ''' <summary>
    ''' Loads a device record for a client, keyed by both IDs. Besides the device's own fields, it
    ''' returns the device type's ID and description.
    ''' </summary>
    Public Function GetClientDevice(sUserID As String, sOrganisationID As String, sClientID As String, sDeviceID As String) As List(Of Worx24ClientDevice) Implements ILordedor.GetClientDevice

        Dim rsTemp As Recordset
        Dim ClientDeviceList As New List(Of Worx24ClientDevice)   'our return value

        Try

            Dim DS As String = ""
            Dim U As String = ""
            GetDatabaseDetails(DS, U, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(DS, U)
                bConnection = True
            End If

            uCommand = New Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                .Parameters.Append(uCommand.CreateParameter("@ClientID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 0, Val(sClientID)))
                ' DeviceID is sent as adBigInt while ClientID stays adInteger; SaveClientDevice
                ' uses the same pair of types.
                .Parameters.Append(uCommand.CreateParameter("@DeviceID", DataTypeEnum.adBigInt, ParameterDirectionEnum.adParamInput, 0, Val(sDeviceID)))
                .CommandText = "API_GetClientDevice"
                rsTemp = .Execute
            End With

            Do While rsTemp.EOF = False
                Dim ClientDevice As New Worx24ClientDevice

                ' ClientID falls back to an empty string on null, while DeviceID and DeviceTypeID
                ' fall back to 0. Option Strict Off leaves any conversion to the property types
                ' until run time.
                ClientDevice.ClientID = If(IsDBNull(rsTemp.Fields("ClientID").Value), "", rsTemp.Fields("ClientID").Value)
                ClientDevice.DeviceID = If(IsDBNull(rsTemp.Fields("DeviceID").Value), 0, rsTemp.Fields("DeviceID").Value)
                ClientDevice.DeviceTypeID = If(IsDBNull(rsTemp.Fields("DeviceTypeID").Value), 0, rsTemp.Fields("DeviceTypeID").Value)
                ClientDevice.DeviceTypeDescription = If(IsDBNull(rsTemp.Fields("DeviceTypeDescription").Value), "", rsTemp.Fields("DeviceTypeDescription").Value)
                ClientDevice.Description = If(IsDBNull(rsTemp.Fields("Description").Value), "", rsTemp.Fields("Description").Value)
                ClientDevice.UserName = If(IsDBNull(rsTemp.Fields("UserName").Value), "", rsTemp.Fields("UserName").Value)
                ClientDevice.Password = If(IsDBNull(rsTemp.Fields("Password").Value), "", rsTemp.Fields("Password").Value)
                ClientDevice.Notes = If(IsDBNull(rsTemp.Fields("Notes").Value), "", rsTemp.Fields("Notes").Value)
                ClientDeviceList.Add(ClientDevice)
                rsTemp.MoveNext()
            Loop
            rsTemp = Nothing

        Catch ex As Exception
            If Err.Number <> 0 Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try

        Return ClientDeviceList

    End Function
    ''' <summary>
    ''' Saves a JSON Worx24ClientDevice through API_SaveClientDevice and returns NewDeviceID as
    ''' ReturnValue. DeviceTypeDescription is not sent; DeviceTypeID is the only type value passed.
    ''' </summary>
    Public Function SaveClientDevice(JSONDataStream As Stream, sUserID As String, sOrganisationID As String) As SQLResult Implements ILordedor.SaveClientDevice

        Dim rsTemp As Recordset
        Dim ClientDeviceSave As New SQLResult

        Try

            Dim sJSONString As String = New StreamReader(JSONDataStream).ReadToEnd
            Dim jSerializer = New JavaScriptSerializer()
            Dim ClientDevice As Worx24ClientDevice = jSerializer.Deserialize(Of Worx24ClientDevice)(sJSONString)
            ' A body of null yields Nothing, and a failure result is returned before any
            ' connection work.
            If ClientDevice Is Nothing Then
                ClientDeviceSave.WasSuccessful = 0
                ClientDeviceSave.Exception = "Unable to deserialize the JSON data."
                Return ClientDeviceSave
            End If

            Dim DS As String = ""
            Dim U As String = ""
            GetDatabaseDetails(DS, U, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(DS, U)
                bConnection = True
            End If

            uCommand = New Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' The IDs come straight from the deserialized object, using the adInteger and
                ' adBigInt types that GetClientDevice uses when it reads the record back.
                .Parameters.Append(uCommand.CreateParameter("@ClientID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 0, ClientDevice.ClientID))
                .Parameters.Append(uCommand.CreateParameter("@DeviceID", DataTypeEnum.adBigInt, ParameterDirectionEnum.adParamInput, 0, ClientDevice.DeviceID))
                .Parameters.Append(uCommand.CreateParameter("@DeviceTypeID", DataTypeEnum.adInteger, ParameterDirectionEnum.adParamInput, 0, ClientDevice.DeviceTypeID))
                .Parameters.Append(uCommand.CreateParameter("@Description", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 80, ClientDevice.Description))
                .Parameters.Append(uCommand.CreateParameter("@UserName", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 80, ClientDevice.UserName))
                .Parameters.Append(uCommand.CreateParameter("@Password", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 20, ClientDevice.Password))
                .Parameters.Append(uCommand.CreateParameter("@Notes", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 3000, ClientDevice.Notes))
                .CommandText = "API_SaveClientDevice"
                rsTemp = .Execute
                ' NewDeviceID is read from the current row of the returned recordset, with null
                ' mapped to 0. An empty result raises on this read and produces a failure result.
                ClientDeviceSave.ReturnValue = If(IsDBNull(rsTemp.Fields("NewDeviceID").Value), 0, rsTemp.Fields("NewDeviceID").Value)
            End With


            rsTemp = Nothing
            ClientDeviceSave.WasSuccessful = 1
            ClientDeviceSave.Exception = ""

        Catch ex As Exception
            ' A nonzero Err.Number turns the exception into WasSuccessful 0 with the message in
            ' Exception, instead of letting it reach the caller.
            If Err.Number <> 0 Then
                ClientDeviceSave.WasSuccessful = 0
                ClientDeviceSave.Exception = ex.Message
                Return ClientDeviceSave
            End If
        Finally
            If bConnection Then CloseConnection()
        End Try

        Return ClientDeviceSave

    End Function
    ''' <summary>
    ''' Returns the device types as ID/Value pairs from ClientDevice_GetDeviceTypes. The procedure
    ''' takes no parameters, so the user and organisation IDs only decide which database
    ''' GetDatabaseDetails resolves.
    ''' </summary>
    Public Function GetDeviceTypeList(sUserID As String, sOrganisationID As String) As List(Of ComboLookup) Implements ILordedor.GetDeviceTypeList

        Dim rsTemp As Recordset
        Dim ComboList As New List(Of ComboLookup)   'our return value

        Try

            Dim DS As String = ""
            Dim U As String = ""
            GetDatabaseDetails(DS, U, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(DS, U)
                bConnection = True
            End If

            uCommand = New Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                .CommandText = "ClientDevice_GetDeviceTypes"
                rsTemp = .Execute
            End With

            ' Every device type row becomes one ComboLookup, and an empty result leaves the list
            ' empty.
            Do While rsTemp.EOF = False
                Dim Combo As New ComboLookup
                Combo.TypeID = If(IsDBNull(rsTemp.Fields("ID").Value), 0, rsTemp.Fields("ID").Value)
                Combo.TypeDescription = If(IsDBNull(rsTemp.Fields("Value").Value), 0, rsTemp.Fields("Value").Value)
                ComboList.Add(Combo)
                rsTemp.MoveNext()
            Loop
            rsTemp = Nothing

        Catch ex As Exception
            If Err.Number <> 0 Then
                Console.WriteLine(ex.Message)
            End If
            ' The exception propagates to the caller after logging, after the Finally block has
            ' had its chance to close the connection.
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try

        Return ComboList

    End Function
End Class
