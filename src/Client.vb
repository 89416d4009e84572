Imports System.Runtime.Serialization

''' <summary>
''' A client of the user, as Maintenance_GetClients lists it.
''' </summary>
<DataContract>
<Serializable>
Public Class Client

    ''' <summary>
    ''' Not serialized itself: the DataMember on ClientID carries its value, so the JSON key is
    ''' "ClientID" and this field can be renamed without changing the wire format.
    ''' </summary>
    Private iClientID As Integer
    Private sCompany As String

    <DataMember>
    Public Property ClientID() As Integer
        Get
            Return iClientID
        End Get
        Set(ByVal value As Integer)
            iClientID = value
        End Set
    End Property

    ''' <summary>
    ''' Serialized under the key "Company"; left unset it goes out as null.
    ''' </summary>
    <DataMember>
    Public Property Company() As String
        Get
            Return sCompany
        End Get
        Set(ByVal value As String)
            sCompany = value
        End Set
    End Property

End Class
