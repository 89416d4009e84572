' Checks an email address and password against the stored login record and returns a LoginResult.
' ValidateLogin opens the shared ADO connection if none exists and runs the
' UserDetails_GetLoginDetails stored procedure for the email. It reads the hash and IDs from the
' returned rows and compares the password with BCrypt. The Finally block closes the connection
' whenever bConnection is set, whether the check passes, fails or throws.
Option Explicit On
Imports System.ServiceModel.Activation
Imports ADODB
''' <summary>
''' TimeSheets services for getting and posting data relating to the TimeSheets
''' </summary>
Public Class GlobalServices
	Implements IGlobalServices

	''' <summary>
	''' Returns OK with user and organisation IDs only on a hash match, FAIL otherwise, and FAIL
	''' with the exception's message when one is thrown.
	''' </summary>
	Public Function ValidateLogin(ByVal sEmailAddress As String, ByVal sPassword As String) As LoginResult Implements IGlobalServices.ValidateLogin
        Dim uResults As New LoginResult
        Dim sDBaseHash As String = ""
        Dim iUserID As Integer
        Dim iOrganisationID As Integer

        Try
            ' Opens the shared connection only when none exists, and sets the flag so the Finally
            ' block closes it again.
            If uDBase Is Nothing Then
                OpenConnection()
                bConnection = True
            End If

            uCommand = New Command
            Dim uRS As Recordset
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = CommandTypeEnum.adCmdStoredProc
                ' A timeout of zero lets ADO wait for the stored procedure without limit.
                .CommandTimeout = 0
                .Parameters.Append(.CreateParameter("@EmailAddress", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 200, sEmailAddress))
                .CommandText = "UserDetails_GetLoginDetails"
                uRS = .Execute
            End With

            ' Each row overwrites the values, so with several rows the last one wins; with no rows
            ' the hash stays empty and the login fails below.
            While Not uRS.EOF
                sDBaseHash = CStr(If(IsDBNull(uRS.Fields("UserPassword").Value), "", uRS.Fields("UserPassword").Value))
                iUserID = CInt(If(IsDBNull(uRS.Fields("UserID").Value), 0, uRS.Fields("UserID").Value))
                iOrganisationID = CInt(If(IsDBNull(uRS.Fields("OrganisationID").Value), 0, uRS.Fields("OrganisationID").Value))
                uRS.MoveNext()
            End While
            uRS = Nothing

            If sDBaseHash <> "" Then
                ' The plain password goes through SHA512Hash before BCrypt compares it, so the
                ' stored hash must come from that same pre-hashed form.
                If BCrypt.Net.BCrypt.Verify(SHA512Hash(sPassword), sDBaseHash) Then
                    uResults.UserID = iUserID
                    uResults.OrganisationID = iOrganisationID
                    uResults.WasSuccessful = "OK"
                    uResults.StatusDescription = "User credentials match"
                Else
                    uResults.WasSuccessful = "FAIL"
                    uResults.StatusDescription = "Failed to authorize user"
                End If
            Else
                ' An unknown email gets the same message as a wrong password.
                uResults.WasSuccessful = "FAIL"
                uResults.StatusDescription = "Failed to authorize user"
            End If

        Catch ex As Exception
            If Err.Number Then Console.WriteLine(ex.Message)
            uResults.WasSuccessful = "FAIL"
            uResults.StatusDescription = ex.Message
        Finally
            If bConnection Then CloseConnection()
        End Try

        Return uResults

	End Function

End Class
