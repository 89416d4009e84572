' Does IIS's part, which can't be hosted here: one WebServiceHost for each service class at
' <base address><Class>.svc, on a WebHttpBinding that takes JSON bodies raw through the
' project's JsonContentTypeMapper.
Imports System.ServiceModel
Imports System.ServiceModel.Web
Imports WCFTimesheetWebService

Public Module ServiceHosts

    Public Function StartServices(sBaseAddress As String) As List(Of WebServiceHost)
        Dim uHosts As New List(Of WebServiceHost)
        For Each uService In {GetType(GlobalServices), GetType(TimesheetService), GetType(LanneTixService), GetType(Lordedor), GetType(PritetoMaintenanceService)}
            Dim uHost As New WebServiceHost(uService, New Uri(sBaseAddress & uService.Name & ".svc"))
            Dim uBinding As New WebHttpBinding With {.ContentTypeMapper = New JsonContentTypeMapper}
            uHost.AddServiceEndpoint(uService.GetInterface("I" & uService.Name), uBinding, "")
            uHost.Open()
            uHosts.Add(uHost)
        Next
        Return uHosts
    End Function

    Sub Main()
        StartServices("http://localhost:8080/")
        Console.WriteLine("Serving on http://localhost:8080/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module
