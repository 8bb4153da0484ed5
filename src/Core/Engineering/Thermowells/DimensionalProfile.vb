' Holds the pass or fail outcome of several thermowell checks, together with a maximum insertion
' depth, all as plain settable values that other code must fill in; nothing here computes them.
' The shared GetStatusString turns any status into display text tagged with a color style class.
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Thermowells


    Public Class DimensionalProfile
        Inherits ObjectBase

        ''' <summary>
        ''' Fail is 0, the default for an enum field, so every status of a newly constructed profile
        ''' reads as Fail until a caller sets it.
        ''' </summary>
        Public Enum StatusTypes
            [Fail] = 0
            [Pass] = 1
        End Enum

#Region " Public Properties "

        Private _overallStatus As StatusTypes
        Public Property OverallStatus() As StatusTypes
            Get
                Return _overallStatus
            End Get
            Set(ByVal value As StatusTypes)
                _overallStatus = value
            End Set
        End Property

        Private _cyclicStressStatus As StatusTypes
        Public Property CyclicStressStatus() As StatusTypes
            Get
                Return _cyclicStressStatus
            End Get
            Set(ByVal value As StatusTypes)
                _cyclicStressStatus = value
            End Set
        End Property

        Private _steadyStressStatus As StatusTypes
        Public Property SteadyStressStatus() As StatusTypes
            Get
                Return _steadyStressStatus
            End Get
            Set(ByVal value As StatusTypes)
                _steadyStressStatus = value
            End Set
        End Property

        Private _frequencyLimitStatus As StatusTypes
        Public Property FrequencyLimitStatus() As StatusTypes
            Get
                Return _frequencyLimitStatus
            End Get
            Set(ByVal value As StatusTypes)
                _frequencyLimitStatus = value
            End Set
        End Property

        Private _pressureLimitStatus As StatusTypes
        Public Property PressureLimitStatus() As StatusTypes
            Get
                Return _pressureLimitStatus
            End Get
            Set(ByVal value As StatusTypes)
                _pressureLimitStatus = value
            End Set
        End Property

        Private _dimensionalLimitStatus As StatusTypes
        Public Property DimensionalLimitStatus() As StatusTypes
            Get
                Return _dimensionalLimitStatus
            End Get
            Set(ByVal value As StatusTypes)
                _dimensionalLimitStatus = value
            End Set
        End Property

        ''' <summary>
        ''' Stored exactly as given; no unit or range is checked here.
        ''' </summary>
        Private _maxInsertionDepth As Double
        Public Property MaximumInsertionDepth() As Double
            Get
                Return _maxInsertionDepth
            End Get
            Set(ByVal value As Double)
                _maxInsertionDepth = value
            End Set
        End Property

#End Region

#Region " Public Shared Methods "

        ''' <summary>
        ''' Pass maps to the class Green and Fail to Red, and the enum name is the displayed text.
        ''' An integer outside the enum, cast to StatusTypes, keeps the empty class, and its
        ''' ToString yields the number itself.
        ''' </summary>
        Public Shared Function GetStatusString(ByVal status As StatusTypes) As String

            Dim colorStatus As String = String.Empty

            Select Case status
                Case StatusTypes.Pass : colorStatus = "Green"
                Case StatusTypes.Fail : colorStatus = "Red"
            End Select
            Return TextUtil.ApplyStyleClass(status.ToString, colorStatus)
        End Function

#End Region

    End Class

End Namespace
