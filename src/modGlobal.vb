' Holds the per-thread ADO connection and command that the service methods share, with helpers to
' open and close them, hash text and look up an organisation's database. A caller checks uDBase
' for Nothing, opens a connection and sets bConnection, then builds a new command on uDBase. In
' its Finally block the caller calls CloseConnection when bConnection is True.
Imports ADODB

''' <summary>
''' Each thread, and so each call, has its own copy of these module fields.
''' </summary>
Module modGlobal

    <ThreadStatic> Public uDBase As ADODB.Connection
    <ThreadStatic> Public uCommand As ADODB.Command
    ''' <summary>
    ''' This flag is set by callers that opened the connection themselves, and their Finally blocks
    ''' read it to decide whether to close.
    ''' </summary>
    <ThreadStatic> Public bConnection As Boolean
    ''' <summary>
    ''' bActive is not ThreadStatic, so all threads share one value.
    ''' </summary>
    Public bActive As Boolean = True

    Public Sub OpenConnection()

        ' Err is kept per thread, and a call that ended in an exception leaves it set for the
        ' check below.
        Err.Clear()
        uDBase = New ADODB.Connection
        With uDBase
            .ConnectionString = "Provider=SQLOLEDB;Server=sql.example;User ID=AppUser;Password=PASSWORD_PLACEHOLDER;DATABASE=MainDb"
            ' A CommandTimeout of 0 lets commands on this connection run without a time limit.
            .CommandTimeout = 0
            .Open()
        End With

        If Err.Number Then
            CloseConnection()
        End If

    End Sub
    ''' <summary>
    ''' Takes the database and login names that GetDatabaseDetails returns and places them into the
    ''' connection string exactly as given.
    ''' </summary>
    Public Sub OpenConnection(ByVal sDatabaseName As String, ByVal sDatabaseUser As String)

        Err.Clear()
        uDBase = New ADODB.Connection
        With uDBase
            .ConnectionString = "Provider=SQLOLEDB;Server=sql.example" &
                ";User ID=" & sDatabaseUser &
                ";Password=PASSWORD_PLACEHOLDER" &
                ";DATABASE=" & sDatabaseName
            .CommandTimeout = 0
            .Open()
        End With

        If Err.Number Then
            CloseConnection()
        End If

    End Sub
    ''' <summary>
    ''' Follows the same steps as OpenConnection but is fixed to the leads database and user;
    ''' SaveLead opens its connection here.
    ''' </summary>
    Public Sub OpenZALLALORConnection()

        Err.Clear()
        uDBase = New ADODB.Connection
        With uDBase
            .ConnectionString = "Provider=SQLOLEDB;Server=sql.example" &
                ";User ID=LeadsUser" &
                ";Password=PASSWORD_PLACEHOLDER" &
                ";DATABASE=LeadsDb"
            .CommandTimeout = 0
            .Open()
        End With

        If Err.Number Then
            CloseConnection()
        End If

    End Sub

    ''' <summary>
    ''' Closing an open connection and clearing both references makes the next Nothing check open
    ''' a new connection.
    ''' </summary>
    Public Sub CloseConnection()
        ' The state check lets this run after a failed open, when the connection object exists but
        ' is not open.
        If Not uDBase Is Nothing AndAlso uDBase.State = ADODB.ObjectStateEnum.adStateOpen Then uDBase.Close()
        uDBase = Nothing
        uCommand = Nothing
    End Sub

    ''' <summary>
    ''' Declared without As, so the hash comes back as Object. The text is encoded as UTF-8 first,
    ''' so non-ASCII characters hash by their UTF-8 bytes.
    ''' </summary>
    Public Function SHA512Hash(ByVal SourceText As String)
        Dim ByteSourceText() As Byte = System.Text.Encoding.UTF8.GetBytes(SourceText)
        Dim Sha2 As New System.Security.Cryptography.SHA512Managed
        Dim stringhash As String = ""
        Dim ByteHash() As Byte = Sha2.ComputeHash(ByteSourceText)

        For Each b As Byte In ByteHash
            ' Each byte becomes two lowercase hex digits, so the 64-byte SHA-512 digest always
            ' gives a 128-character string.
            stringhash += b.ToString("x2")
        Next

        Return stringhash

    End Function

    ''' <summary>
    ''' Reads the database name and user for a user and organisation through
    ''' Organisation_LoadDatabaseRecord and writes them into the ByRef arguments.
    ''' </summary>
    Public Sub GetDatabaseDetails(ByRef sDatabaseName As String, ByRef sDatabaseUser As String, sUserID As String, sOrganisationID As String)

        Dim rRecordSet As ADODB.Recordset

        Try

            If uDBase Is Nothing Then
                OpenConnection()
                bConnection = True
            End If

            uCommand = New ADODB.Command

            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' The IDs arrive as strings and pass through Val, so an empty or non-numeric
                ' string is sent as 0.
                .Parameters.Append(.CreateParameter("@UserID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sUserID)))
                .Parameters.Append(.CreateParameter("@OrganisationID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(sOrganisationID)))
                .CommandText = "Organisation_LoadDatabaseRecord"
                rRecordSet = .Execute
            End With

            ' When there are no rows, the ByRef arguments keep the values the caller passed in.
            While Not rRecordSet.EOF

                ' A DBNull column yields 0, which is stored as the string "0". With several rows,
                ' the last row's values win.
                sDatabaseName = IIf(IsDBNull(rRecordSet.Fields("DatabaseName").Value), 0, rRecordSet.Fields("DatabaseName").Value)
                sDatabaseUser = IIf(IsDBNull(rRecordSet.Fields("DatabaseUser").Value), 0, rRecordSet.Fields("DatabaseUser").Value)

                rRecordSet.MoveNext()
            End While
            rRecordSet = Nothing

        Catch ex As Exception

            If Err.Number Then
                Console.WriteLine(ex.Message)
            End If
            ' Throw rethrows the original exception, and the Finally block still runs before it
            ' reaches the caller.
            Throw

        Finally

            If bConnection = True Then
                CloseConnection()
            End If

        End Try

    End Sub

End Module
