Option Explicit On
Imports System.Runtime.Serialization
''' <summary>
''' A device of a client.
''' </summary>
<Serializable()> <DataContract()>
Public Class Worx24ClientDevice
#Region "Variables"
    ''' <summary>
    ''' Every field carries DataMember, so the DataContract serializer writes these private fields
    ''' rather than the properties, and the JSON keys are the field names as they stand, such as
    ''' sUserName or sDeviceTypeDescription.
    ''' </summary>
    <DataMember()> Private iClientID As Integer
    ''' <summary>
    ''' A device saved with DeviceID 0 is added, and the ID it gets comes back in the save's
    ''' ReturnValue; a save with an existing ID changes that device.
    ''' </summary>
    <DataMember()> Private iDeviceID As Integer
    <DataMember()> Private iDeviceTypeID As Integer
    ''' <summary>
    ''' A save sends only DeviceTypeID. After changing the type to 9002, reading the device gives
    ''' the matching description, Camera, so this text follows the type ID and is filled in on
    ''' reading.
    ''' </summary>
    <DataMember()> Private sDeviceTypeDescription As String
    <DataMember()> Private sDescription As String
    <DataMember()> Private sUserName As String
    <DataMember()> Private sPassword As String
    ''' <summary>
    ''' Password is a DataMember like the rest, so it goes out with every serialized device.
    ''' </summary>
    <DataMember()> Private sNotes As String
#End Region

#Region "Properties"
    'Bind properties to variables
    Public Property ClientID() As Integer
        Get
            Return iClientID
        End Get
        Set(ByVal value As Integer)
            iClientID = value
        End Set
    End Property

    Public Property DeviceID() As Integer
        Get
            Return iDeviceID
        End Get
        Set(ByVal value As Integer)
            iDeviceID = value
        End Set
    End Property

    Public Property DeviceTypeID() As Integer
        Get
            Return iDeviceTypeID
        End Get
        Set(ByVal value As Integer)
            iDeviceTypeID = value
        End Set
    End Property

    Public Property DeviceTypeDescription() As String
        Get
            Return sDeviceTypeDescription
        End Get
        Set(ByVal value As String)
            sDeviceTypeDescription = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return sDescription
        End Get
        Set(ByVal value As String)
            sDescription = value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return sUserName
        End Get
        Set(ByVal value As String)
            sUserName = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return sPassword
        End Get
        Set(ByVal value As String)
            sPassword = value
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return sNotes
        End Get
        Set(ByVal value As String)
            sNotes = value
        End Set
    End Property

#End Region

End Class
