' Describes a process stream: display settings, a fluid and its kind, velocity and flow rate,
' temperature and pressure bounds, and the pipe it runs in. Velocity and flow rate form a pair:
' FluidVelocityKnown chooses which one is returned as stored and which is computed from it through
' the fluid's density and the pipe's inner radius in English units. The validators test
' MaxTemperature against a material's data range and, for flanges, against the range for a rating.
' ObjectGraph extends the base JObject with nested graphs for display, fluid and pipe, and
' FillFromObjectGraph fills the existing child objects from it, so the constructor must have
' created them first.
Imports LANDAVEL.Apps.Common.Core.Engineering.Substances.Fluids
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Newtonsoft.Json.Linq
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Processes

    <Serializable> Public Class Process : Inherits EngineeringObject

#Region " Class Variables "

        ''' <summary>
        ''' Created by the constructor and filled in place by FillFromObjectGraph.
        ''' </summary>
        Private _displaySettings As DisplaySettings

        ' Fluid
        Private _fluidType As FluidTypes
        ''' <summary>
        ''' Defaults to a new Fluid; its Density feeds both flow conversions, and FluidTypeString
        ''' casts it to ObjectBase to read a name.
        ''' </summary>
        Private _fluid As IFluid
        ''' <summary>
        ''' Chooses the stored side of the pair: True keeps _fluidVelocity and derives flow rate,
        ''' False (the default) keeps _fluidFlowRate and derives velocity.
        ''' </summary>
        Private _fluidVelocityKnown As Boolean
        Private _fluidVelocity As Nullable(Of Decimal)
        Private _fluidFlowRate As Nullable(Of Decimal)

        ' Temperature & Pressure
        Private _maxTemperature As Nullable(Of Decimal)
        Private _minTemperature As Nullable(Of Decimal)
        Private _maxPressure As Nullable(Of Decimal)
        Private _minPressure As Nullable(Of Decimal)

        ' Pipe
        Private _pipe As Pipe

#End Region

        Public Property Display() As DisplaySettings
            Get
                Return Me._displaySettings
            End Get
            Set
                Me._displaySettings = value
            End Set
        End Property


#Region " Fluid Properties "

        Public Property FluidType() As FluidTypes
            Get
                Return _fluidType
            End Get
            Set(value As FluidTypes)
                _fluidType = value
            End Set
        End Property

        Public Property Fluid() As IFluid
            Get
                Return _fluid
            End Get
            Set(value As IFluid)
                _fluid = value
            End Set
        End Property

        ''' <summary>
        ''' shortForm returns just the fluid name, possibly empty; otherwise Other, Gas and Liquid
        ''' get the name appended, e.g. Gas with a fluid named Nitrogen gives "Gas: Nitrogen". The
        ''' cast requires the fluid object to derive from ObjectBase.
        ''' </summary>
        Public ReadOnly Property FluidTypeString(shortForm As Boolean) As String
            Get
                Dim fluidName As String = String.Empty

                If _fluid IsNot Nothing AndAlso Not String.IsNullOrEmpty(CType(_fluid, ObjectBase).Name) Then fluidName = CType(_fluid, ObjectBase).Name

                If shortForm Then
                    Return fluidName
                Else
                    Select Case _fluidType

                        Case FluidTypes.Other
                            Return "Other" & IIf(Not String.IsNullOrEmpty(fluidName), ": " & fluidName, String.Empty)

                        Case FluidTypes.Gas
                            Return "Gas" & IIf(Not String.IsNullOrEmpty(fluidName), ": " & fluidName, String.Empty)

                        Case FluidTypes.Liquid
                            Return "Liquid" & IIf(Not String.IsNullOrEmpty(fluidName), ": " & fluidName, String.Empty)

                        ' Steam lands here, and the fluid name is dropped from the long form.
                        Case Else
                            Return TextUtil.GetParsedOnTitleCase(_fluidType.ToString)

                    End Select
                End If
            End Get
        End Property

        Public Enum FluidTypes
            Other = 0
            Steam
            Liquid
            Gas
        End Enum

        Public Property FluidVelocityKnown As Boolean
            Get
                Return _fluidVelocityKnown
            End Get
            Set(value As Boolean)
                _fluidVelocityKnown = value
            End Set
        End Property

        Public Property FluidVelocity() As Nullable(Of Decimal)
            Get
                ' When velocity is the derived side, the stored value is ignored and recomputed on
                ' each read.
                If _fluidVelocityKnown Then
                    Return _fluidVelocity
                Else
                    Return GetVelocityFromFlowRate()
                End If
            End Get
            Set(value As Nullable(Of Decimal))
                ' Stored whatever the flag is, so a written velocity is read back only while
                ' FluidVelocityKnown is True.
                _fluidVelocity = value
            End Set
        End Property

        Public Property FluidFlowRate() As Nullable(Of Decimal)
            Get
                If _fluidVelocityKnown Then
                    Return GetFlowRateFromVelocity()
                Else
                    Return _fluidFlowRate
                End If
            End Get
            Set(value As Nullable(Of Decimal))
                ' Stored whatever the flag is, and read back only while FluidVelocityKnown is
                ' False.
                _fluidFlowRate = value
            End Set
        End Property

        Private Function GetVelocityFromFlowRate() As Nullable(Of Decimal)
            ' Returns Nothing unless both density and the stored flow rate have values.
            Dim density As Nullable(Of Decimal) = _fluid.Density
            If density.HasValue And _fluidFlowRate.HasValue Then
                ' Dividing by 12 turns the pipe radius, taken here as inches, into feet for the
                ' English-unit formula; e.g. an inner diameter of 2.067 gives 1.0335 / 12 =
                ' 0.086125.
                Dim pInnerRadius As Decimal = _pipe.InnerRadius / 12
                Return EngineeringUtil.GetFluidVelocity(pInnerRadius, density.Value, _fluidFlowRate.Value, EngineeringUtil.UnitStandards.English)
            Else
                Return Nothing
            End If
        End Function

        Private Function GetFlowRateFromVelocity() As Nullable(Of Decimal)
            Dim density As Nullable(Of Decimal) = _fluid.Density
            ' Mirror of GetVelocityFromFlowRate: needs density and the stored velocity, otherwise
            ' Nothing.
            If density.HasValue And _fluidVelocity.HasValue Then
                Dim pInnerRadius As Decimal = _pipe.InnerRadius / 12
                Return EngineeringUtil.GetFluidFlowRate(pInnerRadius, density.Value, _fluidVelocity.Value, EngineeringUtil.UnitStandards.English)
            Else
                Return Nothing
            End If
        End Function

