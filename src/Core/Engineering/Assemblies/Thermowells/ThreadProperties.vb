' Describes a thermowell's threaded connection: thread type, size, thread length, and an optional
' fitting with its own diameter, length and material. It supplies lookup tables that map a thread
' type and nominal size to a thread diameter or root diameter, plus fitting diameter and length
' option lists for the user interface. Description builds the display text, and ObjectGraph and
' FillFromObjectGraph write and read the same prefixed JSON keys. Lookups match sizes exactly and
' return 0.0 when nothing matches, so callers must treat zero as "no table value".
Imports Newtonsoft.Json.Linq
Imports Shenker.Library
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities

Namespace Core.Engineering.Assemblies.Thermowells
    <Serializable()> _
    Public Class ThreadProperties
        Inherits EngineeringObject

#Region " Thread Type "

        ''' <summary>
        ''' New instances start as NPT, which is also the fallback when a stored type cannot be
        ''' parsed.
        ''' </summary>
        Private _threadType As ThreadTypes = ThreadTypes.NPT
        ''' <summary>
        ''' JSON stores the member name rather than the number, so the gaps between values have no
        ''' effect on saved data, but renaming a member does.
        ''' </summary>
        Public Enum ThreadTypes
            NPT = 0     ' NPT Thread
            NPSM = 10   ' NPSM Thread
            NPS = 20    ' NPS Thread
            SAE = 100   ' SAE Modified Thread
            MT = 200    ' Machine Thread
            DIN_2999_Parallel_Pipe_Thread = 300 ' DIN 2999 parallel pipe thread (drawn with its thread length)
        End Enum
        Public Property ThreadType() As ThreadTypes
            Get
                Return _threadType
            End Get
            Set(value As ThreadTypes)
                _threadType = value
            End Set
        End Property
        ''' <summary>
        ''' The short form is the raw enum name. The long form is a fixed phrase for the first five
        ''' types.
        ''' </summary>
        Public Shared Function GetThreadTypeString(threadType As ThreadTypes, shortFormat As Boolean) As String
            If shortFormat Then
                Return threadType.ToString
            Else
                Select Case threadType
                    Case ThreadTypes.NPT
                        Return "NPT Thread"
                    Case ThreadTypes.NPSM
                        Return "NPSM Thread"
                    Case ThreadTypes.NPS
                        Return "NPS Thread"
                    Case ThreadTypes.SAE
                        Return "SAE Thread"
                    Case ThreadTypes.MT
                        Return "Machine Thread"
                    ' Any other value, including the DIN parallel-pipe type, gives an empty
                    ' long-form string.
                    Case Else
                        Return String.Empty
                End Select
            End If
        End Function

#End Region

#Region " Size "

        Private _size As Double
        Public Property Size() As Double
            Get
                Return _size
            End Get
            Set(value As Double)
                _size = value
            End Set
        End Property

#End Region

