Imports System.Runtime.Serialization

''' <summary>
''' One floodlight mast of a job's survey.
''' </summary>
<DataContract>
<Serializable>
Public Class MaintenanceMast

    ''' <summary>
    ''' Only the DataMember properties are serialized, so the JSON keys match the property names
    ''' exactly and the fields can be renamed without touching the wire format.
    ''' </summary>
    Private iJobID As Integer
    Private iMastID As Integer
    Private iMastManufacturerID As Integer
    Private sYearNo As String
    Private iMastTypeID As Integer
    Private iHeight As Integer
    Private iFixingBoltCentres As Integer
    Private iFixingBoltDiameter As Integer
    Private iEarthingTypeID As Integer
    Private dImpedance As Double
    Private iFloodlightManufacturerID As Integer
    Private iFloodlightModelID As Integer
    Private iLampTypeID As Integer
    Private iFloodlightQuantity As Integer
    Private iPitchPositionHeight As Integer
    Private iPitchPositionWidth As Integer
    Private iGridNumber As Integer
    Private sNotes As String

    ''' <summary>
    ''' JobID and MastID together name the mast, matching the sJobID and sMastID pair that the mast
    ''' calls of the maintenance contract take.
    ''' </summary>
    <DataMember>
    Public Property JobID() As Integer
        Get
            Return iJobID
        End Get
        Set(ByVal value As Integer)
            iJobID = value
        End Set
    End Property

    <DataMember>
    Public Property MastID() As Integer
        Get
            Return iMastID
        End Get
        Set(ByVal value As Integer)
            iMastID = value
        End Set
    End Property

    ''' <summary>
    ''' Separate manufacturer IDs for the mast and the floodlight let one record name two makers.
    ''' </summary>
    <DataMember>
    Public Property MastManufacturerID() As Integer
        Get
            Return iMastManufacturerID
        End Get
        Set(ByVal value As Integer)
            iMastManufacturerID = value
        End Set
    End Property

    ''' <summary>
    ''' YearNo is the only text member besides Notes, so values that are not plain numbers are kept
    ''' as sent.
    ''' </summary>
    <DataMember>
    Public Property YearNo() As String
        Get
            Return sYearNo
        End Get
        Set(ByVal value As String)
            sYearNo = value
        End Set
    End Property

    <DataMember>
    Public Property MastTypeID() As Integer
        Get
            Return iMastTypeID
        End Get
        Set(ByVal value As Integer)
            iMastTypeID = value
        End Set
    End Property

    ''' <summary>
    ''' Height and the two bolt measurements are Integers, so they hold whole values only, and a
    ''' missing key leaves 0, which the type cannot tell from a real zero.
    ''' </summary>
    <DataMember>
    Public Property Height() As Integer
        Get
            Return iHeight
        End Get
        Set(ByVal value As Integer)
            iHeight = value
        End Set
    End Property

    <DataMember>
    Public Property FixingBoltCentres() As Integer
        Get
            Return iFixingBoltCentres
        End Get
        Set(ByVal value As Integer)
            iFixingBoltCentres = value
        End Set
    End Property

    <DataMember>
    Public Property FixingBoltDiameter() As Integer
        Get
            Return iFixingBoltDiameter
        End Get
        Set(ByVal value As Integer)
            iFixingBoltDiameter = value
        End Set
    End Property

    <DataMember>
    Public Property EarthingTypeID() As Integer
        Get
            ' EarthingTypeID, LampTypeID and MastTypeID hold numeric IDs, not descriptions; left
            ' unset, they go out as 0.
            Return iEarthingTypeID
        End Get
        Set(ByVal value As Integer)
            iEarthingTypeID = value
        End Set
    End Property

    ''' <summary>
    ''' Impedance is the only Double here, so it alone keeps a fraction such as 0.35.
    ''' </summary>
    <DataMember>
    Public Property Impedance() As Double
        Get
            Return dImpedance
        End Get
        Set(ByVal value As Double)
            dImpedance = value
        End Set
    End Property

    <DataMember>
    Public Property FloodlightManufacturerID() As Integer
        Get
            Return iFloodlightManufacturerID
        End Get
        Set(ByVal value As Integer)
            iFloodlightManufacturerID = value
        End Set
    End Property

    <DataMember>
    Public Property FloodlightModelID() As Integer
        Get
            Return iFloodlightModelID
        End Get
        Set(ByVal value As Integer)
            iFloodlightModelID = value
        End Set
    End Property

    <DataMember>
    Public Property LampTypeID() As Integer
        Get
            Return iLampTypeID
        End Get
        Set(ByVal value As Integer)
            iLampTypeID = value
        End Set
    End Property

    ''' <summary>
    ''' FloodlightQuantity defaults to 0 when not posted, the same value as a mast recorded with no
    ''' floodlights.
    ''' </summary>
    <DataMember>
    Public Property FloodlightQuantity() As Integer
        Get
            Return iFloodlightQuantity
        End Get
        Set(ByVal value As Integer)
            iFloodlightQuantity = value
        End Set
    End Property

    ''' <summary>
    ''' PitchPositionHeight and PitchPositionWidth are two separate Integers rather than one point,
    ''' so each must be posted under its own key.
    ''' </summary>
    <DataMember>
    Public Property PitchPositionHeight() As Integer
        Get
            Return iPitchPositionHeight
        End Get
        Set(ByVal value As Integer)
            iPitchPositionHeight = value
        End Set
    End Property

    <DataMember>
    Public Property PitchPositionWidth() As Integer
        Get
            Return iPitchPositionWidth
        End Get
        Set(ByVal value As Integer)
            iPitchPositionWidth = value
        End Set
    End Property

    ''' <summary>
    ''' An Integer, so a grid reference that is not a whole number cannot be stored here.
    ''' </summary>
    <DataMember>
    Public Property GridNumber() As Integer
        Get
            Return iGridNumber
        End Get
        Set(ByVal value As Integer)
            iGridNumber = value
        End Set
    End Property

    ''' <summary>
    ''' With the default DataContract ordering, members come out alphabetically, e.g.
    ''' EarthingTypeID, FixingBoltCentres, FixingBoltDiameter, FloodlightManufacturerID and so on,
    ''' ending with YearNo; clients must match by key, not by position.
    ''' </summary>
    <DataMember>
    Public Property Notes() As String
        Get
            Return sNotes
        End Get
        Set(ByVal value As String)
            sNotes = value
        End Set
    End Property

End Class
