Option Explicit On
Imports System.Runtime.Serialization
''' <summary>
''' A client found by GetClient.
''' </summary>
<Serializable()> <DataContract()>
Public Class Worx24Client
#Region "Variables"
    ''' <summary>
    ''' DataMember sits on the private fields, not the properties, so the JSON keys are the field
    ''' names, such as iClientID and sCompanyName, prefixes included.
    ''' </summary>
    <DataMember()> Private iClientID As Integer
    <DataMember()> Private sCompanyName As String
    ''' <summary>
    ''' Three address lines plus Town; any left unset serialize as null.
    ''' </summary>
    <DataMember()> Private sAddress1 As String
    <DataMember()> Private sAddress2 As String
    <DataMember()> Private sAddress3 As String
    <DataMember()> Private sTown As String
    ''' <summary>
    ''' The postcode and phone number are strings, so leading zeros and spacing survive.
    ''' </summary>
    <DataMember()> Private sPostcode As String
    ''' <summary>
    ''' Alphabetical ordering puts every other field after iClientID, since their names start with
    ''' s: sAddress1, sAddress2, sAddress3, sCompanyName, sCompanyPhoneNo, sPostcode, sTown.
    ''' </summary>
    <DataMember()> Private sCompanyPhoneNo As String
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
    ''' The properties carry no DataMember and are not serialized themselves, so renaming one leaves
    ''' the wire format alone, while renaming its field changes a key.
    ''' </summary>
    Public Property CompanyName() As String
        Get
            Return sCompanyName
        End Get
        Set(ByVal value As String)
            sCompanyName = value
        End Set
    End Property

    Public Property Address1() As String
        Get
            Return sAddress1
        End Get
        Set(ByVal value As String)
            sAddress1 = value
        End Set
    End Property

    Public Property Address2() As String
        Get
            Return sAddress2
        End Get
        Set(ByVal value As String)
            sAddress2 = value
        End Set
    End Property

    Public Property Address3() As String
        Get
            Return sAddress3
        End Get
        Set(ByVal value As String)
            sAddress3 = value
        End Set
    End Property

    Public Property Town() As String
        Get
            Return sTown
        End Get
        Set(ByVal value As String)
            sTown = value
        End Set
    End Property

    Public Property Postcode() As String
        Get
            Return sPostcode
        End Get
        Set(ByVal value As String)
            sPostcode = value
        End Set
    End Property

    Public Property CompanyPhoneNo() As String
        Get
            Return sCompanyPhoneNo
        End Get
        Set(ByVal value As String)
            sCompanyPhoneNo = value
        End Set
    End Property

#End Region

End Class