#Region " Thread Length "

        Private _threadLength As Double
        Public Property ThreadLength() As Double
            Get
                Return _threadLength
            End Get
            Set(value As Double)
                _threadLength = value
            End Set
        End Property

        ''' <summary>
        ''' Depends only on the thread type: 0.51 for SAE and 0.0 for every other type.
        ''' </summary>
        Public ReadOnly Property StandardThreadLength() As Double
            Get
                Select Case _threadType
                    Case ThreadTypes.SAE
                        Return 0.51
                    Case Else
                        Return 0.0
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Looks up a diameter from fixed tables for NPT, SAE and MT threads. For example, an NPT
        ''' thread of size 0.75 returns 0.875.
        ''' </summary>
        Public Shared Function GetThreadDiameter(thread As ThreadProperties) As Double
            Select Case thread.ThreadType
                Case ThreadTypes.NPT
                    ' Select Case compares Doubles exactly, so a size such as 1.51 matches only if
                    ' it is stored as exactly that literal; a computed or rounded value can miss
                    ' and return 0.0.
                    Select Case thread.Size
                        Case 0.5    '   1/2“
                            Return 0.68
                        Case 0.75   '   3/4"
                            Return 0.875
                        Case 1.0    '   1"
                            Return 1.1
                        Case 1.25   '   1-1/4"
                            Return 1.44
                        Case 1.5    '   1-1/2"
                            Return 1.68
                        Case 2.0    '   2"
                            Return 2.1683
                        Case 2.5    '   2-1/2"
                            Return 2.4
                    End Select
                Case ThreadTypes.SAE
                    Select Case thread.Size
                        Case 0.875  '   7/8“
                            Return 0.75
                    End Select
                Case ThreadTypes.MT
                    Select Case thread.Size
                        Case 1.5    '   1.50"
                            Return 1.25
                        Case 1.51   '   1.51"
                            Return 1.25
                        Case 1.52   '   1.52"
                            Return 1.2
                        Case 1.6875 '   1-11/16"
                            Return 1.5
                        Case 1.75   '   1.75"
                            Return 1.59
                    End Select
            End Select
            ' Reached for NPSM, NPS and DIN threads and for any size not in the tables.
            Return 0.0
        End Function

        ''' <summary>
        ''' Same exact-size lookup as GetThreadDiameter, but with tables only for NPT and SAE, so MT
        ''' threads always return 0.0 here. For example, NPT 1.0 returns 1.1441.
        ''' </summary>
        Public Shared Function GetThreadRootDiameter(thread As ThreadProperties) As Double
            Select Case thread.ThreadType
                Case ThreadTypes.NPT
                    Select Case thread.Size
                        Case 0.5    '   1/2“
                            Return 0.7013
                        Case 0.75   '   3/4"
                            Return 0.9105
                        Case 1.0    '   1"
                            Return 1.1441
                        Case 1.25   '   1-1/4"
                            Return 1.4876
                        Case 1.5    '   1-1/2"
                            Return 1.7265
                        Case 2.0    '   2"
                            Return 2.1995
                        Case 2.5    '   2-1/2"
                            Return 2.6195
                    End Select
                Case ThreadTypes.SAE
                    Select Case thread.Size
                        Case 0.875  '   7/8“
                            Return 0.79
                    End Select
            End Select
            Return 0.0
        End Function

#End Region

#Region " Fitting "

        Private _includeFitting As Boolean
        Public Property IncludeFitting() As Boolean
            Get
                Return _includeFitting
            End Get
            Set(value As Boolean)
                _includeFitting = value
            End Set
        End Property
        Private _fittingDiameter As Double
        Public Property FittingDiameter() As Double
            Get
                Return _fittingDiameter
            End Get
            Set(value As Double)
                _fittingDiameter = value
            End Set
        End Property
        ''' <summary>
        ''' The option Ids are the inch values as strings, and the names are formatted in the
        ''' requested unit standard.
        ''' </summary>
        Public Shared Function GetStandardFittingDiameters(unitStandard As EngineeringUtil.UnitStandards) As Dictionary(Of Double, GenericObject)
            Dim standardsList As New List(Of Double)
            Dim standards As New Dictionary(Of Double, GenericObject)
            standardsList.Add(2.75) '   2-3/4"
            standardsList.Add(3.0)  '   3"
            standardsList.Add(3.25) '   3-1/4"
            standardsList.Add(3.5)  '   3-1/2"
            standardsList.Add(4.5)  '   4-1/2"
            For Each dbl As Double In standardsList
                standards.Add(dbl, New GenericObject With {.Id = CStr(dbl), .Name = EngineeringUtil.GetDimensionString(unitStandard, dbl)})
            Next
            Return standards
        End Function
        Private _fittingLength As Double
        Public Property FittingLength() As Double
            Get
                Return _fittingLength
            End Get
            Set(value As Double)
                _fittingLength = value
            End Set
        End Property
        ''' <summary>
        ''' Same pattern as the diameter list, covering 2.5, 2.75 and 3.0 inches.
        ''' </summary>
        Public Shared Function GetStandardFittingLengths(unitStandard As EngineeringUtil.UnitStandards) As Dictionary(Of Double, GenericObject)
            Dim standardsList As New List(Of Double)
            Dim standards As New Dictionary(Of Double, GenericObject)
            standardsList.Add(2.5)  '   2-1/2"
            standardsList.Add(2.75) '   2-3/4"
            standardsList.Add(3.0)  '   3"
            For Each dbl As Double In standardsList
                standards.Add(dbl, New GenericObject With {.Id = CStr(dbl), .Name = EngineeringUtil.GetDimensionString(unitStandard, dbl)})
            Next
            Return standards
        End Function

        Private _fittingMaterial As New Material
        Public Property FittingMaterial() As Material
            Get
                Return _fittingMaterial
            End Get
            Set(value As Material)
                _fittingMaterial = value
            End Set
        End Property
        ''' <summary>
        ''' False when no fitting material is set or when its name is null or empty.
        ''' </summary>
        Public ReadOnly Property HasFittingMaterial() As Boolean
            Get
                Return If(_fittingMaterial Is Nothing, False, Not String.IsNullOrEmpty(_fittingMaterial.Name))
            End Get
        End Property

#End Region

#Region " Overrides "

        ''' <summary>
        ''' Produces thread type text, size, and a third entry that combines the thread length and
        ''' fitting details. For example, a thread length of 0.5 with no fitting adds only the "Len
        ''' (TL)" text.
        ''' </summary>
        Overloads Overrides ReadOnly Property Description(ByVal displaySettings As DisplaySettings) As String
            Get
                Dim data As New List(Of String)
                data.Add(GetThreadTypeString(ThreadType, False))
                data.Add(EngineeringUtil.GetDimensionString(displaySettings.DimensionUnits, Size))
                Dim fitting As New List(Of String)
                ' The fitting parts are gathered only when a fitting is included; they are joined
                ' into a "w/ ... Fitting" phrase below.
                If _includeFitting Then
                    fitting.Add(EngineeringUtil.GetDimensionString(displaySettings.DimensionUnits, _fittingDiameter, 2) + " Dia (A)")
                    fitting.Add(EngineeringUtil.GetDimensionString(displaySettings.DimensionUnits, _fittingLength, 2) + " Len (B)")
                    fitting.Add(_fittingMaterial.Name)
                End If
                ' The third entry is an empty string when the thread length is not positive and no
                ' fitting is included; otherwise it holds either part or both.
                data.Add(If(_threadLength > 0.0, EngineeringUtil.GetDimensionString(displaySettings.DimensionUnits, _threadLength, 2) + " Len (TL)", String.Empty) + If(_includeFitting, " w/ " + TextUtil.JoinFromListOfString(fitting, ", ") + " Fitting", String.Empty))
                Dim result = TextUtil.JoinFromListOfString(data, ", ")
                Return result
            End Get
        End Property

