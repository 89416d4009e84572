Option Explicit On
Imports System.Runtime.Serialization
''' <summary>
''' A contact of a client.
''' </summary>
<Serializable()> <DataContract()>
Public Class Worx24ClientContact
#Region "Variables"
    ''' <summary>
    ''' As in Worx24Client, the DataMember attributes are on these fields, so the JSON keys are the
    ''' prefixed field names, such as iContactID and sForename.
    ''' </summary>
    <DataMember()> Private iClientID As Integer
    ''' <summary>
    ''' Pairs with iClientID the way GetClientContact takes sClientID and sContactID.
    ''' </summary>
    <DataMember()> Private iContactID As Integer
    ''' <summary>
    ''' Members serialize alphabetically, so the order is iClientID, iContactID, sEmailAddress,
    ''' sForename, sMobileNo, sPhoneNo, sPosition, sSurname, sTitle.
    ''' </summary>
    <DataMember()> Private sTitle As String
    <DataMember()> Private sForename As String
    <DataMember()> Private sSurname As String
    <DataMember()> Private sPosition As String
    ''' <summary>
    ''' The phone, mobile and email are kept as text; nothing in the type checks their format.
    ''' </summary>
    <DataMember()> Private sPhoneNo As String
    <DataMember()> Private sMobileNo As String
    <DataMember()> Private sEmailAddress As String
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

    ''' <summary>
    ''' Not serialized; only iContactID is, so JSON meant for this class must use the key iContactID
    ''' for the value to land here.
    ''' </summary>
    Public Property ContactID() As Integer
        Get
            Return iContactID
        End Get
        Set(ByVal value As Integer)
            iContactID = value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return sTitle
        End Get
        Set(ByVal value As String)
            sTitle = value
        End Set
    End Property

    Public Property Forename() As String
        Get
            Return sForename
        End Get
        Set(ByVal value As String)
            sForename = value
        End Set
    End Property

    Public Property Surname() As String
        Get
            Return sSurname
        End Get
        Set(ByVal value As String)
            sSurname = value
        End Set
    End Property

    Public Property Position() As String
        Get
            Return sPosition
        End Get
        Set(ByVal value As String)
            sPosition = value
        End Set
    End Property

    Public Property PhoneNo() As String
        Get
            Return sPhoneNo
        End Get
        Set(ByVal value As String)
            sPhoneNo = value
        End Set
    End Property

    Public Property MobileNo() As String
        Get
            Return sMobileNo
        End Get
        Set(ByVal value As String)
            sMobileNo = value
        End Set
    End Property

    ''' <summary>
    ''' Like every property here, a plain pass-through with no validation; an unset email serializes
    ''' as null.
    ''' </summary>
    Public Property EmailAddress() As String
        Get
            Return sEmailAddress
        End Get
        Set(ByVal value As String)
            sEmailAddress = value
        End Set
    End Property

#End Region

End Class
