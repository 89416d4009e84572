Imports System.IO
Imports System.ServiceModel
Imports System.ServiceModel.Web

''' <summary>
''' Web leads.
''' </summary>
<ServiceContract()>
Public Interface ILanneTixService

    ''' <summary>
    ''' It has no UriTemplate, so it answers POST SaveLead and receives the raw request body as its
    ''' only parameter.
    ''' </summary>
    <OperationContract()>
    <WebInvoke(Method:="POST", ResponseFormat:=WebMessageFormat.Json)>
    Function SaveLead(JSONDataStream As Stream) As SQLResult

End Interface
