' Describes the threaded connection of a thermowell: the thread type and length, plus an optional
' fitting with its diameter, length and material. It also offers standard fitting diameters and
' lengths as dictionaries from display label to value. The values are in inches, and the labels
' follow DisplayUnitStandard, which changes only the text and never the numbers. Each read of
' those properties builds a new dictionary.
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities

Namespace Core.Engineering.Thermowells
    <Serializable()> _
    Public Class ThreadProperties
#Region "Private Variables"
        Private _threadType As ThreadTypes
        Private _threadLength As Double
        Private _includeFitting As Boolean
        Private _fittingDiameter As Double
        Private _fittingLength As Double
        ''' <summary>
        ''' The constructor sets this to a new Material, so it does not start as Nothing.
        ''' </summary>
        Private _fittingMaterial As Material
        Private _displayUnitStandard As EngineeringUtil.UnitStandards
#End Region
#Region "Enumerators"
        Public Enum ThreadTypes
            NPT
            SAE
            MT
        End Enum
#End Region
#Region "Properties"
        Public Property DisplayUnitStandard As EngineeringUtil.UnitStandards
            Get
                Return Me._displayUnitStandard
            End Get
            Set(value As EngineeringUtil.UnitStandards)
                Me._displayUnitStandard = value
            End Set
        End Property

        Public Property ThreadType As ThreadTypes
            Get
                Return Me._threadType
            End Get
            Set(value As ThreadTypes)
                Me._threadType = value
            End Set
        End Property

        Public ReadOnly Property ThreadTypeString As String
            Get
                Return GetThreadTypeString(Me._threadType)
            End Get
        End Property

        Public ReadOnly Property ThreadTypeStringShort As String
            Get
                Return GetThreadTypeShortString(Me._threadType)
            End Get
        End Property

        Public Property ThreadLength As Double
            Get
                Return Me._threadLength
            End Get
            Set(value As Double)
                Me._threadLength = value
            End Set
        End Property

        Public Property IncludeFitting As Boolean
            Get
                Return Me._includeFitting
            End Get
            Set(value As Boolean)
                Me._includeFitting = value
            End Set
        End Property

        Public Property FittingDiameter As Double
            Get
                Return Me._fittingDiameter
            End Get
            Set(value As Double)
                Me._fittingDiameter = value
            End Set
        End Property

        Public Property FittingLength As Double
            Get
                Return Me._fittingLength
            End Get
            Set(value As Double)
                Me._fittingLength = value
            End Set
        End Property

        Public Property FittingMaterial As Material
            Get
                Return Me._fittingMaterial
            End Get
            Set(value As Material)
                Me._fittingMaterial = value
            End Set
        End Property

        ''' <summary>
        ''' Only SAE has a standard length, 0.51; NPT and MT both give 0.
        ''' </summary>
        Public ReadOnly Property StandardThreadLength As Double
            Get
                Select Case Me._threadType
                    Case ThreadTypes.SAE
                        Return 0.51
                    Case Else
                        Return 0
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Each value is taken as inches: it is divided by 12 to get feet, converted to meters,
        ''' multiplied by 1000 for millimeters, rounded to three places and shown with two decimals.
        ''' With the standard foot-to-meter factor, 2.75 becomes 69.85mm. The labels are the keys,
        ''' so two values that gave the same label would make Add throw.
        ''' </summary>
        Public ReadOnly Property StandardFittingDiameters As Dictionary(Of String, Double)
            Get
                Dim vals As New List(Of Double)
                Dim standards As New Dictionary(Of String, Double)
                vals.Add(2.75)
                vals.Add(3)
                vals.Add(3.25)
                vals.Add(3.5)
                vals.Add(4.5)
                For Each val As Double In vals
                    If Me.DisplayUnitStandard = LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil.UnitStandards.Metric Then
                        standards.Add(Math.Round(1000 * EngineeringUtil.ConvertLength(val / 12, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter), 3).ToString("0.00") & "mm", val)
                    Else
                        ' Chr(&H22) is the double-quote character, used as an inch mark after the
                        ' fraction text.
                        standards.Add(EngineeringUtil.FormatAsFraction(val) & Chr(&H22), val)
                    End If
                Next
                Return standards
            End Get
        End Property

        ''' <summary>
        ''' Builds its labels the same way as StandardFittingDiameters, here for 2.5, 2.75 and 3
        ''' inches.
        ''' </summary>
        Public ReadOnly Property StandardFittingLengths As Dictionary(Of String, Double)
            Get
                Dim vals As New List(Of Double)
                Dim standards As New Dictionary(Of String, Double)
                vals.Add(2.5)
                vals.Add(2.75)
                vals.Add(3)
                For Each val As Double In vals
                    If Me.DisplayUnitStandard = LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil.UnitStandards.Metric Then
                        standards.Add(Math.Round(1000 * EngineeringUtil.ConvertLength(val / 12, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter), 3).ToString("0.00") & "mm", val)
                    Else
                        standards.Add(EngineeringUtil.FormatAsFraction(val) & Chr(&H22), val)
                    End If
                Next
                Return standards
            End Get
        End Property
#End Region
#Region "Methods"
        ''' <summary>
        ''' Gives the long name for each type; any value outside the enumeration gives an empty
        ''' string.
        ''' </summary>
        Public Shared Function GetThreadTypeString(ByVal type As ThreadTypes) As String
            Select Case type
                Case ThreadTypes.NPT
                    Return "NPT Thread"
                Case ThreadTypes.SAE
                    Return "SAE Thread"
                Case ThreadTypes.MT
                    Return "Machine Thread"
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Uses the enum member name, for example MT for the type whose long name is Machine
        ''' Thread.
        ''' </summary>
        Public Shared Function GetThreadTypeShortString(ByVal type As ThreadTypes) As String
            Return type.ToString
        End Function
#End Region
#Region "Constructors"
        ''' <summary>
        ''' New instances default to NPT; the numeric fields start at 0, IncludeFitting at False,
        ''' and DisplayUnitStandard at its enumeration's zero value.
        ''' </summary>
        Public Sub New()
            Me._threadType = ThreadTypes.NPT
            Me._fittingMaterial = New Material
        End Sub
#End Region
    End Class
End Namespace