#End Region

#Region " JSON "

        Overloads Overrides ReadOnly Property ObjectGraph As JObject
            Get
                Return ObjectGraph(String.Empty)
            End Get
        End Property
        Overloads Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As JObject
            Get
                ' Removes the base-object keys and then writes this class's values. The keys used
                ' are Type and Length, with no thread-specific word, so the prefix is what tells
                ' them apart from other entries in a shared object.
                Dim jObj As JObject = MyBase.ObjectGraph(keyPrefix)
                'these fields are not shared as properties among all Engineering Properties objects. Ensure they are removed
                jObj.Remove(keyPrefix + "Id")
                jObj.Remove(keyPrefix + "TypeClass")
                jObj.Remove(keyPrefix + "Name")
                jObj.Remove(keyPrefix + "UserId")
                jObj.Remove(keyPrefix + "DisplaySettings")
                jObj(keyPrefix & "Type") = ThreadType.ToString
                jObj(keyPrefix & "Length") = ThreadLength
                jObj(keyPrefix & "IncludeFitting") = IncludeFitting
                jObj(keyPrefix & "Fitting_Diameter") = FittingDiameter
                jObj(keyPrefix & "Fitting_Length") = FittingLength
                ' The fitting material is nested as its own graph and is read back by
                ' FillFromObjectGraph through GetMaterialFromObjectGraph.
                jObj(keyPrefix & "Fitting_Material") = FittingMaterial.ObjectGraph(False)
                Return jObj
            End Get
        End Property

        Overloads Overrides Sub FillFromObjectGraph(jObj As JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub
        ''' <summary>
        ''' Reads the keys written by ObjectGraph. A missing value takes the default passed to
        ''' ParseJSONObjectValue: 0 for lengths and diameters, False for the fitting flag, and an
        ''' empty string for the material.
        ''' </summary>
        Overloads Overrides Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)
            ' An unknown or missing type name becomes NPT, the same as the field's starting value.
            ThreadType = CType(Helper.ParseEnum(GetType(ThreadTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "Type"), ThreadTypes.NPT), ThreadTypes)
            ThreadLength = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "Length", 0))
            IncludeFitting = TextUtil.ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "IncludeFitting", False))
            FittingDiameter = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "Fitting_Diameter", 0))
            FittingLength = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "Fitting_Length", 0))
            FittingMaterial = Material.GetMaterialFromObjectGraph(AppHelper.ParseJSONObjectValue(jObj, keyPrefix + "Fitting_Material", String.Empty))
        End Sub

#End Region

    End Class
End Namespace