#End Region

#Region " Temperature And Pressure "

        Public Property MaxTemperature() As Nullable(Of Decimal)
            Get
                Return _maxTemperature
            End Get
            Set(value As Nullable(Of Decimal))
                _maxTemperature = value
            End Set
        End Property

        Public Property MinTemperature() As Nullable(Of Decimal)
            Get
                Return _minTemperature
            End Get
            Set(value As Nullable(Of Decimal))
                _minTemperature = value
            End Set
        End Property

        Public Property MaxPressure() As Nullable(Of Decimal)
            Get
                Return _maxPressure
            End Get
            Set(value As Nullable(Of Decimal))
                _maxPressure = value
            End Set
        End Property

        Public Property MinPressure() As Nullable(Of Decimal)
            Get
                Return _minPressure
            End Get
            Set(value As Nullable(Of Decimal))
                _minPressure = value
            End Set
        End Property

#End Region

#Region " Pipe Callback "

        Public Property Pipe() As Pipe
            Get
                Return _pipe
            End Get
            Set(value As Pipe)
                _pipe = value
            End Set
        End Property

#End Region

#Region " Validators "

        ''' <summary>
        ''' A Nothing material passes; otherwise it fails only when MaxTemperature lies outside the
        ''' material's data range, e.g. 900 against a range of -20 to 800.
        ''' </summary>
        Public Function ValidateMaterial(mat As Materials.Material) As Boolean
            If mat IsNot Nothing Then
                ' The bounds are compared with MaxTemperature as they are, with no unit
                ' conversion, and MinTemperature is not checked.
                Dim lowestTempF As Decimal = mat.LowestDataTempF
                Dim highestTempF As Decimal = mat.HighestDataTempF

                ' Comparing a Nullable MaxTemperature yields Boolean?, so an unset maximum gives
                ' Nothing on both sides; If treats Nothing as False and the material passes.
                Dim lessThanLowTemp As Boolean? = Me.MaxTemperature < lowestTempF
                Dim greaterThanHighTemp As Boolean? = Me.MaxTemperature > highestTempF

                ' The combined result reuses greaterThanHighTemp.
                greaterThanHighTemp = lessThanLowTemp OrElse greaterThanHighTemp

                If greaterThanHighTemp Then Return False
            End If
            Return True
        End Function

        Public Function ValidateFlangeMaterial(mat As Materials.Material, flangeRating As Decimal) As Boolean
            ' The general material check must pass first; then a rating of 0 or less fails, while
            ' a Nothing material with a positive rating passes.
            If ValidateMaterial(mat) Then
                If flangeRating > 0 Then
                    If mat IsNot Nothing Then
                        ' Same nullable comparison as ValidateMaterial, but against the
                        ' temperature range the material has data for at this flange rating.
                        Dim lowestTempAtClassF As Decimal = mat.LowestFlangeWorkingPressuresDataTempF(flangeRating)
                        Dim highestTempAtClassF As Decimal = mat.HighestFlangeWorkingPressuresDataTempF(flangeRating)

                        Dim lessThanLowTemp As Boolean? = Me.MaxTemperature < lowestTempAtClassF
                        Dim greaterThanHighTemp As Boolean? = Me.MaxTemperature > highestTempAtClassF

                        greaterThanHighTemp = lessThanLowTemp OrElse greaterThanHighTemp

                        If greaterThanHighTemp Then Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If

            Return True
        End Function

