Imports System.Runtime.Serialization

''' <summary>
''' The survey header of a job: what SaveMaintenanceHeaderData saves and LoadMaintenanceHeaderRecord reads.
''' </summary>
<DataContract>
<Serializable>
Public Class MaintenanceHeader

    ''' <summary>
    ''' Only the DataMember properties are serialized, so the JSON keys are JobID, PitchTypeID and
    ''' the other property names, and these backing fields can be renamed freely.
    ''' </summary>
    Private iJobID As Integer
    Private iPitchTypeID As Integer
    Private sEstimatedYearBuilt As String
    Private sExtentofInstallation As String
    Private sInspectionLimitations As String
    Private sSummaryOfCondition As String
    Private iOverallAssessmentOfInstallation As Integer
    Private dTravelTime As Double
    Private dWorkTime As Double

    ''' <summary>
    ''' Integer members missing from a posted body stay 0, so a header saved without JobID carries 0
    ''' rather than failing.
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
    Public Property PitchTypeID() As Integer
        Get
            Return iPitchTypeID
        End Get
        Set(ByVal value As Integer)
            iPitchTypeID = value
        End Set
    End Property

    ''' <summary>
    ''' Held as a String, so an estimate such as "c.1970" or "1980s" fits where an Integer would
    ''' reject it.
    ''' </summary>
    <DataMember>
    Public Property EstimatedYearBuilt() As String
        Get
            Return sEstimatedYearBuilt
        End Get
        Set(ByVal value As String)
            sEstimatedYearBuilt = value
        End Set
    End Property

    ''' <summary>
    ''' Free text, as are InspectionLimitations and SummaryOfCondition; left unset, each serializes
    ''' as null.
    ''' </summary>
    <DataMember>
    Public Property ExtentofInstallation() As String
        Get
            Return sExtentofInstallation
        End Get
        Set(ByVal value As String)
            sExtentofInstallation = value
        End Set
    End Property

    <DataMember>
    Public Property InspectionLimitations() As String
        Get
            Return sInspectionLimitations
        End Get
        Set(ByVal value As String)
            sInspectionLimitations = value
        End Set
    End Property

    <DataMember>
    Public Property SummaryOfCondition() As String
        Get
            Return sSummaryOfCondition
        End Get
        Set(ByVal value As String)
            sSummaryOfCondition = value
        End Set
    End Property

    ''' <summary>
    ''' An Integer, so it must be sent as a whole JSON number; a value of 3 round-trips as 3.
    ''' </summary>
    <DataMember>
    Public Property OverallAssessmentOfInstallation() As Integer
        Get
            Return iOverallAssessmentOfInstallation
        End Get
        Set(ByVal value As Integer)
            iOverallAssessmentOfInstallation = value
        End Set
    End Property

    ''' <summary>
    ''' TravelTime and WorkTime are Doubles, so part-hours such as 1.5 keep their fraction; the unit
    ''' is not fixed by this type.
    ''' </summary>
    <DataMember>
    Public Property TravelTime() As Double
        Get
            Return dTravelTime
        End Get
        Set(ByVal value As Double)
            dTravelTime = value
        End Set
    End Property

    <DataMember>
    Public Property WorkTime() As Double
        Get
            Return dWorkTime
        End Get
        Set(ByVal value As Double)
            dWorkTime = value
        End Set
    End Property

End Class
