Imports System.Runtime.Serialization

''' <summary>
''' A web lead as the form posts it; SaveLead reads these JSON names.
''' </summary>
<DataContract>
<Serializable>
Public Class LanneTixLead

    ''' <summary>
    ''' The fields are not serialized; the DataMember properties below are, so the JSON keys are the
    ''' lowercase property names fname, lname, email and so on.
    ''' </summary>
    Private sfname As String
    Private slname As String
    Private semail As String
    Private saddress1 As String
    Private saddress2 As String
    Private scity As String
    Private spcode As String
    Private stel As String
    Private svaluation As String
    Private sservice As String
    Private scomments As String

    ''' <summary>
    ''' JSON key names are case-sensitive, so a form posting "FName" would leave this property
    ''' Nothing rather than fail.
    ''' </summary>
    <DataMember>
    Public Property fname() As String
        Get
            Return sfname
        End Get
        Set(ByVal value As String)
            sfname = value
        End Set
    End Property

    <DataMember>
    Public Property lname() As String
        Get
            Return slname
        End Get
        Set(ByVal value As String)
            slname = value
        End Set
    End Property

    ''' <summary>
    ''' This is only a string slot; nothing in the type checks the address form.
    ''' </summary>
    <DataMember>
    Public Property email() As String
        Get
            Return semail
        End Get
        Set(ByVal value As String)
            semail = value
        End Set
    End Property

    <DataMember>
    Public Property address1() As String
        Get
            Return saddress1
        End Get
        Set(ByVal value As String)
            saddress1 = value
        End Set
    End Property

    <DataMember>
    Public Property address2() As String
        Get
            Return saddress2
        End Get
        Set(ByVal value As String)
            saddress2 = value
        End Set
    End Property

    <DataMember>
    Public Property city() As String
        Get
            Return scity
        End Get
        Set(ByVal value As String)
            scity = value
        End Set
    End Property

    ''' <summary>
    ''' The postcode is held as free text; nothing here checks its shape.
    ''' </summary>
    <DataMember>
    Public Property pcode() As String
        Get
            Return spcode
        End Get
        Set(ByVal value As String)
            spcode = value
        End Set
    End Property

    ''' <summary>
    ''' As a String, a phone number keeps its leading zeros and spaces, which an Integer would drop.
    ''' </summary>
    <DataMember>
    Public Property tel() As String
        Get
            Return stel
        End Get
        Set(ByVal value As String)
            stel = value
        End Set
    End Property

    ''' <summary>
    ''' Also a String, so the amount arrives as text and any numeric handling falls to whoever reads
    ''' it.
    ''' </summary>
    <DataMember>
    Public Property valuation() As String
        Get
            Return svaluation
        End Get
        Set(ByVal value As String)
            svaluation = value
        End Set
    End Property

    <DataMember>
    Public Property service() As String
        Get
            Return sservice
        End Get
        Set(ByVal value As String)
            sservice = value
        End Set
    End Property

    ''' <summary>
    ''' Every member is optional to the serializer: a lead posted without comments, or without any
    ''' other key, still deserializes, with that property left Nothing.
    ''' </summary>
    <DataMember>
    Public Property comments() As String
        Get
            Return scomments
        End Get
        Set(ByVal value As String)
            scomments = value
        End Set
    End Property

End Class
