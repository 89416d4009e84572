' Accepts a lead as a raw JSON request body and stores it through the Leads_SaveRecord stored
' procedure. SaveLead reads the stream to text, deserializes it into LanneTixLead and opens the
' leads connection through OpenZALLALORConnection when this thread has none. It then builds a
' fresh ADODB command on the thread-static uDBase and executes it. The outcome goes back in an
' SQLResult: WasSuccessful 1 with an empty Exception, or 0 with a message. The Finally block
' closes the connection only when bConnection is set.
Imports System.ServiceModel
Imports System.ServiceModel.Activation
Imports System.Web

Public Class LanneTixService
    Implements ILanneTixService

    ''' <summary>
    ''' Save Lead data
    ''' </summary>
    Function SaveLead(ByVal JSONDataStream As System.IO.Stream) As SQLResult Implements ILanneTixService.SaveLead

        Dim getResult As New SQLResult()
        Try

            ' The whole body is read into a string before any parsing, and StreamReader decodes it
            ' as UTF-8 by default.
            Dim jsonString As String = New System.IO.StreamReader(JSONDataStream).ReadToEnd()
            Dim serializer As System.Web.Script.Serialization.JavaScriptSerializer = New System.Web.Script.Serialization.JavaScriptSerializer()
            ' JavaScriptSerializer fills LanneTixLead members by matching the JSON names.
            Dim convertResult As LanneTixLead = serializer.Deserialize(Of LanneTixLead)(jsonString)

            ' A Nothing result is reported as a failure before any database work starts.
            If convertResult Is Nothing Then
                getResult.WasSuccessful = 0
                getResult.Exception = "Unable to deserialize the JSON data."
                Return getResult
            End If


            ' A connection already open on this thread is reused; bConnection records that a call
            ' on this thread opened one itself.
            If uDBase Is Nothing Then
                OpenZALLALORConnection()
                bConnection = True
            End If

            ' A new Command on each call keeps parameters from a previous call from piling up on
            ' the thread's shared uCommand.
            uCommand = New ADODB.Command
            With uCommand
                .ActiveConnection = uDBase
                .CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                .CommandTimeout = 0
                ' LeadID, Bedrooms and Cost are always sent as 0, and the other fixed text fields
                ' as empty strings. Only name, email, address, postcode, phone, valuation, service
                ' and comments come from the request.
                .Parameters.Append(.CreateParameter("@LeadID", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, 0))
                ' First and last name are joined with one space, so "X" and "Y" give "X Y"; a
                ' missing part leaves the space in place.
                .Parameters.Append(.CreateParameter("@Name", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 40, convertResult.fname & " " & convertResult.lname))
                .Parameters.Append(.CreateParameter("@EmailAddress", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 80, convertResult.email))
                ' The three address parts are joined by ", ", so an empty address2 gives "line1, ,
                ' city".
                .Parameters.Append(.CreateParameter("@Address", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 60, convertResult.address1 & ", " & convertResult.address2 & ", " & convertResult.city))
                .Parameters.Append(.CreateParameter("@PostCode", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 8, convertResult.pcode))
                .Parameters.Append(.CreateParameter("@ContactNumber", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 13, convertResult.tel))
                .Parameters.Append(.CreateParameter("@Bedrooms", ADODB.DataTypeEnum.adSmallInt, ADODB.ParameterDirectionEnum.adParamInput, 0, 0))
                ' Val reads only the leading number: "250000" gives 250000, "250,000" gives 250
                ' and non-numeric text gives 0.
                .Parameters.Append(.CreateParameter("@PropertyValue", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, Val(convertResult.valuation)))
                .Parameters.Append(.CreateParameter("@SurveyType", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 40, convertResult.service))
                .Parameters.Append(.CreateParameter("@Cost", ADODB.DataTypeEnum.adCurrency, ADODB.ParameterDirectionEnum.adParamInput, 0, 0))
                .Parameters.Append(.CreateParameter("@EnquirerRole", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50, ""))
                .Parameters.Append(.CreateParameter("@LeaseOrFreeHold", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50, ""))
                .Parameters.Append(.CreateParameter("@CompareCompany", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50, ""))
                .Parameters.Append(.CreateParameter("@EmailSent", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 8000, ""))
                ' DateSent is the server's current local time as text: day, month and four-digit
                ' year, then 24-hour hours and minutes.
                .Parameters.Append(.CreateParameter("@DateSent", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50, String.Format("{0:dd/MM/yyyy HH:mm}", Date.Now)))
                .Parameters.Append(.CreateParameter("@DateRecieved", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50, ""))
                .Parameters.Append(.CreateParameter("@Comments", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 300, convertResult.comments))

                .CommandText = "Leads_SaveRecord"
                .Execute()
            End With

            ' WasSuccessful is a String property, so the integer is stored as the text "1".
            getResult.WasSuccessful = 1
            getResult.Exception = ""

        Catch ex As Exception

            ' Inside a Catch block Err reflects the caught exception, so its number is normally
            ' nonzero and the message goes back to the caller. The Finally block still runs before
            ' this Return.
            If Err.Number Then
                getResult.WasSuccessful = 0
                getResult.Exception = ex.Message
                Return getResult
            End If

        Finally

            ' A connection that was already open on the thread with bConnection False is left open
            ' for its owner.
            If bConnection = True Then
                CloseConnection()
            End If

        End Try

        Return getResult

    End Function

End Class
