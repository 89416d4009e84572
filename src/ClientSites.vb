Imports System.Runtime.Serialization

''' <summary>
''' A site of a client, as ClientSites_LoadRecords lists it.
''' </summary>
<DataContract>
<Serializable>
Public Class ClientSites

    Private iClientID As Integer
    Private sName As String

    ''' <summary>
    ''' The JSON key "ClientID" comes from this property's name, so renaming it changes what clients
    ''' see; an unset value goes out as 0.
    ''' </summary>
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
    ''' Left unset, Name serializes as JSON null.
    ''' </summary>
    <DataMember>
    Public Property Name() As String
        Get
            Return sName
        End Get
        Set(ByVal value As String)
            sName = value
        End Set
    End Property

End Class
