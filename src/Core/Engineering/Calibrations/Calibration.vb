Imports System.Text

Namespace Core.Engineering.Calibrations

    ''' <summary>
    ''' Calibration adds only the service level and the constructors that fill the base class's
    ''' collections; the job, customer, equipment and technician data are all held in
    ''' CalibrationBase.
    ''' </summary>
    Public Class Calibration : Inherits CalibrationBase

        ''' <summary>
        ''' Unknown is -1, so Standard is 0 and is the default for an unset field.
        ''' </summary>
        Public Enum Levels
            ''' <summary>
            ''' Premium follows as 1, and GetLevelFromString maps text back to these members.
            ''' </summary>
            Unknown = -1
            Standard
            Premium
        End Enum

        Private _level As Levels
        Public Property Level() As Levels
            Get
                Return _level
            End Get
            Set(ByVal Value As Levels)
                _level = Value
            End Set
        End Property

        ''' <summary>
        ''' Chains with an empty Number, so all three constructors end in the full one and get the
        ''' same collections.
        ''' </summary>
        Sub New()
            ' Dates default to Date.Today, which has no time part.
            Me.New("", Date.Today)
        End Sub

        ''' <summary>
        ''' Date.Today is read when the object is built, so the calibration date is the day of
        ''' construction unless a caller sets it.
        ''' </summary>
        Sub New(ByVal number As String)
            Me.New(number, Date.Today)
        End Sub

        ''' <summary>
        ''' Every collection and the lab profile are created here, so callers can add to them
        ''' without Nothing checks.
        ''' </summary>
        Sub New(ByVal number As String, ByVal calDate As Date)
            ' CalibrationBase declares no constructor, so this calls its implicit one, which
            ' leaves every base field at its default until the lines below fill them.
            MyBase.New()
            Me.Number = number
            Me.CalibrationDate = calDate
            ' Each list is a non-generic SortedList ordered by key with the default comparer; Add
            ' throws on a duplicate or Nothing key, and ListToString relies on this ordering.
            Me.CalibratedProbes = New SortedList
            Me.MeasuringDevicesUsed = New SortedList
            Me.ComparisonProbesUsed = New SortedList
            Me.ReferenceMediumsUsed = New SortedList
            Me.LabEquipmentUsed = New SortedList
            ' The parameterless LabConditionProfile constructor starts temperature, humidity and
            ' pressure as empty strings.
            Me.LabCondition = New LabConditionProfile
            ' Set explicitly because the field's default 0 would read as Standard.
            Me._level = Levels.Unknown

        End Sub

        ''' <summary>
        ''' Joins the keys in sorted order, wrapping each key in pipes. Keys "A" and "B" give
        ''' "|A|B|", and an empty list gives "|". Because of the wrapping, a search for "|A|"
        ''' matches whole keys only. A Nothing list throws.
        ''' </summary>
        Public Shared Function ListToString(ByVal list As SortedList) As String
            Dim sb As New StringBuilder
            ' The enumerator returns DictionaryEntry items in ascending key order; changing the
            ' list while this loop runs makes MoveNext throw.
            Dim en As IDictionaryEnumerator = list.GetEnumerator
            Dim item As DictionaryEntry

            ' String keys are ordered character by character, so keys "9" and "10" come out as
            ' "|10|9|".
            Do While en.MoveNext
                item = en.Current
                ' Only keys are used and values are ignored; each key gets a leading pipe, and the
                ' pipe appended after the loop closes the last one.
                sb.Append("|" & item.Key)
            Loop

            sb.Append("|")

            Return sb.ToString
        End Function

        ''' <summary>
        ''' Exact, case-sensitive match, so "standard" or Nothing gives Unknown.
        ''' </summary>
        Public Shared Function GetLevelFromString(ByVal level As String) As Levels
            ' No trimming is done, so " Premium" with a leading space also gives Unknown; for
            ' Standard and Premium the texts equal the member names, so Level.ToString()
            ' round-trips through this function.
            Select Case level
                Case "Standard"
                    Return Levels.Standard
                Case "Premium"
                    Return Levels.Premium
                Case Else
                    ' Unknown here is the same value the Calibration constructor sets, so unparsed
                    ' text and an unset level read alike.
                    Return Levels.Unknown
            End Select
        End Function

    End Class

    ''' <summary>
    ''' MustInherit. It creates none of its collections, so a subclass must set them, as Calibration
    ''' does.
    ''' </summary>
    Public MustInherit Class CalibrationBase

        Private _number As String
        Public Property Number() As String
            Get
                Return _number
            End Get
            Set(ByVal Value As String)
                _number = Value
            End Set
        End Property

        ''' <summary>
        ''' Until a constructor sets it, this holds the Date type's default value; every Calibration
        ''' constructor overwrites it.
        ''' </summary>
        Private _date As Date
        Public Property CalibrationDate() As Date
            Get
                Return _date
            End Get
            Set(ByVal Value As Date)
                _date = Value
            End Set
        End Property

        ''' <summary>
        ''' No constructor sets Customer or CustomerName and nothing here keeps them in step, so
        ''' both stay Nothing until assigned and can disagree.
        ''' </summary>
        Private _customer As String
        Public Property Customer() As String
            Get
                Return _customer
            End Get
            Set(ByVal Value As String)
                _customer = Value
            End Set
        End Property

        Private _customerName As String
        Public Property CustomerName() As String
            Get
                Return _customerName
            End Get
            Set(ByVal Value As String)
                _customerName = Value
            End Set
        End Property

        ''' <summary>
        ''' PurchaseOrder and WorkOrder are free text with no format checks.
        ''' </summary>
        Private _purchaseOrder As String
        Public Property PurchaseOrder() As String
            Get
                Return _purchaseOrder
            End Get
            Set(ByVal Value As String)
                _purchaseOrder = Value
            End Set
        End Property

        Private _workOrder As String
        Public Property WorkOrder() As String
            Get
                Return _workOrder
            End Get
            Set(ByVal Value As String)
                _workOrder = Value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the list itself, so callers add entries in place; assigning a new
        ''' list through the setter drops every entry added so far.
        ''' </summary>
        Private _calibratedProbes As SortedList
        Public Property CalibratedProbes() As SortedList
            Get
                Return _calibratedProbes
            End Get
            Set(ByVal Value As SortedList)
                _calibratedProbes = Value
            End Set
        End Property

        Private _measuringDevicesUsed As SortedList
        Public Property MeasuringDevicesUsed() As SortedList
            Get
                Return _measuringDevicesUsed
            End Get
            Set(ByVal Value As SortedList)
                _measuringDevicesUsed = Value
            End Set
        End Property

        Private _comparisonProbesUsed As SortedList
        Public Property ComparisonProbesUsed() As SortedList
            Get
                Return _comparisonProbesUsed
            End Get
            Set(ByVal Value As SortedList)
                _comparisonProbesUsed = Value
            End Set
        End Property

        Private _referenceMediumsUsed As SortedList
        Public Property ReferenceMediumsUsed() As SortedList
            Get
                Return _referenceMediumsUsed
            End Get
            Set(ByVal value As SortedList)
                _referenceMediumsUsed = value
            End Set
        End Property

        Private _labEquipmentUsed As SortedList
        Public Property LabEquipmentUsed() As SortedList
            Get
                Return _labEquipmentUsed
            End Get
            Set(ByVal Value As SortedList)
                _labEquipmentUsed = Value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the keyed lists above, this is one free-text string, so ListToString does not
        ''' apply to it.
        ''' </summary>
        Private _additionalEquipmentUsed As String
        Public Property AdditionalEquipmentUsed() As String
            Get
                Return _additionalEquipmentUsed
            End Get
            Set(ByVal Value As String)
                _additionalEquipmentUsed = Value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the profile object itself, so setting its Temperature, Humidity or
        ''' Pressure changes this calibration directly.
        ''' </summary>
        Private _labCondition As LabConditionProfile
        Public Property LabCondition() As LabConditionProfile
            Get
                Return _labCondition
            End Get
            Set(ByVal Value As LabConditionProfile)
                _labCondition = Value
            End Set
        End Property

        ''' <summary>
        ''' No constructor sets LabTechnician or LabTechnicianName, and nothing ties the two
        ''' together.
        ''' </summary>
        Private _labTechnician As String
        Public Property LabTechnician() As String
            Get
                Return _labTechnician
            End Get
            Set(ByVal Value As String)
                _labTechnician = Value
            End Set
        End Property

        Private _labTechnicianName As String
        Public Property LabTechnicianName() As String
            Get
                Return _labTechnicianName
            End Get
            Set(ByVal Value As String)
                _labTechnicianName = Value
            End Set
        End Property

    End Class


    ''' <summary>
    ''' Conditions are stored as entered text, with no units or parsing.
    ''' </summary>
    Public Class LabConditionProfile

        Private _temperature As String
        Public Property Temperature() As String
            Get
                Return _temperature
            End Get
            Set(ByVal Value As String)
                _temperature = Value
            End Set
        End Property

        Private _humidity As String
        Public Property Humidity() As String
            Get
                Return _humidity
            End Get
            Set(ByVal Value As String)
                _humidity = Value
            End Set
        End Property

        Private _pressure As String
        Public Property Pressure() As String
            Get
                Return _pressure
            End Get
            Set(ByVal Value As String)
                _pressure = Value
            End Set
        End Property

        ''' <summary>
        ''' Chains with empty strings, so all three readings start as "" rather than Nothing.
        ''' </summary>
        Sub New()
            Me.New("", "", "")
        End Sub

        ''' <summary>
        ''' Values are stored as given, with no check for empty or Nothing text.
        ''' </summary>
        Sub New(ByVal temperature As String, ByVal humidity As String, ByVal pressure As String)
            Me.Temperature = temperature
            Me.Humidity = humidity
            Me.Pressure = pressure
        End Sub

    End Class

End Namespace
