Imports System.IO
Imports System.Web.Script.Serialization

''' <summary>
''' Exposes a web service for floodlighting maintenance inspections: a login check, lookup lists for
''' drop-downs, and save, load, copy and delete calls for a job's inspection header, its masts and
''' each mast's items. Every call after login turns the caller's user and organisation IDs into a
''' database and database user with GetDatabaseDetails. It then opens the shared uDBase connection
''' if none exists, runs one stored procedure through a fresh uCommand, and closes in Finally only
''' what it opened, guided by bConnection. Read calls map rows onto result objects and rethrow
''' errors. Save, copy and delete calls report success as 1 or 0 in an SQLResult, and mast and item
''' saves return the new ID in ReturnValue.
''' </summary>
Public Class PritetoMaintenanceService
    Implements IPritetoMaintenanceService

    ' *************************************************************************************************************************
    ' LOGIN SECTION
    ' *************************************************************************************************************************
    Public Function ValidateLogin(sEmailAddress As String, sPassword As String) As LoginResult Implements IPritetoMaintenanceService.ValidateLogin
        ' The result is filled in stages, IDs from the lookup rows and then WasSuccessful and
        ' StatusDescription from the hash check. Every path, the Catch included, returns this one
        ' object rather than throwing, so a login failure never reaches the caller as an
        ' exception.
        Dim uLoginResult As New LoginResult
        ' Stays empty unless a row carries a non-null UserPassword, and that empty value is what
        ' later sends an unknown email address to the FAIL branch without calling BCrypt at all.
        Dim sHashedPassword As String = ""

        Try
            ' Login has no organisation to resolve yet, so it opens the connection with no
            ' database arguments, unlike every other method here, which first calls
            ' GetDatabaseDetails and passes the result to OpenConnection.
            If uDBase Is Nothing Then
                OpenConnection()
                ' Records that this call opened the connection so the Finally closes it; if uDBase
                ' was already set, nothing is opened here and the flag is not touched by this
                ' method.
                bConnection = True
            End If

            ' A new Command is created on every call so parameters appended during an earlier call
            ' on the shared uCommand field are not carried into this one; the Parameters
            ' collection starts empty.
            uCommand = New ADODB.Command
            Dim uRecordset As ADODB.Recordset
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                ' A CommandTimeout of 0 tells ADO to wait indefinitely, so a slow procedure blocks
                ' the service call instead of timing out; every method here uses the same setting.
                .CommandTimeout = 0
                ' The email is bound as a varchar input parameter declared at 200 characters
                ' rather than being built into the command text, and the procedure name is set as
                ' CommandText with adCmdStoredProc.
                .Parameters.Append(.CreateParameter("@EmailAddress", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 200, sEmailAddress))
                .CommandText = "UserDetails_GetLoginDetails"
                uRecordset = .Execute
            End With
            ' Each row overwrites the hash and both IDs, so if the email matched several rows the
            ' last row read decides them. With no rows the hash stays empty and the IDs keep the
            ' values the new LoginResult started with.
            While Not uRecordset.EOF
                ' A null password column is treated the same as having no row, giving an empty
                ' hash and therefore a FAIL result later.
                sHashedPassword = If(IsDBNull(uRecordset.Fields("UserPassword").Value), "", uRecordset.Fields("UserPassword").Value)
                uLoginResult.UserID = If(IsDBNull(uRecordset.Fields("UserID").Value), 0, uRecordset.Fields("UserID").Value)
                ' OrganisationID is returned to the caller here and is the value the other methods
                ' take as sOrganisationID when choosing a database.
                uLoginResult.OrganisationID = If(IsDBNull(uRecordset.Fields("OrganisationID").Value), 0, uRecordset.Fields("OrganisationID").Value)
                uRecordset.MoveNext()
            End While
            ' Only the reference is released; the recordset is not read again after the IDs and
            ' hash have been copied out.
            uRecordset = Nothing

            ' We have now retrieved any password hash stored in the database
            ' The passed password is hashed with SHA512Hash in modGlobal and that hash is checked against the stored hash with BCrypt.Verify

            If sHashedPassword <> "" Then
                ' Looks at the first four characters only. The Mid statement below overwrites just
                ' the third character, so a stored value starting $2y$10$ is verified as $2a$10$
                ' with salt and digest unchanged. A stored value shorter than four characters
                ' makes Substring throw, and the Catch turns that into FAIL with the exception
                ' text.
                If sHashedPassword.Substring(0, 4) = "$2y$" Then
                    ' C# Bcrypt and php bcrypt use different prefix bits for their Bcrypt, $2a$ and $2y$ resp
                    Mid(sHashedPassword, 3, 1) = "a"
                End If
                ' SHA512Hash runs on the plain password first, so the stored bcrypt value must
                ' have been produced from that same pre-hashed string. Verify takes the cost and
                ' salt from the stored string itself and compares the recomputed hash.
                If BCrypt.Net.BCrypt.Verify(SHA512Hash(sPassword), sHashedPassword) Then
                    ' WasSuccessful is the text OK or FAIL here, unlike the numeric 1 or 0 that
                    ' the save, copy and delete methods put into SQLResult.
                    uLoginResult.WasSuccessful = "OK"
                    uLoginResult.StatusDescription = "User credentials match"
                Else
                    ' A wrong password keeps the IDs read from the database in the result, so
                    ' callers need to check WasSuccessful before trusting UserID or
                    ' OrganisationID.
                    uLoginResult.WasSuccessful = "FAIL"
                    uLoginResult.StatusDescription = "Failed to authorize user"
                End If
            Else
                ' An empty or missing hash gets exactly the same status text as a wrong password,
                ' so the response does not reveal whether the email address exists.
                uLoginResult.WasSuccessful = "FAIL"
                uLoginResult.StatusDescription = "Failed to authorize user"
            End If
        Catch ex As Exception
            ' Err.Number is set from the caught exception; the console line is purely diagnostic,
            ' and the result is marked FAIL whether or not it is written.
            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            uLoginResult.WasSuccessful = "FAIL"
            ' The exception message replaces the generic failure text, so connection, procedure or
            ' hash-format errors reach the caller word for word in StatusDescription.
            uLoginResult.StatusDescription = ex.Message
        Finally
            ' Runs after both the normal path and the Catch, so a connection this call opened is
            ' handed to CloseConnection even when the lookup or hash check failed.
            If bConnection Then CloseConnection()
        End Try
        Return uLoginResult
    End Function
    ' *************************************************************************************************************************
    ' SYSTEM DATA SECTION
    ' *************************************************************************************************************************
    Public Function GetClients(sUserID As String _
                                       , sOrganisationID As String) As List(Of Client) Implements IPritetoMaintenanceService.GetClients

        ' An empty list means the procedure returned no rows; any failure is rethrown instead, so
        ' a caller never receives a partial list from an error.
        Dim TS_Clients As New List(Of Client)

        Try
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""

            ' Supplies the database and database user names for this user and organisation; the
            ' two strings start empty and are passed straight on to OpenConnection, so every later
            ' step depends on this lookup succeeding.
            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                ' Opens only when no shared connection exists. A connection already held in uDBase
                ' is used as it is, whatever database it was opened on, so the database chosen
                ' above only matters when this call does the opening.
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' Val reads leading digits from the string ID, so "42" gives 42, "42abc" gives 42
                ' and an empty or non-numeric string gives 0. The result is bound as an adInteger
                ' parameter.
                .Parameters.Append(.CreateParameter("@UserID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sUserID)))
                ' Although the database was chosen by organisation, the procedure receives only
                ' the user ID, so any filtering of clients per user happens inside it.
                .CommandText = "Maintenance_GetClients"

                uRecordset = .Execute
            End With
            ' Rows are read by the column names ID and Value, so the procedure's result set must
            ' use those names; rows are added in the order returned.
            While Not uRecordset.EOF
                Dim oClient As New Client
                oClient.ClientID = If(IsDBNull(uRecordset("ID").Value), 0, uRecordset("ID").Value)
                ' A null Value falls back to the number 0 rather than an empty string, which is
                ' what Company receives in that case.
                oClient.Company = If(IsDBNull(uRecordset("Value").Value), 0, uRecordset("Value").Value)
                TS_Clients.Add(oClient)
                uRecordset.MoveNext()
            End While
            uRecordset = Nothing
        Catch ex As Exception
            ' The error is logged to the console and then rethrown unchanged, so the read methods
            ' surface failures to the service caller as exceptions, not as status fields.
            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            ' Finally runs before the rethrown exception leaves the method, so the connection
            ' opened here is closed on the error path as well.
            If bConnection Then CloseConnection()
        End Try
        Return TS_Clients
    End Function
    Public Function GetClientSites(sUserID As String _
                                       , sOrganisationID As String _
                                       , sClientID As String) As List(Of ClientSites) Implements IPritetoMaintenanceService.GetClientSites

        ' Stays empty in two cases: for the database handled by the early return below, and when
        ' the procedure returns no sites for the client.
        Dim AMS_ClientSites As New List(Of ClientSites)

        Try
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""

            ' The database name returned here is what the check below compares against, so that
            ' check depends on GetDatabaseDetails returning exactly that name.
            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)
            ' Because the database had an unreasonable limit of 250 characters set for address it was decided to restructure the site details
            ' currently Priteto is the only client that uses the site information
            ' any address or site related information is only held in the BMSPritetoLighting database and this has never been synchronised into the 
            ' client databases. Therefore if the organisation is Priteto we will just return without fetching from any client databases but
            ' return a blank list
            If sDatabase = "BMSPritetoLighting" Then Return AMS_ClientSites

            ' Reached only for databases other than the one handled above, so that organisation
            ' never opens a connection in this method; the early Return still passes through the
            ' Finally.
            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' Only the client ID filters the sites; the user and organisation IDs serve solely
                ' to choose the database, and a non-numeric client ID reaches the procedure as 0.
                .Parameters.Append(.CreateParameter("@ClientID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sClientID)))
                .CommandText = "ClientSites_LoadRecords"

                uRecordset = .Execute
            End With
            While Not uRecordset.EOF
                Dim oClientSite As New ClientSites
                ' The ClientID property receives each row's own ID column, not the sClientID that
                ' was passed in as the filter.
                oClientSite.ClientID = If(IsDBNull(uRecordset("ID").Value), 0, uRecordset("ID").Value)
                ' Name comes from the Value column and falls back to 0 when it is null.
                oClientSite.Name = If(IsDBNull(uRecordset("Value").Value), 0, uRecordset("Value").Value)
                AMS_ClientSites.Add(oClientSite)
                uRecordset.MoveNext()
            End While
            uRecordset = Nothing
        Catch ex As Exception
            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            ' Closing here also covers the exception path, because the Catch rethrows only after
            ' Finally has run.
            If bConnection Then CloseConnection()
        End Try
        Return AMS_ClientSites
    End Function
    
    ' *************************************************************************************************************************
    ' DROP DOWN DATA SECTION
    ' *************************************************************************************************************************
    Public Function GetManufacturerTypes(sUserID As String _
                                       , sOrganisationID As String) As List(Of ComboLookup) Implements IPritetoMaintenanceService.GetManufacturerTypes

        ' Each drop-down method returns ComboLookup pairs, TypeID from the ID column and
        ' TypeDescription from Value, so a client can bind every list the same way.
        Dim ComboData As New List(Of ComboLookup)

        Try
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""

            ' Lookup lists are read per organisation database, so two organisations may see
            ' different entries for the same list.
            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' No parameters are appended; the procedure returns the full list for the resolved
                ' database.
                .CommandText = "Maintenance_GetManufacturerTypes"
                uRecordset = .Execute
            End With
            While Not uRecordset.EOF
                Dim uManufacturerType As New ComboLookup
                ' Both fields fall back to 0 on null, so a row with no description arrives with 0
                ' in TypeDescription rather than empty text.
                uManufacturerType.TypeID = If(IsDBNull(uRecordset("ID").Value), 0, uRecordset("ID").Value)
                uManufacturerType.TypeDescription = If(IsDBNull(uRecordset("Value").Value), 0, uRecordset("Value").Value)
                ComboData.Add(uManufacturerType)
                uRecordset.MoveNext()
            End While
            uRecordset = Nothing
        Catch ex As Exception
            ' Only logs; the following Throw passes the original exception on with its stack trace
            ' intact, because a bare Throw is used.
            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return ComboData
    End Function
    Public Function GetManufacturer(sUserID As String _
                                       , sOrganisationID As String _
                                       , sType As String) As List(Of ComboLookup) Implements IPritetoMaintenanceService.GetManufacturer

        ' Filled from a single procedure call; the list is empty when no manufacturer matches the
        ' given type.
        Dim ComboData As New List(Of ComboLookup)

        Try
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""

            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' sType is a manufacturer-type ID such as a TypeID from GetManufacturerTypes; Val
                ' turns an empty or non-numeric value into 0, which the procedure receives as the
                ' type to filter on.
                .Parameters.Append(.CreateParameter("@ManufacturerType", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sType)))
                .CommandText = "Maintenance_GetManufacturer"
                uRecordset = .Execute
            End With
            ' Rows are added in the order the procedure returns them; there is no sorting or
            ' removal of duplicates here.
            While Not uRecordset.EOF
                Dim uManufacturer As New ComboLookup
                uManufacturer.TypeID = If(IsDBNull(uRecordset("ID").Value), 0, uRecordset("ID").Value)
                uManufacturer.TypeDescription = If(IsDBNull(uRecordset("Value").Value), 0, uRecordset("Value").Value)
                ComboData.Add(uManufacturer)
                uRecordset.MoveNext()
            End While
            uRecordset = Nothing
        Catch ex As Exception
            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return ComboData
    End Function
    Public Function GetLampTypes(sUserID As String _
                                       , sOrganisationID As String) As List(Of ComboLookup) Implements IPritetoMaintenanceService.GetLampTypes

        ' Same shape as the other lookups, and fully rebuilt from the database on every call with
        ' nothing cached between calls.
        Dim ComboData As New List(Of ComboLookup)

        Try
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""

            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' SaveMaintenanceMastData sends LampTypeID as a one-byte adTinyInt, so lamp type
                ' IDs used in a mast save must fit in one byte.
                .CommandText = "Maintenance_GetLampTypes"
                uRecordset = .Execute
            End With
            ' An empty list comes back when the procedure yields no rows, not Nothing.
            While Not uRecordset.EOF
                Dim uLampType As New ComboLookup
                uLampType.TypeID = If(IsDBNull(uRecordset("ID").Value), 0, uRecordset("ID").Value)
                uLampType.TypeDescription = If(IsDBNull(uRecordset("Value").Value), 0, uRecordset("Value").Value)
                ComboData.Add(uLampType)
                uRecordset.MoveNext()
            End While
            uRecordset = Nothing
        Catch ex As Exception
            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return ComboData
    End Function
    Public Function GetPitchTypes(sUserID As String _
                                       , sOrganisationID As String) As List(Of ComboLookup) Implements IPritetoMaintenanceService.GetPitchTypes

        ' Each call resolves the database again and opens its own connection when none exists, so
        ' lookups can be requested in any order.
        Dim ComboData As New List(Of ComboLookup)

        Try
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""

            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' PitchTypeID in SaveMaintenanceHeaderData is also bound as a one-byte adTinyInt,
                ' so pitch type IDs sent there must fit that width.
                .CommandText = "Maintenance_GetPitchTypes"
                uRecordset = .Execute
            End With
            While Not uRecordset.EOF
                Dim uPitchType As New ComboLookup
                ' ID becomes TypeID unchanged; a null ID gives 0, which a caller would see as an
                ' entry with no real ID.
                uPitchType.TypeID = If(IsDBNull(uRecordset("ID").Value), 0, uRecordset("ID").Value)
                uPitchType.TypeDescription = If(IsDBNull(uRecordset("Value").Value), 0, uRecordset("Value").Value)
                ComboData.Add(uPitchType)
                uRecordset.MoveNext()
            End While
            uRecordset = Nothing
        Catch ex As Exception
            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return ComboData
    End Function
    Public Function GetMastTypes(sUserID As String _
                                       , sOrganisationID As String) As List(Of ComboLookup) Implements IPritetoMaintenanceService.GetMastTypes

        ' Built the same way as the other lookup lists, with the ID and Value columns mapped onto
        ' TypeID and TypeDescription.
        Dim ComboData As New List(Of ComboLookup)

        Try
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""

            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' MastTypeID is sent as a full adInteger by SaveMaintenanceMastData, so this list
                ' is not held to the one-byte limit of the lamp and earthing types.
                .CommandText = "Maintenance_GetMastTypes"
                uRecordset = .Execute
            End With
            While Not uRecordset.EOF
                Dim uMastType As New ComboLookup
                uMastType.TypeID = If(IsDBNull(uRecordset("ID").Value), 0, uRecordset("ID").Value)
                uMastType.TypeDescription = If(IsDBNull(uRecordset("Value").Value), 0, uRecordset("Value").Value)
                ComboData.Add(uMastType)
                uRecordset.MoveNext()
            End While
            uRecordset = Nothing
        Catch ex As Exception
            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return ComboData
    End Function
    Public Function GetEarthingTypes(sUserID As String _
                                       , sOrganisationID As String) As List(Of ComboLookup) Implements IPritetoMaintenanceService.GetEarthingTypes

        ' Empty when the procedure returns no earthing types.
        Dim ComboData As New List(Of ComboLookup)

        Try
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""

            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' EarthingTypeID is bound as a one-byte adTinyInt in SaveMaintenanceMastData, so
                ' the earthing type IDs sent there must fit in one byte.
                .CommandText = "Maintenance_GetEarthingTypes"
                uRecordset = .Execute
            End With
            While Not uRecordset.EOF
                Dim uEarthType As New ComboLookup
                uEarthType.TypeID = If(IsDBNull(uRecordset("ID").Value), 0, uRecordset("ID").Value)
                uEarthType.TypeDescription = If(IsDBNull(uRecordset("Value").Value), 0, uRecordset("Value").Value)
                ComboData.Add(uEarthType)
                uRecordset.MoveNext()
            End While
            uRecordset = Nothing
        Catch ex As Exception
            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return ComboData
    End Function
    Public Function GetJobsByClient(sUserID As String _
                                       , sOrganisationID As String _
                                       , sClientID As String) As List(Of ComboLookup) Implements IPritetoMaintenanceService.GetJobsByClient

        ' Lists jobs for one client, with the job ID in TypeID and the procedure's Value column as
        ' the description.
        Dim ComboData As New List(Of ComboLookup)

        Try
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""

            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' The client ID comes from the caller as text and reaches the procedure as an
                ' integer through Val, 0 when it is not numeric; the returned job IDs are the kind
                ' of value the save, load, copy and delete calls take as their job ID.
                .Parameters.Append(.CreateParameter("@ClientID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sClientID)))
                .CommandText = "Maintenance_GetJobsByClient"
                uRecordset = .Execute
            End With
            While Not uRecordset.EOF
                Dim uJob As New ComboLookup
                uJob.TypeID = If(IsDBNull(uRecordset("ID").Value), 0, uRecordset("ID").Value)
                ' Value falls back to 0 on null, as in the other lookups.
                uJob.TypeDescription = If(IsDBNull(uRecordset("Value").Value), 0, uRecordset("Value").Value)
                ComboData.Add(uJob)
                uRecordset.MoveNext()
            End While
            uRecordset = Nothing
        Catch ex As Exception
            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return ComboData
    End Function
    Public Function GetAssessmentTypes(sUserID As String _
                                       , sOrganisationID As String) As List(Of ComboLookup) Implements IPritetoMaintenanceService.GetAssessmentTypes

        ' Filled in the order returned, with both fields falling back to 0 for null columns.
        Dim ComboData As New List(Of ComboLookup)

        Try
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""

            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' No filter is applied, so the whole list comes back in one call, like the other
                ' parameterless lookups.
                .CommandText = "Maintenance_GetAssessmentTypes"
                uRecordset = .Execute
            End With
            While Not uRecordset.EOF
                Dim uTAType As New ComboLookup
                uTAType.TypeID = If(IsDBNull(uRecordset("ID").Value), 0, uRecordset("ID").Value)
                uTAType.TypeDescription = If(IsDBNull(uRecordset("Value").Value), 0, uRecordset("Value").Value)
                ComboData.Add(uTAType)
                uRecordset.MoveNext()
            End While
            uRecordset = Nothing
        Catch ex As Exception
            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return ComboData
    End Function
    Public Function GetConditionCodeTypes(sUserID As String _
                                       , sOrganisationID As String) As List(Of ComboLookup) Implements IPritetoMaintenanceService.GetConditionCodeTypes

        ' Empty when the procedure returns no condition codes; errors are rethrown rather than
        ' returning an empty list.
        Dim ComboData As New List(Of ComboLookup)

        Try
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""

            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' ConditionCode in SaveMaintenanceMastItem is bound as a full adInteger, and the
                ' loaders read it back with 0 as the null fallback.
                .CommandText = "Maintenance_GetConditionCodeTypes"
                uRecordset = .Execute
            End With
            While Not uRecordset.EOF
                Dim uTAType As New ComboLookup
                uTAType.TypeID = If(IsDBNull(uRecordset("ID").Value), 0, uRecordset("ID").Value)
                uTAType.TypeDescription = If(IsDBNull(uRecordset("Value").Value), 0, uRecordset("Value").Value)
                ComboData.Add(uTAType)
                uRecordset.MoveNext()
            End While
            uRecordset = Nothing
        Catch ex As Exception
            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            ' Rethrows after logging, matching the other lookup methods, so the service caller
            ' sees the original exception.
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return ComboData
    End Function
    ' *************************************************************************************************************************
    ' SAVE DATA SECTION
    ' *************************************************************************************************************************
    Public Function SaveMaintenanceHeaderData(JSONDataStream As Stream _
                                       , sUserID As String _
                                       , sOrganisationID As String) As SQLResult Implements IPritetoMaintenanceService.SaveMaintenanceHeaderData
        ' Starts with default fields. WasSuccessful becomes 1 only after the procedure call
        ' returns, or 0 with a message when the body cannot be deserialised or the database call
        ' fails.
        Dim uSQLResult As New SQLResult

        Try
            ' Read Maintenance Header data from JSON data stream ...
            Dim sMaintenanceHeaderDataString As String = New StreamReader(JSONDataStream).ReadToEnd()

            'Deserialize the data recordset
            Dim serialiser As New JavaScriptSerializer
            ' JSON property names must match MaintenanceHeader's members for values to be filled,
            ' and unmatched names are ignored. A body that is not valid JSON makes Deserialize
            ' throw, and the Catch reports that as a failure result.
            Dim uMaintenanceHeader As MaintenanceHeader = serialiser.Deserialize(Of MaintenanceHeader)(sMaintenanceHeaderDataString)

            ' A null result, for example from a body consisting of the JSON literal null, is
            ' reported without resolving a database or opening a connection; the early Return
            ' still passes through the Finally.
            If uMaintenanceHeader Is Nothing Then
                uSQLResult.WasSuccessful = 0
                uSQLResult.Exception = "Unable to deserialize the JSON data."
                Return uSQLResult
            End If

            'The recordset was successfully deserialised into a MaintenanceHeader record
            'UI fields hydrate a single record object so no need for repeated INSERTS
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""
            ' The database is resolved only after the body has parsed, so a malformed body never
            ' reaches GetDatabaseDetails or opens a connection.
            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0

                ' Each header field is bound as a typed input parameter. A value that does not fit
                ' its declared ADO type makes the call fail, and the Catch reports that as a 0
                ' result with the exception text.
                .Parameters.Append(.CreateParameter("@JobID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceHeader.JobID))
                .Parameters.Append(.CreateParameter("@PitchTypeID", ADODB.DataTypeEnum.adTinyInt, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceHeader.PitchTypeID))
                ' Declared as varchar with size 8, so the procedure receives the estimated year as
                ' text rather than as a number.
                .Parameters.Append(.CreateParameter("@EstimatedYearBuilt", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 8, uMaintenanceHeader.EstimatedYearBuilt))
                ' The three free-text fields are each declared at 500 characters, the size passed
                ' to CreateParameter for each of them.
                .Parameters.Append(.CreateParameter("@ExtentofInstallation", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 500, uMaintenanceHeader.ExtentofInstallation))
                .Parameters.Append(.CreateParameter("@InspectionLimitations", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 500, uMaintenanceHeader.InspectionLimitations))
                .Parameters.Append(.CreateParameter("@SummaryOfCondition", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 500, uMaintenanceHeader.SummaryOfCondition))
                .Parameters.Append(.CreateParameter("@OverallAssessmentOfInstallation", ADODB.DataTypeEnum.adTinyInt, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceHeader.OverallAssessmentOfInstallation))
                ' TravelTime and WorkTime are bound as doubles, so fractional values such as 1.5
                ' reach the procedure without rounding.
                .Parameters.Append(.CreateParameter("@TravelTime", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceHeader.TravelTime))
                .Parameters.Append(.CreateParameter("@WorkTime", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceHeader.WorkTime))
                ' One call writes the whole header for the job; how an existing header with the
                ' same JobID is handled is decided inside the procedure.
                .CommandText = "Maintenance_SaveHeaderData"

                ' No result set is read back, so success here means only that Execute raised no
                ' error.
                .Execute()
            End With
            uSQLResult.WasSuccessful = 1
            uSQLResult.Exception = ""
        Catch ex As Exception
            ' With a nonzero Err.Number the error is turned into a 0 result carrying the exception
            ' text instead of propagating, which is what sets the save methods apart from the
            ' loaders.
            If Err.Number Then
                uSQLResult.WasSuccessful = 0
                uSQLResult.Exception = ex.Message
                Return uSQLResult
            End If
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return uSQLResult
    End Function
    Public Function SaveMaintenanceMastData(JSONDataStream As Stream _
                                       , sUserID As String _
                                       , sOrganisationID As String) As SQLResult Implements IPritetoMaintenanceService.SaveMaintenanceMastData
        Dim uSQLResult As New SQLResult

        Try
            ' Read Maintenance Mast data from JSON data stream ...
            Dim sMaintenanceMastDataString As String = New StreamReader(JSONDataStream).ReadToEnd()

            'Deserialize the data recordset
            Dim serialiser As New JavaScriptSerializer
            ' The mast body is deserialised the same way as the header, and a null result is
            ' reported before any database work is done.
            Dim uMaintenanceMast As MaintenanceMast = serialiser.Deserialize(Of MaintenanceMast)(sMaintenanceMastDataString)

            If uMaintenanceMast Is Nothing Then
                uSQLResult.WasSuccessful = 0
                uSQLResult.Exception = "Unable to deserialize the JSON data."
                Return uSQLResult
            End If

            'The recordset was successfully deserialised into a MaintenanceMast record
            'UI fields hydrate a single record object so no need for repeated INSERTS
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""
            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            ' The command is built only after the body has been validated as non-null, so no
            ' parameters are created from a missing mast.
            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0

                ' JobID and MastID identify which job and mast the values belong to; the ID the
                ' procedure reports back is read from NewMastID below.
                .Parameters.Append(.CreateParameter("@JobID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMast.JobID))
                .Parameters.Append(.CreateParameter("@MastID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMast.MastID))
                .Parameters.Append(.CreateParameter("@MastManufacturerID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMast.MastManufacturerID))
                ' YearNo is sent as varchar of size 8, although both mast loaders fall back to the
                ' number 0 when the YearNo column is null.
                .Parameters.Append(.CreateParameter("@YearNo", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 8, uMaintenanceMast.YearNo))
                .Parameters.Append(.CreateParameter("@MastTypeID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMast.MastTypeID))
                .Parameters.Append(.CreateParameter("@Height", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMast.Height))
                .Parameters.Append(.CreateParameter("@FixingBoltCentres", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMast.FixingBoltCentres))
                .Parameters.Append(.CreateParameter("@FixingBoltDiameter", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMast.FixingBoltDiameter))
                ' EarthingTypeID, LampTypeID and the two pitch position values are declared as
                ' one-byte adTinyInt, while the other IDs and measurements are full integers.
                .Parameters.Append(.CreateParameter("@EarthingTypeID", ADODB.DataTypeEnum.adTinyInt, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMast.EarthingTypeID))
                ' Impedance is the only double in the mast parameters, so a fractional reading is
                ' passed without rounding.
                .Parameters.Append(.CreateParameter("@Impedance", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMast.Impedance))
                .Parameters.Append(.CreateParameter("@FloodlightManufacturerID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMast.FloodlightManufacturerID))
                .Parameters.Append(.CreateParameter("@FloodlightModelID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMast.FloodlightModelID))
                .Parameters.Append(.CreateParameter("@LampTypeID", ADODB.DataTypeEnum.adTinyInt, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMast.LampTypeID))
                .Parameters.Append(.CreateParameter("@FloodlightQuantity", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMast.FloodlightQuantity))
                .Parameters.Append(.CreateParameter("@PitchPositionHeight", ADODB.DataTypeEnum.adTinyInt, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMast.PitchPositionHeight))
                .Parameters.Append(.CreateParameter("@PitchPositionWidth", ADODB.DataTypeEnum.adTinyInt, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMast.PitchPositionWidth))
                .Parameters.Append(.CreateParameter("@GridNumber", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMast.GridNumber))
                ' Notes may be up to 2000 characters, the largest text parameter sent by any of
                ' the save methods.
                .Parameters.Append(.CreateParameter("@Notes", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 2000, uMaintenanceMast.Notes))
                .CommandText = "Maintenance_SaveMastData"

                uRecordset = .Execute()
                ' NewMastID is read from the current row of the returned recordset, so the
                ' procedure must return a row with that column. A null value gives ReturnValue 0,
                ' and CInt converts any numeric column type to Integer.
                uSQLResult.ReturnValue = If(IsDBNull(uRecordset("NewMastID").Value), 0, CInt(uRecordset("NewMastID").Value))
            End With
            uRecordset = Nothing
            ' Success is set only after NewMastID has been read, so a failure to read it leaves
            ' WasSuccessful at 0 through the Catch.
            uSQLResult.WasSuccessful = 1
            uSQLResult.Exception = ""
        Catch ex As Exception
            If Err.Number Then
                uSQLResult.WasSuccessful = 0
                uSQLResult.Exception = ex.Message
                Return uSQLResult
            End If
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return uSQLResult
    End Function
    Public Function SaveMaintenanceMastItem(JSONDataStream As Stream _
                                       , sUserID As String _
                                       , sOrganisationID As String) As SQLResult Implements IPritetoMaintenanceService.SaveMaintenanceMastItem
        Dim uSQLResult As New SQLResult

        Try
            ' Read Maintenance Mast Item data from JSON data stream ...
            Dim sMaintenanceMastItemDataString As String = New StreamReader(JSONDataStream).ReadToEnd()

            'Deserialize the data recordset
            Dim serialiser As New JavaScriptSerializer
            ' Deserialised into a single MaintenanceMastItem; each call saves one item.
            Dim uMaintenanceMastItem As MaintenanceMastItem = serialiser.Deserialize(Of MaintenanceMastItem)(sMaintenanceMastItemDataString)

            ' An unparseable body returns this failure result before any connection is opened.
            If uMaintenanceMastItem Is Nothing Then
                uSQLResult.WasSuccessful = 0
                uSQLResult.Exception = "Unable to deserialize the JSON data."
                Return uSQLResult
            End If

            'The recordset was successfully deserialised into a MaintenanceMastItem record
            'UI fields hydrate a single record object so no need for repeated INSERTS
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""
            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0

                .Parameters.Append(.CreateParameter("@JobID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMastItem.JobID))
                .Parameters.Append(.CreateParameter("@MastID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMastItem.MastID))
                ' ItemID is bound as an integer, while both item loaders fall back to an empty
                ' string when ItemID is null.
                .Parameters.Append(.CreateParameter("@ItemID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMastItem.ItemID))
                .Parameters.Append(.CreateParameter("@Comment", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 500, uMaintenanceMastItem.Comment))
                .Parameters.Append(.CreateParameter("@ConditionCode", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, uMaintenanceMastItem.ConditionCode))
                .Parameters.Append(.CreateParameter("@Recommendation", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 500, uMaintenanceMastItem.Recommendation))
                ' ImageID and ImageID2 are text references up to 240 characters each, while the
                ' item loaders fall back to the number 0 for them on null.
                .Parameters.Append(.CreateParameter("@ImageID", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 240, uMaintenanceMastItem.ImageID))
                .Parameters.Append(.CreateParameter("@ImageID2", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 240, uMaintenanceMastItem.ImageID2))
                .CommandText = "Maintenance_SaveMastItemData"

                uRecordset = .Execute()
                ' The new item's ID comes from NewMastItemID in the first returned row; a null
                ' value gives 0, which callers can use to spot that no ID was reported.
                uSQLResult.ReturnValue = If(IsDBNull(uRecordset("NewMastItemID").Value), 0, CInt(uRecordset("NewMastItemID").Value))
            End With
            uRecordset = Nothing
            uSQLResult.WasSuccessful = 1
            uSQLResult.Exception = ""
        Catch ex As Exception
            ' Failures are returned as a 0 result with the message, so the HTTP call itself still
            ' succeeds and the client must check WasSuccessful.
            If Err.Number Then
                uSQLResult.WasSuccessful = 0
                uSQLResult.Exception = ex.Message
                Return uSQLResult
            End If
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return uSQLResult
    End Function
    ' *************************************************************************************************************************
    ' LOAD DATA SECTION
    ' *************************************************************************************************************************
    Public Function LoadMaintenanceHeaderRecord(sUserID As String _
                                       , sOrganisationID As String _
                                       , sJobID As String) As List(Of MaintenanceHeader) Implements IPritetoMaintenanceService.LoadMaintenanceHeaderRecord
        ' Every row the procedure returns for the job is kept in order, so the result is a list
        ' even though the call is made for one job.
        Dim TS_Headers As New List(Of MaintenanceHeader)

        Try
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""

            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' sJobID goes through Val, so a non-numeric job ID asks the procedure for job 0.
                .Parameters.Append(.CreateParameter("@JobID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sJobID)))
                .CommandText = "Maintenance_LoadHeaderData"

                uRecordset = .Execute
            End With
            While Not uRecordset.EOF
                Dim oHeader As New MaintenanceHeader
                ' Columns are read by name, so the procedure's result set must use exactly these
                ' column names or the read throws and is rethrown.
                oHeader.JobID = If(IsDBNull(uRecordset("JobID").Value), 0, uRecordset("JobID").Value)
                oHeader.PitchTypeID = If(IsDBNull(uRecordset("PitchTypeID").Value), 0, uRecordset("PitchTypeID").Value)
                ' Text columns fall back to an empty string on null and numeric columns to 0, with
                ' the fallback picked per column.
                oHeader.EstimatedYearBuilt = If(IsDBNull(uRecordset("EstimatedYearBuilt").Value), "", uRecordset("EstimatedYearBuilt").Value)
                oHeader.ExtentofInstallation = If(IsDBNull(uRecordset("ExtentofInstallation").Value), "", uRecordset("ExtentofInstallation").Value)
                oHeader.InspectionLimitations = If(IsDBNull(uRecordset("InspectionLimitations").Value), "", uRecordset("InspectionLimitations").Value)
                oHeader.SummaryOfCondition = If(IsDBNull(uRecordset("SummaryOfCondition").Value), 0, uRecordset("SummaryOfCondition").Value)
                oHeader.OverallAssessmentOfInstallation = If(IsDBNull(uRecordset("OverallAssessmentOfInstallation").Value), 0, uRecordset("OverallAssessmentOfInstallation").Value)
                ' TravelTime and WorkTime are copied as the database returns them, so fractional
                ' values saved as doubles come back intact.
                oHeader.TravelTime = If(IsDBNull(uRecordset("TravelTime").Value), 0, uRecordset("TravelTime").Value)
                oHeader.WorkTime = If(IsDBNull(uRecordset("WorkTime").Value), 0, uRecordset("WorkTime").Value)
                TS_Headers.Add(oHeader)
                uRecordset.MoveNext()
            End While
            uRecordset = Nothing
        Catch ex As Exception
            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return TS_Headers
    End Function
    Public Function LoadMaintenanceMastRecords(sUserID As String _
                                       , sOrganisationID As String _
                                       , sJobID As String) As List(Of MaintenanceMast) Implements IPritetoMaintenanceService.LoadMaintenanceMastRecords
        ' Collects every mast row for the job in the order the procedure returns them; empty when
        ' the job has no masts.
        Dim oAllMastRecords As New List(Of MaintenanceMast)

        Try
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""

            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' Only the job ID filters the masts, which is why this method returns all masts
                ' where LoadMaintenanceMastRecord returns one.
                .Parameters.Append(.CreateParameter("@JobID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sJobID)))
                .CommandText = "Maintenance_LoadMastRecords"

                uRecordset = .Execute
            End With
            While Not uRecordset.EOF
                Dim oMastRecord As New MaintenanceMast
                oMastRecord.JobID = If(IsDBNull(uRecordset("JobID").Value), 0, uRecordset("JobID").Value)
                oMastRecord.MastID = If(IsDBNull(uRecordset("MastID").Value), 0, uRecordset("MastID").Value)
                oMastRecord.MastManufacturerID = If(IsDBNull(uRecordset("MastManufacturerID").Value), 0, uRecordset("MastManufacturerID").Value)
                ' A null YearNo falls back to the number 0 even though the save sends it as text.
                oMastRecord.YearNo = If(IsDBNull(uRecordset("YearNo").Value), 0, uRecordset("YearNo").Value)
                oMastRecord.MastTypeID = If(IsDBNull(uRecordset("MastTypeID").Value), 0, uRecordset("MastTypeID").Value)
                oMastRecord.Height = If(IsDBNull(uRecordset("Height").Value), 0, uRecordset("Height").Value)
                oMastRecord.FixingBoltCentres = If(IsDBNull(uRecordset("FixingBoltCentres").Value), 0, uRecordset("FixingBoltCentres").Value)
                oMastRecord.FixingBoltDiameter = If(IsDBNull(uRecordset("FixingBoltDiameter").Value), 0, uRecordset("FixingBoltDiameter").Value)
                oMastRecord.EarthingTypeID = If(IsDBNull(uRecordset("EarthingTypeID").Value), 0, uRecordset("EarthingTypeID").Value)
                oMastRecord.Impedance = If(IsDBNull(uRecordset("Impedance").Value), 0, uRecordset("Impedance").Value)
                ' This procedure's rows name the floodlight columns FloodManufacturerID and
                ' FloodModelID, while LoadMaintenanceMastRecord reads FloodlightManufacturerID and
                ' FloodlightModelID, so each method must match its own procedure's column names.
                oMastRecord.FloodlightManufacturerID = If(IsDBNull(uRecordset("FloodManufacturerID").Value), 0, uRecordset("FloodManufacturerID").Value)
                oMastRecord.FloodlightModelID = If(IsDBNull(uRecordset("FloodModelID").Value), 0, uRecordset("FloodModelID").Value)
                oMastRecord.LampTypeID = If(IsDBNull(uRecordset("LampTypeID").Value), 0, uRecordset("LampTypeID").Value)
                oMastRecord.FloodlightQuantity = If(IsDBNull(uRecordset("FloodlightQuantity").Value), 0, uRecordset("FloodlightQuantity").Value)
                oMastRecord.PitchPositionHeight = If(IsDBNull(uRecordset("PitchPositionHeight").Value), 0, uRecordset("PitchPositionHeight").Value)
                oMastRecord.PitchPositionWidth = If(IsDBNull(uRecordset("PitchPositionWidth").Value), 0, uRecordset("PitchPositionWidth").Value)
                oMastRecord.GridNumber = If(IsDBNull(uRecordset("GridNumber").Value), 0, uRecordset("GridNumber").Value)
                ' Notes is the one mast text field here, so it alone falls back to an empty string
                ' rather than 0.
                oMastRecord.Notes = If(IsDBNull(uRecordset("Notes").Value), "", uRecordset("Notes").Value)
                oAllMastRecords.Add(oMastRecord)
                uRecordset.MoveNext()
            End While
            uRecordset = Nothing
        Catch ex As Exception
            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return oAllMastRecords
    End Function
    Public Function LoadMaintenanceMastRecord(sUserID As String _
                                       , sOrganisationID As String _
                                       , sJobID As String _
                                       , sMastID As String) As List(Of MaintenanceMast) Implements IPritetoMaintenanceService.LoadMaintenanceMastRecord
        ' Filters by both JobID and MastID but still returns a list, which is empty when no mast
        ' matches.
        Dim oAllMastRecords As New List(Of MaintenanceMast)

        Try
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""

            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                .Parameters.Append(.CreateParameter("@JobID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sJobID)))
                ' Both IDs go through Val, so an empty mast ID asks the procedure for mast 0 of
                ' the job.
                .Parameters.Append(.CreateParameter("@MastID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sMastID)))
                .CommandText = "Maintenance_LoadMastRecord"

                uRecordset = .Execute
            End With
            While Not uRecordset.EOF
                Dim oMastRecord As New MaintenanceMast
                oMastRecord.JobID = If(IsDBNull(uRecordset("JobID").Value), 0, uRecordset("JobID").Value)
                oMastRecord.MastID = If(IsDBNull(uRecordset("MastID").Value), 0, uRecordset("MastID").Value)
                oMastRecord.MastManufacturerID = If(IsDBNull(uRecordset("MastManufacturerID").Value), 0, uRecordset("MastManufacturerID").Value)
                oMastRecord.YearNo = If(IsDBNull(uRecordset("YearNo").Value), 0, uRecordset("YearNo").Value)
                oMastRecord.MastTypeID = If(IsDBNull(uRecordset("MastTypeID").Value), 0, uRecordset("MastTypeID").Value)
                oMastRecord.Height = If(IsDBNull(uRecordset("Height").Value), 0, uRecordset("Height").Value)
                oMastRecord.FixingBoltCentres = If(IsDBNull(uRecordset("FixingBoltCentres").Value), 0, uRecordset("FixingBoltCentres").Value)
                oMastRecord.FixingBoltDiameter = If(IsDBNull(uRecordset("FixingBoltDiameter").Value), 0, uRecordset("FixingBoltDiameter").Value)
                oMastRecord.EarthingTypeID = If(IsDBNull(uRecordset("EarthingTypeID").Value), 0, uRecordset("EarthingTypeID").Value)
                oMastRecord.Impedance = If(IsDBNull(uRecordset("Impedance").Value), 0, uRecordset("Impedance").Value)
                oMastRecord.LampTypeID = If(IsDBNull(uRecordset("LampTypeID").Value), 0, uRecordset("LampTypeID").Value)
                ' Reads FloodlightManufacturerID and FloodlightModelID by these full names, which
                ' this procedure's result set must provide.
                oMastRecord.FloodlightManufacturerID = If(IsDBNull(uRecordset("FloodlightManufacturerID").Value), 0, uRecordset("FloodlightManufacturerID").Value)
                oMastRecord.FloodlightModelID = If(IsDBNull(uRecordset("FloodlightModelID").Value), 0, uRecordset("FloodlightModelID").Value)
                oMastRecord.FloodlightQuantity = If(IsDBNull(uRecordset("FloodlightQuantity").Value), 0, uRecordset("FloodlightQuantity").Value)
                oMastRecord.PitchPositionHeight = If(IsDBNull(uRecordset("PitchPositionHeight").Value), 0, uRecordset("PitchPositionHeight").Value)
                oMastRecord.PitchPositionWidth = If(IsDBNull(uRecordset("PitchPositionWidth").Value), 0, uRecordset("PitchPositionWidth").Value)
                oMastRecord.GridNumber = If(IsDBNull(uRecordset("GridNumber").Value), 0, uRecordset("GridNumber").Value)
                ' The record is built from the same fields as in LoadMaintenanceMastRecords, so
                ' both loaders return the same MaintenanceMast shape.
                oMastRecord.Notes = If(IsDBNull(uRecordset("Notes").Value), "", uRecordset("Notes").Value)
                oAllMastRecords.Add(oMastRecord)
                uRecordset.MoveNext()
            End While
            uRecordset = Nothing
        Catch ex As Exception
            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return oAllMastRecords
    End Function
    Public Function LoadMaintenanceMastItemRecords(sUserID As String _
                                       , sOrganisationID As String _
                                       , sJobID As String _
                                       , sMastID As String) As List(Of MaintenanceMastItem) Implements IPritetoMaintenanceService.LoadMaintenanceMastItemRecords
        ' Returns every item of one mast within one job, in the order the procedure gives them.
        Dim oAllMastItemRecords As New List(Of MaintenanceMastItem)

        Try
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""

            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                .Parameters.Append(.CreateParameter("@JobID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sJobID)))
                ' Items are scoped by both job and mast, so the same mast ID under a different job
                ' returns a different set.
                .Parameters.Append(.CreateParameter("@MastID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sMastID)))
                .CommandText = "Maintenance_LoadMastItemRecords"

                uRecordset = .Execute
            End With
            While Not uRecordset.EOF
                Dim oMastItemRecord As New MaintenanceMastItem
                oMastItemRecord.JobID = If(IsDBNull(uRecordset("JobID").Value), 0, uRecordset("JobID").Value)
                oMastItemRecord.MastID = If(IsDBNull(uRecordset("MastID").Value), 0, uRecordset("MastID").Value)
                ' ItemID and Comment fall back to an empty string on null, while ConditionCode,
                ' Recommendation and both image fields fall back to 0.
                oMastItemRecord.ItemID = If(IsDBNull(uRecordset("ItemID").Value), "", uRecordset("ItemID").Value)
                oMastItemRecord.Comment = If(IsDBNull(uRecordset("Comment").Value), "", uRecordset("Comment").Value)
                oMastItemRecord.ConditionCode = If(IsDBNull(uRecordset("ConditionCode").Value), 0, uRecordset("ConditionCode").Value)
                oMastItemRecord.Recommendation = If(IsDBNull(uRecordset("Recommendation").Value), 0, uRecordset("Recommendation").Value)
                ' The image references come back as stored; a null becomes 0 rather than an empty
                ' string.
                oMastItemRecord.ImageID = If(IsDBNull(uRecordset("ImageID").Value), 0, uRecordset("ImageID").Value)
                oMastItemRecord.ImageID2 = If(IsDBNull(uRecordset("ImageID2").Value), 0, uRecordset("ImageID2").Value)
                oAllMastItemRecords.Add(oMastItemRecord)
                uRecordset.MoveNext()
            End While
            uRecordset = Nothing
        Catch ex As Exception
            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return oAllMastItemRecords
    End Function
    Public Function LoadMaintenanceMastItemRecord(sUserID As String _
                                       , sOrganisationID As String _
                                       , sJobID As String _
                                       , sMastID As String _
                                       , sItemID As String) As List(Of MaintenanceMastItem) Implements IPritetoMaintenanceService.LoadMaintenanceMastItemRecord
        ' Narrows to a single item by job, mast and item ID; the list is empty when nothing
        ' matches.
        Dim oAllMastItemRecords As New List(Of MaintenanceMastItem)

        Try
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""

            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                .Parameters.Append(.CreateParameter("@JobID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sJobID)))
                .Parameters.Append(.CreateParameter("@MastID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sMastID)))
                ' The item key is bound as @ItemID here, while RemoveMastItem sends the same kind
                ' of key as @MastItemID.
                .Parameters.Append(.CreateParameter("@ItemID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sItemID)))
                .CommandText = "Maintenance_LoadMastItemRecord"

                uRecordset = .Execute
            End With
            ' Rows are mapped exactly as in LoadMaintenanceMastItemRecords, so both item loaders
            ' return the same field values for a given row.
            While Not uRecordset.EOF
                Dim oMastItemRecord As New MaintenanceMastItem
                oMastItemRecord.JobID = If(IsDBNull(uRecordset("JobID").Value), 0, uRecordset("JobID").Value)
                oMastItemRecord.MastID = If(IsDBNull(uRecordset("MastID").Value), 0, uRecordset("MastID").Value)
                oMastItemRecord.ItemID = If(IsDBNull(uRecordset("ItemID").Value), "", uRecordset("ItemID").Value)
                oMastItemRecord.Comment = If(IsDBNull(uRecordset("Comment").Value), "", uRecordset("Comment").Value)
                oMastItemRecord.ConditionCode = If(IsDBNull(uRecordset("ConditionCode").Value), 0, uRecordset("ConditionCode").Value)
                oMastItemRecord.Recommendation = If(IsDBNull(uRecordset("Recommendation").Value), 0, uRecordset("Recommendation").Value)
                oMastItemRecord.ImageID = If(IsDBNull(uRecordset("ImageID").Value), 0, uRecordset("ImageID").Value)
                oMastItemRecord.ImageID2 = If(IsDBNull(uRecordset("ImageID2").Value), 0, uRecordset("ImageID2").Value)
                oAllMastItemRecords.Add(oMastItemRecord)
                uRecordset.MoveNext()
            End While
            uRecordset = Nothing
        Catch ex As Exception
            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            Throw
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return oAllMastItemRecords
    End Function
    ' *************************************************************************************************************************
    ' REPLICATE AND REMOVE DATA SECTION
    ' *************************************************************************************************************************
    Public Function ReplicateMast(sUserID As String _
                                       , sOrganisationID As String _
                                       , sJobID As String _
                                       , sMastID As String) As SQLResult Implements IPritetoMaintenanceService.ReplicateMast
        ' Reports 1 with the new mast ID in ReturnValue, or 0 with the exception text when the
        ' copy fails.
        Dim uSQLResult As New SQLResult

        Try
            Dim uRecordset As ADODB.Recordset
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""
            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                .Parameters.Append(.CreateParameter("@JobID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sJobID)))
                ' The mast to copy is chosen by job and mast ID; Val makes non-numeric IDs 0, and
                ' the procedure decides what that means.
                .Parameters.Append(.CreateParameter("@MastID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sMastID)))
                .CommandText = "Maintenance_ReplicateMast"
                uRecordset = .Execute
                ' The copy's ID comes back in NewMastID on the first returned row; ReturnValue is
                ' 0 when that column is null.
                uSQLResult.ReturnValue = If(IsDBNull(uRecordset("NewMastID").Value), 0, CInt(uRecordset("NewMastID").Value))
            End With
            uRecordset = Nothing
            ' Set only after the new ID has been read, so an error while reading it is reported
            ' through the Catch as a failure.
            uSQLResult.WasSuccessful = 1
            uSQLResult.Exception = ""
        Catch ex As Exception
            If Err.Number Then
                uSQLResult.WasSuccessful = 0
                uSQLResult.Exception = ex.Message
                Return uSQLResult
            End If
        Finally
            If bConnection Then CloseConnection()
        End Try
        Return uSQLResult
    End Function
    Public Function RemoveMast(sUserID As String _
                                       , sOrganisationID As String _
                                       , sJobID As String _
                                       , sMastID As String) As SQLResult Implements IPritetoMaintenanceService.RemoveMast
        ' Returns only success or failure; no ID or row count is reported for a delete.
        Dim uSQLResult As New SQLResult

        Try
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""
            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                .Parameters.Append(.CreateParameter("@JobID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sJobID)))
                ' The mast is identified by job and mast ID together, both converted with Val.
                .Parameters.Append(.CreateParameter("@MastID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sMastID)))
                ' Whether the mast's items are removed with it is decided inside the procedure;
                ' this method makes no separate call to remove them.
                .CommandText = "Maintenance_RemoveMast"

                ' Nothing is read back, so a call that matched no mast still reports success as
                ' long as the procedure raises no error.
                .Execute()
            End With
            uSQLResult.WasSuccessful = 1
            uSQLResult.Exception = ""
        Catch ex As Exception
            If Err.Number Then
                uSQLResult.WasSuccessful = 0
                uSQLResult.Exception = ex.Message
                Return uSQLResult
            End If
        Finally
            ' The early Return in the Catch still runs this Finally, so a connection opened here
            ' is closed on the failure path.
            If bConnection Then CloseConnection()
        End Try
        Return uSQLResult
    End Function
    Public Function RemoveMastItem(sUserID As String _
                                       , sOrganisationID As String _
                                       , sJobID As String _
                                       , sMastID As String _
                                       , sMastItemID As String) As SQLResult Implements IPritetoMaintenanceService.RemoveMastItem
        ' Follows the same result pattern as RemoveMast, 1 on success or 0 with the message.
        Dim uSQLResult As New SQLResult

        Try
            Dim sDatabase As String = ""
            Dim sDatabaseUser As String = ""
            GetDatabaseDetails(sDatabase, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabase, sDatabaseUser)
                bConnection = True
            End If

            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                .Parameters.Append(.CreateParameter("@JobID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sJobID)))
                .Parameters.Append(.CreateParameter("@MastID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sMastID)))
                ' The item is addressed by job, mast and item ID together, each passed through
                ' Val, so a non-numeric part becomes 0.
                .Parameters.Append(.CreateParameter("@MastItemID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sMastItemID)))
                .CommandText = "Maintenance_RemoveMastItem"

                ' Execute is called without reading any result, so the outcome rests only on
                ' whether an error was raised.
                .Execute()
            End With
            uSQLResult.WasSuccessful = 1
            uSQLResult.Exception = ""
        Catch ex As Exception
            ' A database error is turned into a failure result instead of an exception, matching
            ' the other delete and save methods.
            If Err.Number Then
                uSQLResult.WasSuccessful = 0
                uSQLResult.Exception = ex.Message
                Return uSQLResult
            End If
        Finally
            If bConnection Then CloseConnection()
        End Try
        ' Reached on success, with WasSuccessful set to 1 and an empty Exception string.
        Return uSQLResult
    End Function
End Class
