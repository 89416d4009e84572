Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports ADODB
Imports BCrypt

''' <summary>
''' Each public method opens its own connection when uDBase is Nothing, builds a fresh ADODB
''' stored-procedure command and, in its Finally block, closes the connection when bConnection is
''' True. Nearly every data call first asks GetDatabaseDetails which database and user the caller's
''' organisation maps to, and only then opens that database.
''' </summary>
Public Class TimesheetService
    Implements ITimesheetService

    ''' <summary>
    ''' Reads timesheet log rows for a user from the organisation's own database. Every row becomes
    ''' one Timesheet, in the order the recordset returns them. Any failure is written to the
    ''' console and rethrown to the caller, so no partial list is ever returned.
    ''' </summary>
    Public Function GetTimesheetRecord(ByVal sUserID As String, ByVal sOrganisationID As String) As List(Of Timesheet) Implements ITimesheetService.GetTimesheetRecord

        Dim listTimesheet As List(Of Timesheet) = New List(Of Timesheet)()

        Try

            Dim uRs As Recordset

            Dim sDatabaseName As String = ""
            Dim sDatabaseUser As String = ""

            ' This lookup must run first. The database name and user it fills in are what
            ' OpenConnection needs below. It opens and may close a connection of its own before
            ' this method opens the organisation's one.
            Call GetDatabaseDetails(sDatabaseName, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabaseName, sDatabaseUser)
                bConnection = True
            End If

            'Lets my code reference the stored procedure
            uCommand = New ADODB.Command()

            With uCommand

                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                ' In ADO a CommandTimeout of 0 means no timeout, so a slow procedure blocks this
                ' call for as long as it runs.
                .CommandTimeout = 0

                ' Val reads the leading number in the string and gives 0 when there is none. For
                ' example "42" becomes 42, "42abc" becomes 42 and "" or "abc" becomes 0, so bad
                ' IDs reach the procedure as 0 instead of raising an error.
                .Parameters.Append(.CreateParameter("@UserID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sUserID)))
                .Parameters.Append(.CreateParameter("@OrganisationID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sOrganisationID)))

                .CommandText = "TimeSheet_LoadRecord"

                uRs = .Execute()

            End With

            ' An empty result ends the loop at once and returns an empty list, not Nothing.
            Do While Not uRs.EOF

                Dim timesheet As Timesheet = New Timesheet()

                ' A NULL column is mapped to 0 for numeric fields and to "" for text-like fields,
                ' so no DBNull ever reaches the returned objects.
                timesheet.LogID = If(IsDBNull(uRs.Fields("LogID").Value), 0, uRs.Fields("LogID").Value)
                timesheet.UserID = If(IsDBNull(uRs.Fields("UserID").Value), 0, uRs.Fields("UserID").Value)
                timesheet.OrganisationID = If(IsDBNull(uRs.Fields("OrganisationID").Value), 0, uRs.Fields("OrganisationID").Value)
                timesheet.ActionDate = If(IsDBNull(uRs.Fields("ActionDate").Value), "", uRs.Fields("ActionDate").Value)
                timesheet.ActionTime = If(IsDBNull(uRs.Fields("ActionTime").Value), "", uRs.Fields("ActionTime").Value)
                ' The Action property is filled from the ActionID column.
                timesheet.Action = If(IsDBNull(uRs.Fields("ActionID").Value), "", uRs.Fields("ActionID").Value)
                timesheet.Latitude = If(IsDBNull(uRs.Fields("Latitude").Value), "", uRs.Fields("Latitude").Value)
                timesheet.Longitude = If(IsDBNull(uRs.Fields("Longitude").Value), "", uRs.Fields("Longitude").Value)

                listTimesheet.Add(timesheet)

                uRs.MoveNext()

            Loop

            uRs = Nothing

        Catch ex As Exception

            ' Inside a Catch the VB Err object normally carries a non-zero number, so the message
            ' is logged before the exception is rethrown.
            If Err.Number <> 0 Then
                Console.WriteLine(ex.Message)
            End If
            ' Throw rethrows the same exception with its stack trace. The Finally block still runs
            ' first and closes the connection.
            Throw

        Finally

            If bConnection = True Then
                CloseConnection()
            End If

        End Try

        Return listTimesheet

    End Function


    ''' <summary>
    ''' Saves one timesheet entry posted as a JSON body. Failures come back as an SQLResult with
    ''' WasSuccessful "0" and the message, not as an exception.
    ''' </summary>
    Public Function NewTimeSheetRecord(ByVal JSONDataStream As System.IO.Stream) As SQLResult Implements ITimesheetService.NewTimeSheetRecord

        Dim sqlresult As SQLResult = New SQLResult()

        Try

            ' The whole request stream is read into memory as text before it is parsed.
            Dim sData As String = New StreamReader(JSONDataStream).ReadToEnd()

            Dim jds As System.Web.Script.Serialization.JavaScriptSerializer = New System.Web.Script.Serialization.JavaScriptSerializer()
            ' JavaScriptSerializer maps JSON keys onto the Timesheet properties by name. Malformed
            ' JSON throws and is reported through the Catch below.
            Dim timesheet As Timesheet = jds.Deserialize(Of Timesheet)(sData)

            ' A null result, such as a body containing only "null", is rejected before any
            ' database work is done.
            If timesheet Is Nothing Then

                sqlresult.WasSuccessful = "0"
                sqlresult.Exception = "Unable to deserialize the JSON data."

                Return sqlresult

            End If

            Dim sDatabaseName As String = ""
            Dim sDatabaseUser As String = ""

            ' UserID and OrganisationID from the posted body select the target database, just as
            ' the query-string IDs do in the read methods.
            Call GetDatabaseDetails(sDatabaseName, sDatabaseUser, CStr(timesheet.UserID), CStr(timesheet.OrganisationID))

            If uDBase Is Nothing Then
                OpenConnection(sDatabaseName, sDatabaseUser)
                bConnection = True
            End If

            'Lets my code reference the stored procedure
            uCommand = New ADODB.Command()

            With uCommand

                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0

                ' LogID is always sent as 0, so the log ID in the posted body is never passed on.
                .Parameters.Append(.CreateParameter("@LogID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 32, 0))
                .Parameters.Append(.CreateParameter("@UserID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 32, Val(timesheet.UserID)))
                .Parameters.Append(.CreateParameter("@OrganisationID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 32, Val(timesheet.OrganisationID)))
                ' ActionDate and ActionTime are handed to ADO as they arrived from the JSON. If
                ' they cannot be converted to a date or time, the failure surfaces when the
                ' parameter is created or executed.
                .Parameters.Append(.CreateParameter("@ActionDate", ADODB.DataTypeEnum.adDate, ADODB.ParameterDirectionEnum.adParamInput, 32, timesheet.ActionDate))
                .Parameters.Append(.CreateParameter("@ActionTime", ADODB.DataTypeEnum.adDBTime, ADODB.ParameterDirectionEnum.adParamInput, 0, timesheet.ActionTime))
                ' adTinyInt only holds 0 to 255. An Action value outside that range fails here and
                ' is returned as an error result.
                .Parameters.Append(.CreateParameter("@Action", ADODB.DataTypeEnum.adTinyInt, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(timesheet.Action)))
                .Parameters.Append(.CreateParameter("@Latitude", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(timesheet.Latitude)))
                .Parameters.Append(.CreateParameter("@Longtitude", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(timesheet.Longitude)))

                .CommandText = "TimeSheet_SaveRecord"
                .Execute()

            End With

            ' Success is reported only when Execute returns without an exception. The procedure's
            ' own result is not inspected.
            sqlresult.WasSuccessful = "1"
            sqlresult.Exception = ""

        Catch ex As Exception

            ' When Err.Number is 0 the result is left as the caller first built it and is returned
            ' after the Finally block.
            If Err.Number <> 0 Then


                sqlresult.WasSuccessful = "0"
                sqlresult.Exception = ex.Message

                ' This early Return still runs the Finally block, so the connection is closed
                ' before the result reaches the caller.
                Return sqlresult

            End If

        Finally

            If bConnection = True Then
                CloseConnection()
            End If

        End Try

        Return sqlresult

    End Function

    ''' <summary>
    ''' Checks an email address and password against the stored hash. On a match it returns "OK"
    ''' with the user and organisation IDs. Every failure, including exceptions, comes back as
    ''' "FAIL" and is never thrown.
    ''' </summary>
    Public Function ValidateLogin(ByVal sEmailAddress As String, ByVal sPassword As String) As LoginResult Implements ITimesheetService.ValidateLogin

        Dim loginresult As LoginResult = New LoginResult()
        Dim sPasswordInDatabase As String = ""

        Try

            ' Login opens the default connection with no arguments, because the user's own
            ' database is not yet known at this point.
            If uDBase Is Nothing Then
                OpenConnection()
                bConnection = True
            End If

            'Lets my code reference the stored procedure
            uCommand = New ADODB.Command()

            Dim uRs As Recordset

            With uCommand

                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0

                ' The email is sent as an adVarChar parameter of size 200, not joined into SQL
                ' text.
                .Parameters.Append(.CreateParameter("@EmailAddress", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 200, sEmailAddress))

                .CommandText = "UserDetails_GetLoginDetails"

                uRs = .Execute()

            End With

            ' If several rows match the email, each row overwrites the previous one, so the last
            ' row's password and IDs win.
            Do While Not uRs.EOF
                sPasswordInDatabase = If(IsDBNull(uRs.Fields("UserPassword").Value), "", uRs.Fields("UserPassword").Value)
                loginresult.UserID = If(IsDBNull(uRs.Fields("UserID").Value), 0, uRs.Fields("UserID").Value)
                loginresult.OrganisationID = If(IsDBNull(uRs.Fields("OrganisationID").Value), 0, uRs.Fields("OrganisationID").Value)
                uRs.MoveNext()
            Loop

            uRs = Nothing

            ' No matching row leaves the stored password empty, which is treated as a failed
            ' login.
            If sPasswordInDatabase <> "" Then

                ' Substring(0, 4) throws when the stored value is shorter than four characters.
                ' The Catch below then reports that exception's message as a FAIL.
                If sPasswordInDatabase.Substring(0, 4) = "$2y$" Then
                    ' Mid$ positions start at 1, so this replaces the third character. For example
                    ' "$2y$10$..." becomes "$2a$10$...", giving the "$2a$" prefix that
                    ' BCrypt.Verify is then given.
                    Mid$(sPasswordInDatabase, 3, 1) = "a"
                End If

                ' The plain password is first turned into a 128-character lowercase SHA-512 hex
                ' string, and that string is checked against the bcrypt hash. Stored hashes must
                ' therefore have been made from the same hex form.
                If BCrypt.Net.BCrypt.Verify(SHA512Hash(sPassword), sPasswordInDatabase) Then
                    loginresult.WasSuccessful = "OK"
                    loginresult.StatusDescription = "User credentials match"
                Else
                    loginresult.WasSuccessful = "FAIL"
                    loginresult.StatusDescription = "Failed to authorize user"
                End If

            Else
                ' An unknown email and a wrong password give the same status text.
                loginresult.WasSuccessful = "FAIL"
                loginresult.StatusDescription = "Failed to authorize user"
            End If

        Catch ex As Exception

            If Err.Number <> 0 Then
                Console.WriteLine(ex.Message)
            End If
            ' Unlike the data methods, login never rethrows: the exception message becomes the
            ' StatusDescription.
            loginresult.WasSuccessful = "FAIL"
            loginresult.StatusDescription = ex.Message

        Finally

            If bConnection = True Then
                CloseConnection()
            End If

        End Try

        Return loginresult

    End Function

    ''' <summary>
    ''' Lists the jobs linked to a user. OrganisationID is used only to find the database and is not
    ''' passed to the procedure.
    ''' </summary>
    Public Function GetJobsByUser(ByVal sUserID As String, ByVal sOrganisationID As String) As List(Of Job) Implements ITimesheetService.GetJobsByUser

        Dim listJob As List(Of Job) = New List(Of Job)()

        Try

            Dim uRs As Recordset

            Dim sDatabaseName As String = ""
            Dim sDatabaseUser As String = ""

            Call GetDatabaseDetails(sDatabaseName, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabaseName, sDatabaseUser)
                bConnection = True
            End If

            'Lets my code reference the stored procedure
            uCommand = New ADODB.Command()

            With uCommand

                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0

                .Parameters.Append(.CreateParameter("@UserID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sUserID)))

                .CommandText = "Job_LoadRecordByUserID"

                uRs = .Execute()

            End With

            Do While Not uRs.EOF

                Dim job As Job = New Job()

                ' The procedure returns generic ID and Value columns, which become JobID and
                ' JobTitle.
                job.JobID = If(IsDBNull(uRs.Fields("ID").Value), 0, uRs.Fields("ID").Value)
                ' A NULL title is replaced by the number 0 rather than an empty string.
                job.JobTitle = If(IsDBNull(uRs.Fields("Value").Value), 0, uRs.Fields("Value").Value)

                listJob.Add(job)

                uRs.MoveNext()

            Loop

            uRs = Nothing

        Catch ex As Exception

            If Err.Number <> 0 Then
                Console.WriteLine(ex.Message)
            End If
            Throw

        Finally

            If bConnection = True Then
                CloseConnection()
            End If

        End Try

        Return listJob

    End Function

    ''' <summary>
    ''' Loads the engineer time rows for one job, user and date. OrganisationID is used only to
    ''' select the database.
    ''' </summary>
    Public Function GetTimesheetDetails(ByVal sUserID As String, ByVal sOrganisationID As String, ByVal sJobID As String, ByVal sDate As String) As List(Of JobEngineerTime) Implements ITimesheetService.GetTimesheetDetails

        Dim listJobEngineerTimes As List(Of JobEngineerTime) = New List(Of JobEngineerTime)()

        Try

            Dim uRs As Recordset

            ' The date string is parsed with the current culture before any connection is opened.
            ' An unparseable date therefore throws a FormatException that is rethrown, and no
            ' database call is made.
            Dim dDate As Date = Convert.ToDateTime(sDate)

            Dim sDatabaseName As String = ""
            Dim sDatabaseUser As String = ""

            Call GetDatabaseDetails(sDatabaseName, sDatabaseUser, sUserID, sOrganisationID)

            If uDBase Is Nothing Then
                OpenConnection(sDatabaseName, sDatabaseUser)
                bConnection = True
            End If

            'Lets my code reference the stored procedure
            uCommand = New ADODB.Command()

            With uCommand

                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0

                ' Parameters are appended in the order JobID, UserID, Date.
                .Parameters.Append(.CreateParameter("@JobID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sJobID)))
                .Parameters.Append(.CreateParameter("@UserID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sUserID)))
                .Parameters.Append(.CreateParameter("@Date", ADODB.DataTypeEnum.adDate, ADODB.ParameterDirectionEnum.adParamInput, 0, dDate))

                .CommandText = "JobEngineerTime_LoadRecord"

                uRs = .Execute()

            End With

            ' Each row's NULL numeric columns become 0 and a NULL BriefNotes becomes "".
            Do While Not uRs.EOF

                Dim jobEngineerTime As JobEngineerTime = New JobEngineerTime()

                jobEngineerTime.JobID = If(IsDBNull(uRs.Fields("JobID").Value), 0, uRs.Fields("JobID").Value)
                jobEngineerTime.UserID = If(IsDBNull(uRs.Fields("UserID").Value), 0, uRs.Fields("UserID").Value)
                jobEngineerTime.YearNo = If(IsDBNull(uRs.Fields("YearNo").Value), 0, uRs.Fields("YearNo").Value)
                jobEngineerTime.WeekNo = If(IsDBNull(uRs.Fields("WeekNo").Value), 0, uRs.Fields("WeekNo").Value)
                jobEngineerTime.DayNo = If(IsDBNull(uRs.Fields("DayNo").Value), 0, uRs.Fields("DayNo").Value)
                jobEngineerTime.TaskNo = If(IsDBNull(uRs.Fields("TaskNo").Value), 0, uRs.Fields("TaskNo").Value)
                ' SaveDateTime is set to 0 when the column is NULL, so readers of this field must
                ' handle that value.
                jobEngineerTime.SaveDateTime = If(IsDBNull(uRs.Fields("SaveDateTime").Value), 0, uRs.Fields("SaveDateTime").Value)
                jobEngineerTime.NumberOfPeople = If(IsDBNull(uRs.Fields("NumberOfPeople").Value), 0, uRs.Fields("NumberOfPeople").Value)
                jobEngineerTime.HoursNormal = If(IsDBNull(uRs.Fields("HoursNormal").Value), 0, uRs.Fields("HoursNormal").Value)
                jobEngineerTime.RateNormal = If(IsDBNull(uRs.Fields("RateNormal").Value), 0, uRs.Fields("RateNormal").Value)
                jobEngineerTime.HoursOvertime = If(IsDBNull(uRs.Fields("HoursOvertime").Value), 0, uRs.Fields("HoursOvertime").Value)
                jobEngineerTime.RateOvertime = If(IsDBNull(uRs.Fields("RateOvertime").Value), 0, uRs.Fields("RateOvertime").Value)
                jobEngineerTime.HoursDouble = If(IsDBNull(uRs.Fields("HoursDouble").Value), 0, uRs.Fields("HoursDouble").Value)
                jobEngineerTime.RateDouble = If(IsDBNull(uRs.Fields("RateDouble").Value), 0, uRs.Fields("RateDouble").Value)
                jobEngineerTime.Expenses = If(IsDBNull(uRs.Fields("Expenses").Value), 0, uRs.Fields("Expenses").Value)
                jobEngineerTime.Subsistence = If(IsDBNull(uRs.Fields("Subsistence").Value), 0, uRs.Fields("Subsistence").Value)
                jobEngineerTime.Mileage = If(IsDBNull(uRs.Fields("Mileage").Value), 0, uRs.Fields("Mileage").Value)
                jobEngineerTime.BriefNotes = If(IsDBNull(uRs.Fields("BriefNotes").Value), "", uRs.Fields("BriefNotes").Value)

                listJobEngineerTimes.Add(jobEngineerTime)

                uRs.MoveNext()

            Loop

            uRs = Nothing

        Catch ex As Exception

            If Err.Number <> 0 Then
                Console.WriteLine(ex.Message)
            End If
            Throw

        Finally

            If bConnection = True Then
                CloseConnection()
            End If

        End Try

        Return listJobEngineerTimes

    End Function


    ''' <summary>
    ''' Saves one job engineer time entry posted as JSON and reports the outcome in an SQLResult, in
    ''' the same way as NewTimeSheetRecord.
    ''' </summary>
    Public Function SaveTimesheetDetails(ByVal JSONDataStream As System.IO.Stream) As SQLResult Implements ITimesheetService.SaveTimesheetDetails

        Dim sqlresult As SQLResult = New SQLResult()

        Try

            Dim sData As String = New StreamReader(JSONDataStream).ReadToEnd()

            Dim jds As System.Web.Script.Serialization.JavaScriptSerializer = New System.Web.Script.Serialization.JavaScriptSerializer()
            ' The JSON keys must match the JobEngineerTime property names, including DTDate and
            ' MarkAsCompleted, which this method reads below.
            Dim jobEngineerTime As JobEngineerTime = jds.Deserialize(Of JobEngineerTime)(sData)

            If jobEngineerTime Is Nothing Then

                sqlresult.WasSuccessful = "0"
                sqlresult.Exception = "Unable to deserialize the JSON data."

                Return sqlresult

            End If

            ' DTDate is parsed after the null check but before any connection. A bad date is
            ' caught and returned as WasSuccessful "0".
            Dim dDate As Date = Convert.ToDateTime(jobEngineerTime.DTDate)
            Dim sDatabaseName As String = ""
            Dim sDatabaseUser As String = ""

            ' The user and organisation in the body choose the database the entry is written to.
            Call GetDatabaseDetails(sDatabaseName, sDatabaseUser, CStr(jobEngineerTime.UserID), CStr(jobEngineerTime.OrganisationID))

            If uDBase Is Nothing Then
                OpenConnection(sDatabaseName, sDatabaseUser)
                bConnection = True
            End If

            'Lets my code reference the stored procedure
            uCommand = New ADODB.Command()

            With uCommand

                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0

                ' Every numeric field passes through Val, so missing or non-numeric values are
                ' saved as 0 rather than rejected.
                .Parameters.Append(.CreateParameter("@JobID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(jobEngineerTime.JobID)))
                .Parameters.Append(.CreateParameter("@UserID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(jobEngineerTime.UserID)))
                .Parameters.Append(.CreateParameter("@Date", ADODB.DataTypeEnum.adDate, ADODB.ParameterDirectionEnum.adParamInput, 0, dDate))
                .Parameters.Append(.CreateParameter("@TaskNo", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(jobEngineerTime.TaskNo)))
                .Parameters.Append(.CreateParameter("@HoursNormal", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(jobEngineerTime.HoursNormal)))
                .Parameters.Append(.CreateParameter("@HoursOvertime", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(jobEngineerTime.HoursOvertime)))
                .Parameters.Append(.CreateParameter("@HoursDouble", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(jobEngineerTime.HoursDouble)))
                .Parameters.Append(.CreateParameter("@Expenses", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(jobEngineerTime.Expenses)))
                .Parameters.Append(.CreateParameter("@Subsistence", ADODB.DataTypeEnum.adDouble, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(jobEngineerTime.Subsistence)))
                ' Mileage is sent as an integer. Val can yield a fraction, for example 12.7, which
                ' ADO must then convert to the integer type.
                .Parameters.Append(.CreateParameter("@Mileage", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(jobEngineerTime.Mileage)))
                ' BriefNotes is sent as adVarChar with a declared size of 600.
                .Parameters.Append(.CreateParameter("@BriefNotes", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 600, jobEngineerTime.BriefNotes))
                .Parameters.Append(.CreateParameter("@MarkAsCompleted", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(jobEngineerTime.MarkAsCompleted)))
                .Parameters.Append(.CreateParameter("@NumberOfPeople", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(jobEngineerTime.NumberOfPeople)))

                .CommandText = "JobEngineerTime_SaveRecord"
                .Execute()

            End With

            ' Success again means only that Execute raised no exception.
            sqlresult.WasSuccessful = "1"
            sqlresult.Exception = ""

        Catch ex As Exception

            ' The error path mirrors NewTimeSheetRecord: the message is returned instead of
            ' thrown, and the connection is closed in Finally.
            If Err.Number <> 0 Then


                sqlresult.WasSuccessful = "0"
                sqlresult.Exception = ex.Message

                Return sqlresult

            End If

        Finally

            If bConnection = True Then
                CloseConnection()
            End If

        End Try

        Return sqlresult

    End Function

    ''' <summary>
    ''' Hashes text as UTF-8 with SHA-512 and returns it as lowercase hex, two characters per byte.
    ''' The 64 hash bytes therefore always give 128 characters, for example a first byte of 0x0F
    ''' gives "0f".
    ''' </summary>
    Private Function SHA512Hash(ByVal SourceText As String)

        Dim bytes As Byte() = Encoding.UTF8.GetBytes(SourceText)
        Dim hash As SHA512Managed = New SHA512Managed()

        Dim hashValue As String = ""

        ' The "x2" format pads each byte to two digits, so the string's length never varies with
        ' the byte values.
        For Each b As Byte In hash.ComputeHash(bytes)
            hashValue += b.ToString("x2")
        Next

        Return hashValue

    End Function

    ''' <summary>
    ''' Looks up which database name and database user serve a given user and organisation, and
    ''' returns them through the two ByRef arguments. With no matching row both outputs keep the
    ''' values the caller passed in, which every caller here sets to "".
    ''' </summary>
    Public Sub GetDatabaseDetails(ByRef sDatabaseName As String, ByRef sDatabaseUser As String, ByVal sUserID As String, ByVal sOrganisationID As String) Implements ITimesheetService.GetDatabaseDetails

        Try

            ' The lookup itself runs on the default connection opened with no arguments, before
            ' the organisation's database is known.
            If uDBase Is Nothing Then
                OpenConnection()
                bConnection = True
            End If

            'Lets my code reference the stored procedure
            uCommand = New ADODB.Command()

            Dim uRs As Recordset

            With uCommand

                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0

                ' Both IDs go through Val, so non-numeric input is looked up as 0.
                .Parameters.Append(.CreateParameter("@UserID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sUserID)))
                .Parameters.Append(.CreateParameter("@OrganisationID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sOrganisationID)))
                .CommandText = "Organisation_LoadDatabaseRecord"

                uRs = .Execute()

            End With

            ' If several rows are returned, the last row's values are the ones left in the
            ' outputs.
            Do While Not uRs.EOF

                ' A NULL column yields 0, which is stored in the String output as "0".
                sDatabaseName = If(IsDBNull(uRs.Fields("DatabaseName").Value), 0, uRs.Fields("DatabaseName").Value)
                sDatabaseUser = If(IsDBNull(uRs.Fields("DatabaseUser").Value), 0, uRs.Fields("DatabaseUser").Value)
                uRs.MoveNext()

            Loop

            uRs = Nothing

        Catch ex As Exception

            If Err.Number <> 0 Then
                Console.WriteLine(ex.Message)
            End If
            ' Lookup failures are logged and rethrown. Each caller then runs its own Catch,
            ' logging or reporting the error again.
            Throw

        Finally

            ' The connection is closed here in Finally, as in every other method, when bConnection
            ' is True.
            If bConnection = True Then
                CloseConnection()
            End If

        End Try

    End Sub

End Class