#End Region

#Region " Construction "

        Public Sub New()
            Me.New(0)
        End Sub

        Public Sub New(id As Integer)
            Me.New(id, String.Empty)
        End Sub


        ''' <summary>
        ''' All constructors end here; the child objects are created so ObjectGraph and
        ''' FillFromObjectGraph can dereference them, FluidType starts as Other and flow rate is the
        ''' stored side.
        ''' </summary>
        Public Sub New(id As Integer, name As String)
            MyBase.New(id, name)

            _displaySettings = New DisplaySettings
            _fluid = New Fluid
            _pipe = New Pipe
        End Sub

#End Region

#Region " Object Graph "

        Public Overrides ReadOnly Property ObjectGraph As JObject
            Get
                Return Me.ObjectGraph(String.Empty)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As JObject
            Get
                ' Starts from the base class graph so inherited keys share the object and the same
                ' keyPrefix.
                Dim superObjGraph As JObject = MyBase.ObjectGraph(keyPrefix)

                ' Display, Fluid and Pipe become nested JObjects, each also given keyPrefix for
                ' its own keys.
                superObjGraph(keyPrefix & "Display") = Me.Display.ObjectGraph(keyPrefix)
                superObjGraph(keyPrefix & "FluidType") = Me.FluidType.ToString
                superObjGraph(keyPrefix & "Fluid") = Me.Fluid.ObjectGraph(keyPrefix)
                superObjGraph(keyPrefix & "FluidVelocityKnown") = Me.FluidVelocityKnown
                ' Both values go through the getters, so one of them is the derived figure, or
                ' null when it cannot be computed. The temperature and pressure bounds are not
                ' written.
                superObjGraph(keyPrefix & "FluidVelocity") = Me.FluidVelocity
                superObjGraph(keyPrefix & "FluidFlowRate") = Me.FluidFlowRate
                superObjGraph(keyPrefix & "Pipe") = Me.Pipe.ObjectGraph(keyPrefix)

                Return superObjGraph
            End Get
        End Property

        Public Overrides Sub FillFromObjectGraph(jObj As JObject)
            Me.FillFromObjectGraph(jObj, String.Empty)
        End Sub

        Public Overrides Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)

            ' The nested value from ParseJSONObjectValue is parsed with
            ' JsonConvert.DeserializeObject and handed to the existing Display, which is filled in
            ' place.
            Me.Display.FillFromObjectGraph(Newtonsoft.Json.JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Display", Nothing)), keyPrefix)
            ' An unreadable fluid type falls back to Other.
            Me.FluidType = Helper.ParseEnum(GetType(Process.FluidTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "FluidType"), Process.FluidTypes.Other)
            Me.Fluid.FillFromObjectGraph(Newtonsoft.Json.JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Fluid", Nothing)), keyPrefix)

            Dim fvk As String = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "FluidVelocityKnown", String.Empty)
            Dim velocityKnown As Boolean
            ' A missing or non-Boolean value leaves the current flag unchanged.
            If Boolean.TryParse(fvk, velocityKnown) Then Me.FluidVelocityKnown = velocityKnown

            Dim flv As String = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "FluidVelocity", String.Empty)
            ' Missing or non-numeric values leave the fields untouched; both saved values are
            ' stored raw, and the getters then ignore whichever one the flag marks as derived.
            If IsNumeric(flv) Then Me.FluidVelocity = TextUtil.ParseDec(flv)
            Dim ffr As String = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "FluidFlowRate", String.Empty)
            If IsNumeric(ffr) Then Me.FluidFlowRate = TextUtil.ParseDec(ffr)

            ' Pipe is filled in place rather than replaced, so its inner-diameter table survives
            ' the load.
            Pipe.FillFromObjectGraph(Newtonsoft.Json.JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Pipe", Nothing)), keyPrefix)
        End Sub

#End Region

    End Class

End Namespace
