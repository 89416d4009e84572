Imports System.Runtime.Serialization

''' <summary>
''' This is a time entry keyed by job, user and organisation. The day is given both as DTDate text
''' and as YearNo, WeekNo and DayNo.
''' </summary>
<DataContract>
<Serializable>
Public Class JobEngineerTime

    ''' <summary>
    ''' The private field names matter to the Serializable form, which stores fields, while the
    ''' DataContract form reads and writes through the public properties below, so renaming a field
    ''' and renaming a property change different serialised forms.
    ''' </summary>
    Private iJobID As Integer
    Private iUserID As Integer
    Private iOrganisationID As Integer
    ''' <summary>
    ''' Nothing in this type keeps the DTDate text in step with YearNo, WeekNo and DayNo; each
    ''' property stores only its own field, so a caller that changes one must set the others itself.
    ''' </summary>
    Private sDTDate As String
    Private iYearNo As Integer
    Private iWeekNo As Integer
    Private iDayNo As Integer
    Private iTaskNo As Integer
    ''' <summary>
    ''' SaveDateTime is a Date, unlike the text date fields, so it serialises as a date value.
    ''' </summary>
    Private dtSavedateTime As Date
    ''' <summary>
    ''' Backing store for the NumberOfPeople property; because it is an Integer, an unset entry
    ''' reads back as "0" rather than Nothing, unlike the text fields, which stay Nothing until set.
    ''' </summary>
    Private iNumberOfPeople As Integer
    ''' <summary>
    ''' Hours, rates, expenses and subsistence are held as text. This type makes no check that they
    ''' are numbers.
    ''' </summary>
    Private sHoursNormal As String
    Private sRateNormal As String
    Private sHoursOvertime As String
    Private sRateOvertime As String
    Private sHoursDouble As String
    Private sRateDouble As String
    Private sExpenses As String
    Private sSubsistence As String
    Private iMileage As Integer
    Private sBriefNotes As String
    ''' <summary>
    ''' Any integer is stored as given; no range or flag check is made here.
    ''' </summary>
    Private iMarkAsCompleted As Integer

    ''' <summary>
    ''' No DataMember here sets a Name or Order, so the data contract uses the property names as
    ''' member names and orders members alphabetically rather than in the order written.
    ''' </summary>
    <DataMember>
    Public Property JobID() As Integer
        Get
            Return iJobID
        End Get
        Set(ByVal value As Integer)
            ' JobID, UserID and OrganisationID take any integer with no check for zero or
            ' negatives, so an entry whose keys were never set carries 0 for each.
            iJobID = value
        End Set
    End Property

    <DataMember>
    Public Property UserID() As Integer
        Get
            Return iUserID
        End Get
        Set(ByVal value As Integer)
            iUserID = value
        End Set
    End Property

    <DataMember>
    Public Property OrganisationID() As Integer
        Get
            Return iOrganisationID
        End Get
        Set(ByVal value As Integer)
            iOrganisationID = value
        End Set
    End Property
    <DataMember>
    Public Property DTDate() As String
        Get
            Return sDTDate
        End Get
        Set(ByVal value As String)
            sDTDate = value
        End Set
    End Property
    <DataMember>
    Public Property YearNo() As Integer
        Get
            Return iYearNo
        End Get
        Set(ByVal value As Integer)
            iYearNo = value
        End Set
    End Property
    <DataMember>
    Public Property WeekNo() As Integer
        Get
            Return iWeekNo
        End Get
        Set(ByVal value As Integer)
            iWeekNo = value
        End Set
    End Property
    <DataMember>
    Public Property DayNo() As Integer
        Get
            Return iDayNo
        End Get
        Set(ByVal value As Integer)
            iDayNo = value
        End Set
    End Property
    <DataMember>
    Public Property TaskNo() As Integer
        Get
            Return iTaskNo
        End Get
        Set(ByVal value As Integer)
            iTaskNo = value
        End Set
    End Property
    ''' <summary>
    ''' If never set, this holds the default Date value, MinValue, and is serialised as that value
    ''' rather than being left out.
    ''' </summary>
    <DataMember>
    Public Property SaveDateTime() As Date
        Get
            Return dtSavedateTime
        End Get
        Set(ByVal value As Date)
            dtSavedateTime = value
        End Set
    End Property
    ''' <summary>
    ''' NumberOfPeople is a String on the contract but is stored as an Integer. Setting "3" stores
    ''' 3, and it reads back as "3". Text that will not convert throws on set.
    ''' </summary>
    <DataMember>
    Public Property NumberOfPeople() As String
        Get
            ' The Integer is turned into its decimal text on the way out, so leading zeros or
            ' spaces given on set are not kept: " 03" reads back as "3".
            Return iNumberOfPeople
        End Get
        Set(ByVal value As String)
            ' The String is converted by Visual Basic's rules: Nothing becomes 0, and a fractional
            ' value is rounded to even, so "2.5" stores 2 and "3.5" stores 4. The data contract
            ' writes through this setter, so the same conversion runs when an entry is
            ' deserialised.
            iNumberOfPeople = value
        End Set
    End Property
    <DataMember>
    Public Property HoursNormal() As String
        Get
            Return sHoursNormal
        End Get
        Set(ByVal value As String)
            ' Text is stored exactly as given, so "7.5", "7,5" and "" are all kept, and any
            ' parsing is left to the code that reads the value.
            sHoursNormal = value
        End Set
    End Property
    <DataMember>
    Public Property RateNormal() As String
        Get
            Return sRateNormal
        End Get
        Set(ByVal value As String)
            sRateNormal = value
        End Set
    End Property
    <DataMember>
    Public Property HoursOvertime() As String
        Get
            Return sHoursOvertime
        End Get
        Set(ByVal value As String)
            sHoursOvertime = value
        End Set
    End Property
    <DataMember>
    Public Property RateOvertime() As String
        Get
            Return sRateOvertime
        End Get
        Set(ByVal value As String)
            sRateOvertime = value
        End Set
    End Property
    <DataMember>
    Public Property HoursDouble() As String
        Get
            Return sHoursDouble
        End Get
        Set(ByVal value As String)
            sHoursDouble = value
        End Set
    End Property
    <DataMember>
    Public Property RateDouble() As String
        Get
            Return sRateDouble
        End Get
        Set(ByVal value As String)
            sRateDouble = value
        End Set
    End Property
    <DataMember>
    Public Property Expenses() As String
        Get
            Return sExpenses
        End Get
        Set(ByVal value As String)
            sExpenses = value
        End Set
    End Property
    <DataMember>
    Public Property Subsistence() As String
        Get
            Return sSubsistence
        End Get
        Set(ByVal value As String)
            sSubsistence = value
        End Set
    End Property
    ''' <summary>
    ''' Mileage is a whole number, unlike the text money fields.
    ''' </summary>
    <DataMember>
    Public Property Mileage() As Integer
        Get
            Return iMileage
        End Get
        Set(ByVal value As Integer)
            ' Negative values are stored as given; nothing here limits the range.
            iMileage = value
        End Set
    End Property
    <DataMember>
    Public Property BriefNotes() As String
        Get
            Return sBriefNotes
        End Get
        Set(ByVal value As String)
            ' The notes have no length limit or trimming in this type; the text is kept exactly as
            ' set.
            sBriefNotes = value
        End Set
    End Property
    <DataMember>
    Public Property MarkAsCompleted() As Integer
        Get
            Return iMarkAsCompleted
        End Get
        Set(ByVal value As Integer)
            iMarkAsCompleted = value
        End Set
    End Property

End Class
