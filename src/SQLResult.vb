' Result envelope for database calls. SaveLead sets WasSuccessful to 1 or 0, held as text, and
' puts an exception message or an empty string in Exception. ReturnValue is never set there and
' stays 0.
Imports System.Runtime.Serialization

<DataContract>
Public Class SQLResult

    Private sSuccess As String
    Private sException As String
    Private iReturnValue As Integer

    <DataMember>
    Public Property WasSuccessful() As String
        Get
            Return sSuccess
        End Get
        Set(ByVal value As String)
            sSuccess = value
        End Set
    End Property
    <DataMember>
    Public Property Exception() As String
        Get
            Return sException
        End Get
        Set(ByVal value As String)
            sException = value
        End Set
    End Property
    <DataMember>
    Public Property ReturnValue() As Integer
        Get
            Return iReturnValue
        End Get
        Set(ByVal value As Integer)
            iReturnValue = value
        End Set
    End Property

End Class
