Imports System.ServiceModel.Channels
Imports System.Xml

''' <summary>
''' A custom mapper to support both json and XML requests
''' </summary>
Public Class JsonContentTypeMapper
    Inherits WebContentTypeMapper

    Public Overrides Function GetMessageFormatForContentType(contentType As String) As WebContentFormat
        ' JSON, XML and HTML bodies come through as Raw, so operations such as SaveLead read the
        ' Stream themselves. Contains is case-sensitive.
        If contentType.Contains("text/html") Or contentType.Contains("application/json") Or contentType.Contains("application/xml") Then
            Return WebContentFormat.Raw
        Else
            Return WebContentFormat.Default
        End If
    End Function
End Class
