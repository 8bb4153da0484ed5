' Models one thermowell design as a set of lengths and diameters in inches plus connection, shank,
' material and tagging choices, and turns it into catalog output. The Standard* properties look up
' the catalog value of each dimension in nested tables keyed on the process connection type and
' size, the shank style and response, the bore and the insertion depth. The part-number builder
' and CatalogOptions read the same private fields. They round each user value to four places,
' compare it with its standard, and write either a plain catalog symbol or an X with a readable
' note. The constructor creates every sub-object, and most members read these without a Nothing
' check, so every constructor path must pass through the three-argument one.
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ProcessConnection
Imports Shenker.Library
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Member
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ThermowellEngineeringThreads

Namespace Core.Engineering.Thermowells

    ''' <summary>
    ''' Marked Serializable, so every instance field, including the sub-objects built in the
    ''' constructor, is written along with the configuration when the object is serialized. Any
    ''' field added to this class must hold a serializable type, or serializing the whole design
    ''' fails at run time.
    ''' </summary>
    <Serializable()> Public Class ThermowellDesignConfiguration
        Inherits LANDAVELAssembly
        Implements IMemberChild, IAssemblyItemOld

        ''' <summary>
        ''' Thread forms for the sensor-side connection inside the well. NPSM is member 0 and is
        ''' therefore the default of a new configuration. Only NPT has a catalog letter, N. NPSM
        ''' contributes no character at all to the part number or to the bore field of
        ''' CatalogOptions.
        ''' </summary>
        Public Enum InternalConnectionTypes
            NPSM
            NPT
        End Enum

        ' Kept in BusinessObject's store, which its ObjectGraph writes and reads.
        Public Property UserId() As String Implements IMemberChild.UserId
            Get
                Return MyBase.UserId
            End Get
            Set(ByVal Value As String)
                MyBase.UserId = Value
            End Set
        End Property
        Private _assemblyId As String
        Public Property AssemblyId() As String Implements IAssemblyItemOld.AssemblyId
            Get
                Return _assemblyId
            End Get
            Set(ByVal Value As String)
                _assemblyId = Value
            End Set
        End Property
        Private _assemblyName As String
        Public Property AssemblyName() As String Implements IAssemblyItemOld.AssemblyName
            Get
                Return _assemblyName
            End Get
            Set(ByVal Value As String)
                _assemblyName = Value
            End Set
        End Property
        Private _newId As Integer
        Public Property NewId() As Integer
            Get
                Return _newId
            End Get
            Set(value As Integer)
                _newId = value
            End Set
        End Property

        ''' <summary>
        ''' Shadows the base property so that a change of display units is also pushed into the
        ''' matching sensor configuration, while the getter still reads the base value. Because it
        ''' is declared Overloads rather than Overrides, a call made through a base-class reference
        ''' reaches the base setter and skips the sensor update. The setter dereferences the sensor
        ''' object, so it needs the one the constructor creates. A ProbeConfiguration assigned later
        ''' through MatchingSensorConfiguration only receives the unit standard on the next set.
        ''' </summary>
        Public Overloads Property DisplayUnitStandard() As EngineeringUtil.UnitStandards
            Get
                Return MyBase.DisplayUnitStandard
            End Get
            Set(value As EngineeringUtil.UnitStandards)
                MyBase.DisplayUnitStandard = value
                _matchingSensorConfiguration.DisplayUnitStandard = value
            End Set
        End Property


        ''' <summary>
        ''' Read by nearly every derived property. Its Type chooses the branch in each Standard*
        ''' table and the part-number layout, and its Size is the lookup key inside most branches.
        ''' It is never Nothing after construction. Replacing it drops the thread type that the
        ''' Thread setter copied into the previous instance, so assign the connection before the
        ''' thread.
        ''' </summary>
        Private _processConnection As ProcessConnection
        ''' <summary>
        ''' The external dimensionsfor the wetted end of the thermowell.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property ProcessConnection() As ProcessConnection
            Get
                Return _processConnection
            End Get
            Set(ByVal Value As ProcessConnection)
                _processConnection = Value
            End Set
        End Property


        ''' <summary>
        ''' Unknown is 0, so a new configuration starts with no shank style. Unknown maps to empty
        ''' display text and an empty catalog symbol. It also falls out of most root and tip tables,
        ''' which then return 0. GetShankStyleString strips the leading underscore of _Step before
        ''' building the display text.
        ''' </summary>
        Public Enum ShankStyleTypes
            Unknown = 0
            _Step
            Straight
            Tapered
        End Enum
        ''' <summary>
        ''' Defaults to Unknown until a style is chosen. With Unknown, StandardRootDiameter and
        ''' StandardTipDiameter return 0 for several connection types. StepFillet is always 0 for
        ''' any style other than _Step.
        ''' </summary>
        Private _shankStyleType As ShankStyleTypes
        Public Property ShankStyle() As ShankStyleTypes
            Get
                Return _shankStyleType
            End Get
            Set(ByVal Value As ShankStyleTypes)
                _shankStyleType = Value
            End Set
        End Property
        Public ReadOnly Property ShankStyleString() As String
            Get
                Return GetShankStyleString(ShankStyle)
            End Get
        End Property
        ''' <summary>
        ''' For any set style, passes the enum name through RightFrom on the underscore and then
        ''' through GetParsedOnTitleCase to get the display text. Unknown short-circuits to an empty
        ''' string. The encoders therefore write a note that begins with just " Shank" when no style
        ''' has been chosen.
        ''' </summary>
        Public Shared Function GetShankStyleString(ByVal shankStyle As ShankStyleTypes) As String
            If shankStyle <> ShankStyleTypes.Unknown Then
                Return TextUtil.GetParsedOnTitleCase(TextUtil.RightFrom(shankStyle.ToString, "_"))
            Else
                Return String.Empty
            End If
        End Function
        ''' <summary>
        ''' Overload for callers that have no response option. It assumes Standard, so the result
        ''' depends only on the shank style, and a Fast design read through this overload still gets
        ''' A, S or T.
        ''' </summary>
        Public Shared Function GetShankStyleCatalogSymbol(ByVal type As ShankStyleTypes) As String
            Return GetShankStyleCatalogSymbol(type, ShankResponseOptions.Standard)
        End Function
        ''' <summary>
        ''' Fast response overrides the style completely: any style, even Unknown, gives F.
        ''' Otherwise _Step gives A, Straight gives S and Tapered gives T. Unknown falls out of the
        ''' Select and returns an empty string, so the part number simply has no shank character.
        ''' Example: Tapered with Fast gives F, and Tapered with Standard gives T.
        ''' </summary>
        Public Shared Function GetShankStyleCatalogSymbol(ByVal type As ShankStyleTypes, ByVal shankResponse As ShankResponseOptions) As String
            If shankResponse = ShankResponseOptions.Fast Then
                Return "F"
            Else
                Select Case type
                    Case ShankStyleTypes._Step
                        Return "A"
                    Case ShankStyleTypes.Straight
                        Return "S"
                    Case ShankStyleTypes.Tapered
                        Return "T"
                End Select
                Return String.Empty
            End If
        End Function


        ''' <summary>
        ''' Standard is 0 and is therefore the default. Fast turns the shank symbol into F when the
        ''' two-argument symbol lookup is used. For a Sanitary_Capped straight shank, Fast also
        ''' removes the 0.385 bore choice and selects a standard root of 1/2 instead of 3/4.
        ''' </summary>
        Public Enum ShankResponseOptions
            Standard = 0
            Fast = 1
        End Enum
        Private _shankResponse As ShankResponseOptions
        Public Property ShankResponse() As ShankResponseOptions
            Get
                Return _shankResponse
            End Get
            Set(ByVal Value As ShankResponseOptions)
                _shankResponse = Value
            End Set
        End Property
        Public ReadOnly Property ShankResponseString() As String
            Get
                Return GetShankResponseString(_shankResponse)
            End Get
        End Property
        ''' <summary>
        ''' Returns the enum member name unchanged, so the text is exactly Standard or Fast.
        ''' Renaming a member changes what users see.
        ''' </summary>
        Public Shared Function GetShankResponseString(ByVal reponseOption As ShankResponseOptions) As String
            Return reponseOption.ToString
        End Function


        ''' <summary>
        ''' Every part-number layout and every CatalogOptions layout dereferences this for its
        ''' catalog symbol and name. It must stay non-Nothing, and the constructor supplies a new
        ''' Material for that reason.
        ''' </summary>
        Private _thermowellMaterial As Material
        Public Property ThermowellMaterial() As Material
            Get
                Return _thermowellMaterial
            End Get
            Set(ByVal Value As Material)
                _thermowellMaterial = Value
            End Set
        End Property


        ''' <summary>
        ''' Starts at NPSM, member 0, so a new design adds no internal-connection letter until NPT
        ''' is chosen.
        ''' </summary>
        Private _internalConnectionType As InternalConnectionTypes
        Public Property InternalConnectionType() As InternalConnectionTypes
            Get
                Return _internalConnectionType
            End Get
            Set(ByVal Value As InternalConnectionTypes)
                _internalConnectionType = Value
            End Set
        End Property
        ''' <summary>
        ''' Pairs the size derived from the process connection with the thread form. Example: a 3/4
        ''' weld-in well gives the 1/8 size followed by the enum name. The size text itself comes
        ''' from GetDimensionString in English units, whatever the display standard.
        ''' </summary>
        Public ReadOnly Property InternalConnectionTypeString() As String
            Get
                Return GetInternalConectionTypeString(InternalConnectionSize, _internalConnectionType)
            End Get
        End Property
        ''' <summary>
        ''' Only weld-in and sanitary weld-in connections get a smaller internal connection. A size
        ''' below 1 gives 0.125, a size from 1 up to but not including 1.25 gives 0.25, and a larger
        ''' size falls through to 0.5. Every other connection type always gives 0.5. Examples:
        ''' weld-in 3/4 gives 0.125, weld-in 1 gives 0.25, weld-in 1.25 gives 0.5, and threaded 3/4
        ''' gives 0.5.
        ''' </summary>
        Public ReadOnly Property InternalConnectionSize() As Double
            Get
                If _processConnection.Type = ProcessConnectionTypes.Weld_In Or _processConnection.Type = ProcessConnectionTypes.Sanitary_Weld_In Then
                    If _processConnection.Size < 1 Then
                        Return 0.125
                    ElseIf _processConnection.Size < 1.25 Then
                        Return 0.25
                    End If
                End If
                Return 0.5
            End Get
        End Property
        ''' <summary>
        ''' A size of zero or less is replaced by 0.5 before formatting, so the text always carries
        ''' a size. The size is formatted in English units whatever the display standard, and the
        ''' thread form's enum name follows after one space.
        ''' </summary>
        Public Shared Function GetInternalConectionTypeString(ByVal sensorConnectionSize As Double, ByVal type As InternalConnectionTypes) As String
            Return EngineeringUtil.GetDimensionString(EngineeringUtil.UnitStandards.English, If(sensorConnectionSize > 0, sensorConnectionSize, 0.5)) & " " & type.ToString
        End Function
        ''' <summary>
        ''' Only NPT yields a letter. NPSM returns an empty string, so the part number omits the
        ''' character rather than marking it with X.
        ''' </summary>
        Public Shared Function GetInternalConectionTypeCatalogSymbol(ByVal type As InternalConnectionTypes) As String
            Select Case type
                Case InternalConnectionTypes.NPT
                    Return "N"
            End Select
            Return String.Empty
        End Function


        ''' <summary>
        ''' Passes the current display units, connection type, shank style and response to the
        ''' shared builder. The process connection must exist, which the constructor guarantees.
        ''' </summary>
        Public ReadOnly Property StandardBoreSizesList() As Dictionary(Of String, Double)
            Get
                Return GetStandardBoreSizesList(DisplayUnitStandard, _processConnection.Type, _shankStyleType, _shankResponse)
            End Get
        End Property
        ''' <summary>
        ''' Builds the bore choices for a design, keyed by display text and valued in inches. 0.26
        ''' is always offered and marked (Std). 0.385 is added for Sanitary_Capped unless the shank
        ''' is Straight with Fast response. For every other connection type, 0.385 is added only
        ''' when the shank is Straight or Tapered. Example: Flanged with a _Step shank offers only
        ''' 0.26, while Sanitary_Capped with a _Step shank offers both.
        ''' </summary>
        Public Shared Function GetStandardBoreSizesList(ByVal inUnitStandard As EngineeringUtil.UnitStandards, ByVal processConnectionType As ProcessConnection.ProcessConnectionTypes, ByVal shankStyle As ThermowellDesignConfiguration.ShankStyleTypes, ByVal shankResponse As ThermowellDesignConfiguration.ShankResponseOptions) As Dictionary(Of String, Double)
            Dim theValues As New List(Of Double)
            Dim theList As New Dictionary(Of String, Double)
            ' Added before any branch runs, whatever the connection or shank, so the returned
            ' dictionary is never empty.
            theValues.Add(0.26)

            Select Case processConnectionType
                Case ProcessConnectionTypes.Sanitary_Capped
                    Select Case shankStyle
                        Case ThermowellDesignConfiguration.ShankStyleTypes.Straight
                            If shankResponse <> ThermowellDesignConfiguration.ShankResponseOptions.Fast Then
                                theValues.Add(0.385)
                            End If
                        Case Else
                            theValues.Add(0.385)
                    End Select
                Case Else
                    Select Case shankStyle
                        Case ThermowellDesignConfiguration.ShankStyleTypes.Straight, ThermowellDesignConfiguration.ShankStyleTypes.Tapered
                            theValues.Add(0.385)
                    End Select
            End Select

            ' Each bore becomes one key. In metric, the inch value is divided by 12 to get feet,
            ' converted to meters, multiplied by 1000 and rounded to two places. In English units
            ' it is formatted as a fraction with an inch mark. Example: 0.26 gives 6.6mm (Std) and
            ' 0.385 gives 9.78mm. Only 0.26 carries the (Std) suffix, and the two values never
            ' produce the same key.
            For Each aValue As Double In theValues
                Dim add As String = If(aValue = 0.26, " (Std)", String.Empty)
                If inUnitStandard = EngineeringUtil.UnitStandards.Metric Then
                    theList.Add((Math.Round((10 ^ 3) * EngineeringUtil.ConvertLength(aValue / 12, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter), 2)) & "mm" & add, aValue)
                Else
                    theList.Add(EngineeringUtil.FormatAsFraction(aValue) & Chr(34) & add, aValue)
                End If
            Next
            Return theList
        End Function


        ''' <summary>
        ''' Stored in inches like the other lengths. It is added to the insertion depth in
        ''' OverallLength. In both encoders it is written as Z for none, a bare T for the default
        ''' lag of the depth, or T followed by the number.
        ''' </summary>
        Private _lagExtension As Double
        ''' <summary>
        ''' A distance into the thermowell with larger diameters.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property LagExtension() As Double
            Get
                Return _lagExtension
            End Get
            Set(ByVal Value As Double)
                _lagExtension = Value
            End Set
        End Property
        ''' <summary>
        ''' Zero lag always gives Z. A nonzero lag equal to the default for its depth gives a bare
        ''' T: the default is 2 when the insertion depth is exactly 2.5, and 3 for any other depth.
        ''' Any other lag gives T followed by the number as text. Examples: lag 4 at depth 6 gives
        ''' T4. Lag 3 at depth 2.5 gives T3, because 3 is not the default at that depth.
        ''' </summary>
        Public Shared Function GetLagExtensionCatalogSymbol(lagExtension As Double, insertionDepth As Double) As String
            If lagExtension = 0 Then
                Return "Z"
            Else
                Select Case insertionDepth
                    Case 2.5
                        If lagExtension = 2 Then
                            Return "T"
                        End If
                    Case Else
                        If lagExtension = 3 Then
                            Return "T"
                        End If
                End Select
                ' The Double is converted to text with the current culture. A fractional lag such
                ' as 1.5 therefore appears as T1.5, or with the local decimal separator.
                ' CatalogOptions later wraps everything after the T in brackets.
                Return "T" & lagExtension
            End If
        End Function
        ''' <summary>
        ''' Passes the display units, connection type and stored insertion depth to the shared
        ''' builder, so changing the depth between 2.5 and any other value changes the default lag
        ''' that is offered.
        ''' </summary>
        Public ReadOnly Property StandardLagExtensionsList() As Dictionary(Of String, Double)
            Get
                Return GetStandardLagExtensionsList(DisplayUnitStandard, _processConnection.Type, _insertionDepth)
            End Get
        End Property
        ''' <summary>
        ''' Flanged, SwiftWell, Sanitary_Capped and Sanitary_Weld_In offer only one choice, No Lag,
        ''' marked as the standard. Every other connection type offers the default lag for the
        ''' depth, marked (Std), followed by No Lag. The default is 2 inches when the insertion
        ''' depth is exactly 2.5 and 3 inches otherwise. Example: a threaded well at depth 4.5 in
        ''' English units offers the 3-inch fraction with (Std), then No Lag.
        ''' </summary>
        Public Shared Function GetStandardLagExtensionsList(ByVal inUnitStandard As EngineeringUtil.UnitStandards, ByVal processConnectionType As ProcessConnection.ProcessConnectionTypes, ByVal insertionDepth As Double) As Dictionary(Of String, Double)

            Dim theList As New Dictionary(Of String, Double)

            Select Case processConnectionType
                Case ProcessConnectionTypes.Flanged, ProcessConnectionTypes.SwiftWell
                    theList.Add("No Lag (Std)", 0)
                Case ProcessConnectionTypes.Sanitary_Capped, ProcessConnectionTypes.Sanitary_Weld_In
                    theList.Add("No Lag (Std)", 0)
                Case Else

                    Dim values As New List(Of Double)
                    Select Case insertionDepth
                        Case 2.5
                            values.Add(2)
                            values.Add(0)
                        Case Else
                            values.Add(3)
                            values.Add(0)
                    End Select

                    ' Zero never reaches the unit conversion; it gets the fixed key No Lag, so it
                    ' can't collide with the formatted default. Metric keys in this list round to
                    ' three places, so 3 inches gives 76.2mm (Std) and 2 inches gives 50.8mm
                    ' (Std).
                    For Each aValue As Double In values
                        Dim add As String = If(aValue > 0, " (Std)", String.Empty)
                        If aValue > 0 Then
                            If inUnitStandard = EngineeringUtil.UnitStandards.Metric Then
                                theList.Add((Math.Round((10 ^ 3) * EngineeringUtil.ConvertLength(aValue / 12, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter), 3)) & "mm" & add, aValue)
                            Else
                                theList.Add(EngineeringUtil.FormatAsFraction(aValue) & Chr(34) & add, aValue)
                            End If
                        Else
                            theList.Add("No Lag", 0)
                        End If
                    Next

            End Select

            Return theList
        End Function



        ''' <summary>
        ''' Passes the display units and the connection type. The list of depths doesn't depend on
        ''' the shank, the bore or the current depth.
        ''' </summary>
        Public ReadOnly Property StandardInsertionDepthsList() As Dictionary(Of String, Double)
            Get
                Return GetStandardInsertionDepthsList(DisplayUnitStandard, _processConnection.Type)
            End Get
        End Property
        ''' <summary>
        ''' Returns the depth choices in inches for a connection type. Flanged and SwiftWell use the
        ''' whole-inch series 2, 4, 7, 10, 13, 16 and 22. Sanitary_Capped uses 2.5, 4.5, 6 and 7.5.
        ''' Sanitary_Weld_In returns an empty dictionary. Every other type uses the half-inch series
        ''' from 2.5 to 22.5. These series are the same values that GetInsertionDepthCatalogSymbol
        ''' turns into letters.
        ''' </summary>
        Public Shared Function GetStandardInsertionDepthsList(ByVal inUnitStandard As EngineeringUtil.UnitStandards, ByVal processConnectionType As ProcessConnection.ProcessConnectionTypes) As Dictionary(Of String, Double)

            Dim theValues As New List(Of Double)
            Dim theList As New Dictionary(Of String, Double)

            Select Case processConnectionType
                Case ProcessConnectionTypes.Flanged, ProcessConnectionTypes.SwiftWell
                    theValues.Add(2)
                    theValues.Add(4)
                    theValues.Add(7)
                    theValues.Add(10)
                    theValues.Add(13)
                    theValues.Add(16)
                    theValues.Add(22)
                Case ProcessConnectionTypes.Sanitary_Capped
                    theValues.Add(2.5)
                    theValues.Add(4.5)
                    theValues.Add(6)
                    theValues.Add(7.5)
                Case ProcessConnectionTypes.Sanitary_Weld_In
                ' Case Else doesn't catch Sanitary_Weld_In, because a Visual Basic Select runs
                ' only the first matching Case and never falls through. The empty Case just above
                ' has already matched it, so nothing is added.
                Case Else
                    theValues.Add(2.5)
                    theValues.Add(4.5)
                    theValues.Add(6)
                    theValues.Add(7.5)
                    theValues.Add(10.5)
                    theValues.Add(13.5)
                    theValues.Add(16.5)
                    theValues.Add(22.5)
            End Select

            ' Depth keys carry no (Std) mark. Metric keys round to three places, so 2.5 inches
            ' gives 63.5mm and 4.5 inches gives 114.3mm.
            For Each aValue As Double In theValues
                If inUnitStandard = EngineeringUtil.UnitStandards.Metric Then
                    theList.Add((Math.Round((10 ^ 3) * EngineeringUtil.ConvertLength(aValue / 12, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter), 3)) & "mm", aValue)
                Else
                    theList.Add(EngineeringUtil.FormatAsFraction(aValue) & Chr(34), aValue)
                End If
            Next
            Return theList
        End Function


        Public ReadOnly Property StandardTipDiametersList() As Dictionary(Of String, Double)
            Get
                Return GetStandardTipDiametersList(DisplayUnitStandard)
            End Get
        End Property
        ''' <summary>
        ''' Offers the same two tips for every design, in inches: 0.5, marked as the standard, and
        ''' 0.875. In metric they read 12.7mm (Std) and 22.225mm, rounded to three places.
        ''' StandardTipDiameter, not this list, decides which tip counts as standard in the
        ''' encoders.
        ''' </summary>
        Public Shared Function GetStandardTipDiametersList(ByVal inUnitStandard As EngineeringUtil.UnitStandards) As Dictionary(Of String, Double)

            Dim theValues As New List(Of Double)
            Dim theList As New Dictionary(Of String, Double)

            theValues.Add(0.5)
            theValues.Add(0.875)

            For Each aValue As Double In theValues
                Dim add As String = If(aValue = 0.5, " (Std)", String.Empty)
                If inUnitStandard = EngineeringUtil.UnitStandards.Metric Then
                    theList.Add((Math.Round((10 ^ 3) * EngineeringUtil.ConvertLength(aValue / 12, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter), 3)) & "mm" & add, aValue)
                Else
                    theList.Add(EngineeringUtil.FormatAsFraction(aValue) & Chr(34) & add, aValue)
                End If
            Next
            Return theList
        End Function
        ''' <summary>
        ''' Looks up the catalog diameter at the root of the shank, in inches, through nested Select
        ''' blocks. The connection type is tested first, then the shank style, thread type or flange
        ''' facing, then the connection or flange size. Some branches also test the bore and whether
        ''' the insertion depth exceeds 2.5. Sizes and bores match only by exact Double equality, so
        ''' an unlisted value falls out of every block. Example: socket weld, Straight shank, bore
        ''' 0.26, size 1 at depth 4.5 gives 0.875, and the same design at depth 2.5 gives 0.75.
        ''' </summary>
        Public ReadOnly Property StandardRootDiameter() As Double
            Get
                Select Case _processConnection.Type
                    Case ProcessConnectionTypes.Socket_Weld
                        Select Case _shankStyleType
                            ' Unknown has an empty Case, so a socket weld with no shank style
                            ' reaches the final Return 0.
                            Case ShankStyleTypes.Unknown
                            Case ShankStyleTypes._Step
                                With _processConnection
                                    Select Case .Size
                                        ' Each fraction such as 3 / 4 is evaluated as a Double,
                                        ' 0.75 here. A stored size of exactly 0.75 therefore
                                        ' matches, and so does any other Case written as a
                                        ' fraction in these tables.
                                        Case 3 / 4
                                            Return 0.75
                                        Case 1
                                            Return 7 / 8
                                        Case 1.25
                                            Return 1
                                        Case 1.5
                                            Return 1
                                        Case 2
                                            Return 11 / 8
                                    End Select
                                End With
                            Case ShankStyleTypes.Straight
                                With _processConnection
                                    ' Bore 0.26 and every other bore use separate tables, and a
                                    ' depth over 2.5 selects the larger root in most rows. In the
                                    ' table for other bores, the 3/4 size returns 0.766 on both
                                    ' sides of the depth test. Size 2 ignores the depth in both
                                    ' tables and gives 1.375.
                                    Select Case _boreSize
                                        Case 0.26
                                            Select Case .Size
                                                Case 3 / 4
                                                    If _insertionDepth > 2.5 Then
                                                        Return 0.75
                                                    Else
                                                        Return 0.5
                                                    End If
                                                Case 1
                                                    If _insertionDepth > 2.5 Then
                                                        Return 0.875
                                                    Else
                                                        Return 0.75
                                                    End If
                                                Case 1.25
                                                    If _insertionDepth > 2.5 Then
                                                        Return 1.0625
                                                    Else
                                                        Return 7 / 8
                                                    End If
                                                Case 1.5
                                                    If _insertionDepth > 2.5 Then
                                                        Return 1.125
                                                    Else
                                                        Return 1
                                                    End If
                                                Case 2
                                                    Return 1.375
                                            End Select
                                        Case Else
                                            Select Case .Size
                                                Case 3 / 4
                                                    If _insertionDepth > 2.5 Then
                                                        Return 0.766
                                                    Else
                                                        Return 0.766
                                                    End If
                                                Case 1
                                                    If _insertionDepth > 2.5 Then
                                                        Return 0.875
                                                    Else
                                                        Return 0.766
                                                    End If
                                                Case 1.25
                                                    If _insertionDepth > 2.5 Then
                                                        Return 1.0625
                                                    Else
                                                        Return 7 / 8
                                                    End If
                                                Case 1.5
                                                    If _insertionDepth > 2.5 Then
                                                        Return 1.125
                                                    Else
                                                        Return 1
                                                    End If
                                                Case 2
                                                    Return 1.375
                                            End Select
                                    End Select
                                End With
                            Case ShankStyleTypes.Tapered
                                With _processConnection
                                    Select Case .Size
                                        Case 3 / 4
                                            Return 0.75
                                        Case 1
                                            Return 1
                                        Case 1.25
                                            Return 1.125
                                        Case 1.5
                                            Return 1.375
                                        Case 2
                                            Return 1.375
                                    End Select
                                End With
                        End Select
                    ' Threaded connections branch on the thread type, which needs
                    ' _threadProperties. MT looks only at the connection size and SAE looks only
                    ' at the shank style. Every other thread type uses the tables keyed on shank
                    ' style, size, bore and depth that follow.
                    Case ProcessConnectionTypes.Threaded
                        Select Case _threadProperties.ThreadType
                            Case ThreadProperties.ThreadTypes.MT
                                With _processConnection
                                    ' Sizes 1.5 and 1.51 give 1.25 and size 1.52 gives 1.2. Any
                                    ' other size falls to Case Else and gives 1.5, so an MT
                                    ' connection always gets a nonzero root whatever its size.
                                    Select Case .Size
                                        Case 1.5
                                            Return 1.25
                                        Case 1.51
                                            Return 1.25
                                        Case 1.52
                                            Return 1.2
                                        Case Else
                                            Return 1.5
                                    End Select
                                End With
                            Case ThreadProperties.ThreadTypes.SAE
                                ' An Unknown shank style isn't listed under SAE, so it falls out
                                ' to the final Return 0.
                                Select Case _shankStyleType
                                    Case ShankStyleTypes._Step
                                        Return 0.7
                                    Case ShankStyleTypes.Straight
                                        Return 0.5
                                    Case ShankStyleTypes.Tapered
                                        Return 0.7
                                End Select
                            Case Else
                                Select Case _shankStyleType
                                    Case ShankStyleTypes._Step
                                        With _processConnection
                                            Select Case .Size
                                                Case 1 / 2
                                                    Return 0.625
                                                Case 3 / 4
                                                    Return 0.75
                                                Case 1
                                                    Return 0.875
                                                Case 1.25
                                                    Return 1
                                                Case 1.5
                                                    Return 1
                                                Case 2
                                                    Return 1
                                                Case 2.5
                                                    Return 1
                                            End Select
                                        End With
                                    Case ShankStyleTypes.Straight
                                        ' The 0.875 size appears only in the bore 0.26 table,
                                        ' where it gives 0.75 at any depth. With any other bore,
                                        ' an 0.875 size falls through that table to the final 0.
                                        ' Sizes 1.5 to 2.5 share 1.5 above a depth of 2.5 and 11/8
                                        ' at or below it.
                                        Select Case _boreSize
                                            Case 0.26
                                                With _processConnection
                                                    Select Case .Size
                                                        Case 1 / 2
                                                            If _insertionDepth > 2.5 Then
                                                                Return 0.625
                                                            Else
                                                                Return 0.5
                                                            End If
                                                        Case 3 / 4
                                                            If _insertionDepth > 2.5 Then
                                                                Return 0.75
                                                            Else
                                                                Return 0.5
                                                            End If
                                                        Case 0.875
                                                            Return 0.75
                                                        Case 1
                                                            If _insertionDepth > 2.5 Then
                                                                Return 7 / 8
                                                            Else
                                                                Return 0.75
                                                            End If
                                                        Case 1.25
                                                            If _insertionDepth > 2.5 Then
                                                                Return 1.25
                                                            Else
                                                                Return 1
                                                            End If
                                                        Case 1.5
                                                            If _insertionDepth > 2.5 Then
                                                                Return 1.5
                                                            Else
                                                                Return 11 / 8
                                                            End If
                                                        Case 2
                                                            If _insertionDepth > 2.5 Then
                                                                Return 1.5
                                                            Else
                                                                Return 11 / 8
                                                            End If
                                                        Case 2.5
                                                            If _insertionDepth > 2.5 Then
                                                                Return 1.5
                                                            Else
                                                                Return 11 / 8
                                                            End If
                                                    End Select
                                                End With
                                            Case Else
                                                With _processConnection
                                                    Select Case .Size
                                                        Case 1 / 2
                                                            Return 0.68
                                                        Case 3 / 4
                                                            Return 0.766
                                                        Case 1
                                                            Return 7 / 8
                                                        Case 1.25
                                                            Return 1.25
                                                        Case 1.5
                                                            Return 1.5
                                                        Case 2
                                                            Return 1.5
                                                        Case 2.5
                                                            Return 1.5
                                                    End Select
                                                End With
                                        End Select
                                    Case ShankStyleTypes.Tapered
                                        With _processConnection
                                            Select Case .Size
                                                Case 1 / 2
                                                    Return 0.68
                                                Case 3 / 4
                                                    Return 7 / 8
                                                Case 1
                                                    Return 1.0625
                                                Case 1.25
                                                    Return 1.375
                                                Case 1.5
                                                    Return 1.625
                                                Case 2
                                                    Return 1.75
                                                Case 2.5
                                                    Return 2
                                            End Select
                                        End With
                                End Select
                        End Select
                    ' Weld-in takes the connection size itself as the root diameter, with no table
                    ' lookup, so the standard root changes whenever the size does.
                    Case ProcessConnectionTypes.Weld_In
                        Return _processConnection.Size
                    ' Flanged tables key on the flange's SizeValue and facing, not on the process
                    ' connection size. The two stepped facings use their own tables. Example: a
                    ' _Step shank with a stepped facing and SizeValue 2 gives 1.25. With any other
                    ' facing, the inner Select matches nothing and the Return 3/4 after it
                    ' applies.
                    Case ProcessConnectionTypes.Flanged
                        Select Case _shankStyleType
                            Case ShankStyleTypes._Step
                                Select Case _flangeProperties.Facing
                                    Case FlangeProperties.FlangeFacing.Stepped_1_4_Inch, FlangeProperties.FlangeFacing.Stepped_1_2_Inch
                                        With _flangeProperties
                                            Select Case .SizeValue
                                                Case 1.5
                                                    Return 7 / 8
                                                Case 2
                                                    Return 1 + (1 / 4)
                                                Case 2.5
                                                    Return 1 + (1 / 4)
                                                Case Else
                                                    Return 3 / 4
                                            End Select
                                        End With
                                End Select
                                ' Reached for a _Step shank when the facing is neither of the two
                                ' stepped ones, so every other facing gets 3/4 whatever the flange
                                ' size.
                                Return 3 / 4
                            Case ShankStyleTypes.Straight
                                Select Case _flangeProperties.Facing
                                    Case FlangeProperties.FlangeFacing.Stepped_1_4_Inch, FlangeProperties.FlangeFacing.Stepped_1_2_Inch
                                        With _flangeProperties
                                            Select Case .SizeValue
                                                Case 3 / 4
                                                    Return 3 / 4
                                                Case 1.75
                                                    Return 3 / 4
                                                Case 2
                                                    ' With a stepped facing, SizeValue 3/4 and 1.75 stay
                                                    ' at 3/4 whatever the bore. For sizes 2 and 2.5, a
                                                    ' bore of 0.26 keeps 0.75 and any other bore widens
                                                    ' to 1.125. Every remaining size uses the Case Else
                                                    ' rule: 0.75 for bore 0.26 and 7/8 otherwise.
                                                    Select Case _boreSize
                                                        Case 0.26
                                                            Return 0.75
                                                        Case Else
                                                            Return 1.125
                                                    End Select
                                                Case 2.5
                                                    Select Case _boreSize
                                                        Case 0.26
                                                            Return 0.75
                                                        Case Else
                                                            Return 1.125
                                                    End Select
                                                Case Else
                                                    Select Case _boreSize
                                                        Case 0.26
                                                            Return 0.75
                                                        Case Else
                                                            Return 7 / 8
                                                    End Select
                                            End Select
                                        End With
                                    Case Else
                                        With _flangeProperties
                                            Select Case .SizeValue
                                                Case 3 / 4
                                                    Return 3 / 4
                                                Case 1.75
                                                    Return 3 / 4
                                                Case Else
                                                    Select Case _boreSize
                                                        Case 0.26
                                                            Return 0.75
                                                        Case Else
                                                            Return 7 / 8
                                                    End Select
                                            End Select
                                        End With
                                End Select
                            Case ShankStyleTypes.Tapered
                                Select Case _flangeProperties.Facing
                                    Case FlangeProperties.FlangeFacing.Stepped_1_4_Inch, FlangeProperties.FlangeFacing.Stepped_1_2_Inch
                                        With _flangeProperties
                                            Select Case .SizeValue
                                                Case 3 / 4
                                                    Return 3 / 4
                                                Case 1
                                                    Return 7 / 8
                                                Case 1.5
                                                    Return 1 + (1 / 16)
                                                Case 1.75
                                                    Return 1 + (1 / 16)
                                                Case 2
                                                    Return 1 + (3 / 8)
                                                Case 2.5
                                                    Return 1 + (3 / 8)
                                                Case Else
                                                    Return 1 + (3 / 8)
                                            End Select
                                        End With
                                    Case Else
                                        With _flangeProperties
                                            Select Case .SizeValue
                                                Case 3 / 4
                                                    Return 3 / 4
                                                Case 1
                                                    Return 7 / 8
                                                Case Else
                                                    Return 1 + (1 / 16)
                                            End Select
                                        End With
                                End Select
                        End Select
                    ' Only the Straight shank has a table here. Bore 0.26 gives 0.5 for Fast
                    ' response and 0.75 for Standard, and any other bore gives 0.766. Every other
                    ' shank style, Unknown included, reaches the Return 0.75 below, so a sanitary
                    ' capped well always gets a nonzero root.
                    Case ProcessConnectionTypes.Sanitary_Capped
                        Select Case _shankStyleType
                            Case ShankStyleTypes.Straight
                                Select Case _boreSize
                                    Case 0.26
                                        If _shankResponse = ShankResponseOptions.Fast Then
                                            Return 0.5
                                        Else
                                            Return 0.75
                                        End If
                                    Case Else
                                        Return 0.766
                                End Select
                        End Select
                        Return 0.75
                    Case ProcessConnectionTypes.Sanitary_Weld_In
                        Return _processConnection.Size
                    ' Delegates to the swift-well object, passing the shank style and the flange's
                    ' SizeValue. Both _swiftWellProperties and _flangeProperties must therefore be
                    ' set, even though the connection isn't flanged.
                    Case ProcessConnectionTypes.SwiftWell
                        Return _swiftWellProperties.GetMyRootDiameter(_shankStyleType, _flangeProperties.SizeValue)
                End Select
                ' Reached by any combination not listed above: an unlisted size, a shank style
                ' with no table, or a connection type with no Case. RootDiameterIsStandard then
                ' holds only when the stored root is also 0.
                Return 0
            End Get
        End Property
        ''' <summary>
        ''' Compares the stored root with the table value by exact equality and without rounding,
        ''' unlike the encoders, which round both values to four places first. A stored 0.875 and
        ''' the table's 7 / 8 are the same Double, so they compare equal.
        ''' </summary>
        Public ReadOnly Property RootDiameterIsStandard() As Boolean
            Get
                Return _rootDiameter = StandardRootDiameter
            End Get
        End Property


        ''' <summary>
        ''' The standard radius and depth of the recess to seat between the thermowell and process connection.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property StandardRootFillet() As Double
            Get
                ' Only Flanged has a standard fillet, 3/16. Every other type gives 0, so for those
                ' types a stored root fillet of 0 counts as standard, and any other stored value
                ' adds a root fillet note in both encoders.
                Select Case _processConnection.Type
                    Case ProcessConnectionTypes.Flanged
                        Return 3 / 16
                End Select
                Return 0
            End Get
        End Property


        ''' <summary>
        ''' Looks up the catalog tip diameter, nesting like StandardRootDiameter on connection type,
        ''' shank style, thread type or flange facing, size and bore. Every Straight shank returns
        ''' -1 instead of a diameter. Both encoders replace that -1 with the standard root before
        ''' comparing, so a straight well is judged against a tip equal to its root. Combinations
        ''' that aren't listed reach the final Return 0.
        ''' </summary>
        Public ReadOnly Property StandardTipDiameter() As Double
            Get
                Select Case _processConnection.Type
                    Case ProcessConnectionTypes.Socket_Weld
                        Select Case _shankStyleType
                            Case ShankStyleTypes.Tapered
                                With _processConnection
                                    ' On a tapered socket weld, size 1.25 splits on the bore:
                                    ' 0.766 for bore 0.26 and 7/8 otherwise. Sizes 1.5 and 2 give
                                    ' 7/8 and size 3/4 gives 5/8. Every other size goes to Case
                                    ' Else, which splits on the bore again, so this branch never
                                    ' returns 0.
                                    Select Case .Size
                                        Case 1.25
                                            Select Case _boreSize
                                                Case 0.26
                                                    Return 0.766
                                                Case Else
                                                    Return 7 / 8
                                            End Select
                                        Case 1.5
                                            Return 7 / 8
                                        Case 2
                                            Return 7 / 8
                                        Case 3 / 4
                                            Return 5 / 8
                                        Case Else
                                            Select Case _boreSize
                                                Case 0.26
                                                    Return 5 / 8
                                                Case Else
                                                    Return 0.766
                                            End Select
                                    End Select
                                End With
                            Case ShankStyleTypes.Straight
                                Return -1
                            ' A _Step shank on a socket weld gives 1/2 for sizes 3/4, 1, 1.25 and
                            ' 1.5, and 7/8 for size 2. The empty Case Else sends any other size to
                            ' the final 0.
                            Case ShankStyleTypes._Step
                                With _processConnection
                                    Select Case .Size
                                        Case 3 / 4, 1, 1.25, 1.5
                                            Return 1 / 2
                                        Case 2
                                            Return 7 / 8
                                        Case Else
                                    End Select
                                End With
                        End Select
                    Case ProcessConnectionTypes.Threaded
                        Select Case _threadProperties.ThreadType
                            ' For MT, Tapered gives 1, and _Step keys on the size. Sizes 1.5, 1.51
                            ' and 1.52 give 1/2, while 1 11/16 (1.6875) and 1.75 both give 7/8.
                            ' Any other size, and an Unknown style, fall to 0.
                            Case ThreadProperties.ThreadTypes.MT
                                Select Case _shankStyleType
                                    Case ShankStyleTypes.Tapered
                                        Return 1
                                    Case ShankStyleTypes.Straight
                                        Return -1
                                    Case ShankStyleTypes._Step
                                        With _processConnection
                                            Select Case .Size
                                                Case 1.5, 1.51, 1.52
                                                    Return 1 / 2
                                                Case 11 / 16 + 1
                                                    Return 7 / 8
                                                Case 1.75
                                                    Return 7 / 8
                                            End Select
                                        End With
                                End Select
                            Case ThreadProperties.ThreadTypes.SAE
                                Select Case _shankStyleType
                                    Case ShankStyleTypes.Tapered
                                        Return 5 / 8
                                    Case ShankStyleTypes.Straight
                                        Return -1
                                    Case ShankStyleTypes._Step
                                        Return 1 / 2
                                End Select
                            Case Else
                                Select Case _shankStyleType
                                    Case ShankStyleTypes.Tapered
                                        Select Case _boreSize
                                            Case 0.26
                                                With _processConnection
                                                    Select Case .Size
                                                        Case 1 / 2
                                                            Return 5 / 8
                                                        Case 3 / 4
                                                            Return 5 / 8
                                                        Case 1
                                                            Return 5 / 8
                                                        Case 1.25
                                                            Return 7 / 8
                                                        Case 1.5
                                                            Return 1 + (1 / 8)
                                                        Case 2
                                                            Return 1 + (1 / 8)
                                                        Case 2.5
                                                            Return 1 + (1 / 4)
                                                    End Select
                                                End With
                                            Case Else
                                                With _processConnection
                                                    Select Case .Size
                                                        Case 1 / 2
                                                            Return 5 / 8
                                                        Case 3 / 4
                                                            Return 0.766
                                                        Case 1
                                                            Return 0.766
                                                        Case 1.25
                                                            Return 1
                                                        Case 1.5
                                                            Return 1 + (1 / 4)
                                                        Case 2
                                                            Return 1 + (1 / 4)
                                                        Case 2.5
                                                            Return 1 + (1 / 4)
                                                    End Select
                                                End With
                                        End Select
                                    Case ShankStyleTypes.Straight
                                        Return -1
                                    Case ShankStyleTypes._Step
                                        Return 1 / 2
                                End Select
                        End Select
                    ' An If chain on the connection size, tested in this order. A size above 1
                    ' gives 7/8 and exactly 1 gives 5/8. Exactly 3/4 gives 1/2 for bore 0.26 and
                    ' 5/8 for any other bore. Any other size above 1/2 gives 1/2. Anything else,
                    ' including 1/2 itself and 0, falls through to 3/8. Example: a size of 0.8
                    ' fails the first three tests and gives 1/2.
                    Case ProcessConnectionTypes.Weld_In
                        With _processConnection
                            If .Size > 1 Then
                                Return 7 / 8
                            ElseIf .Size = 1 Then
                                Return 5 / 8
                            ElseIf .Size = 3 / 4 Then
                                If _boreSize = 0.26 Then
                                    Return 1 / 2
                                Else
                                    Return 5 / 8
                                End If
                            ElseIf .Size > 1 / 2 Then
                                Return 1 / 2
                            End If
                        End With
                        Return 3 / 8
                    ' Flanged tip tables key on the facing and the flange SizeValue. With a
                    ' stepped facing, a tapered shank splits on the bore for most sizes: bore 0.26
                    ' gives 5/8 or 7/8, and other bores give 0.766 or 1. Example: a tapered shank
                    ' with a stepped facing, SizeValue 2 and bore 0.385 gives 1. A _Step shank
                    ' with any non-stepped facing gives 1/2.
                    Case ProcessConnectionTypes.Flanged
                        Select Case _shankStyleType
                            Case ShankStyleTypes._Step
                                Select Case _flangeProperties.Facing
                                    Case FlangeProperties.FlangeFacing.Stepped_1_4_Inch, FlangeProperties.FlangeFacing.Stepped_1_2_Inch
                                        With _flangeProperties
                                            Select Case .SizeValue
                                                Case 1.5
                                                    Return 1 / 2
                                                Case 2
                                                    Return 7 / 8
                                                Case 2.5
                                                    Return 7 / 8
                                                Case Else
                                                    Return 1 / 2
                                            End Select
                                        End With
                                    Case Else
                                        Return 1 / 2
                                End Select
                            Case ShankStyleTypes.Straight
                                Return -1
                            Case ShankStyleTypes.Tapered
                                Select Case _flangeProperties.Facing
                                    Case FlangeProperties.FlangeFacing.Stepped_1_4_Inch, FlangeProperties.FlangeFacing.Stepped_1_2_Inch
                                        With _flangeProperties
                                            Select Case .SizeValue
                                                Case 3 / 4
                                                    Return 5 / 8
                                                Case 1
                                                    Select Case _boreSize
                                                        Case 0.26
                                                            Return 5 / 8
                                                        Case Else
                                                            Return 0.766
                                                    End Select
                                                Case 1.5
                                                    Select Case _boreSize
                                                        Case 0.26
                                                            Return 5 / 8
                                                        Case Else
                                                            Return 0.766
                                                    End Select
                                                Case 1.75
                                                    Return 5 / 8
                                                Case 2
                                                    Select Case _boreSize
                                                        Case 0.26
                                                            Return 7 / 8
                                                        Case Else
                                                            Return 1
                                                    End Select
                                                Case 2.5
                                                    Select Case _boreSize
                                                        Case 0.26
                                                            Return 7 / 8
                                                        Case Else
                                                            Return 1
                                                    End Select
                                                Case Else
                                                    Select Case _boreSize
                                                        Case 0.26
                                                            Return 7 / 8
                                                        Case Else
                                                            Return 1
                                                    End Select
                                            End Select
                                        End With
                                    Case Else
                                        With _flangeProperties
                                            Select Case .SizeValue
                                                Case 3 / 4
                                                    Return 5 / 8
                                                Case 1.75
                                                    Return 5 / 8
                                                Case Else
                                                    Select Case _boreSize
                                                        Case 0.26
                                                            Return 5 / 8
                                                        Case Else
                                                            Return 0.766
                                                    End Select
                                            End Select
                                        End With
                                End Select
                        End Select
                    ' On a sanitary capped well, _Step gives 1/2 and Tapered gives 1/2 for bore
                    ' 0.26 or 5/8 for any other bore. An Unknown style falls out to the final 0.
                    Case ProcessConnectionTypes.Sanitary_Capped
                        Select Case _shankStyleType
                            Case ShankStyleTypes._Step
                                Return 1 / 2
                            Case ShankStyleTypes.Straight
                                Return -1
                            Case ShankStyleTypes.Tapered
                                Select Case _boreSize
                                    Case 0.26
                                        Return 1 / 2
                                    Case Else
                                        Return 5 / 8
                                End Select
                        End Select
                    ' Uses the same size chain as the weld-in branch, with the same thresholds and
                    ' bore test, so a change to one should be checked against the other.
                    Case ProcessConnectionTypes.Sanitary_Weld_In
                        With _processConnection
                            If .Size > 1 Then
                                Return 7 / 8
                            ElseIf .Size = 1 Then
                                Return 5 / 8
                            ElseIf .Size = 3 / 4 Then
                                If _boreSize = 0.26 Then
                                    Return 1 / 2
                                Else
                                    Return 5 / 8
                                End If
                            ElseIf .Size > 1 / 2 Then
                                Return 1 / 2
                            End If
                        End With
                        Return 3 / 8
                    ' Delegates to the swift-well object with the shank style and the flange
                    ' SizeValue, as the root lookup does. Both sub-objects must be set.
                    Case ProcessConnectionTypes.SwiftWell
                        Return _swiftWellProperties.GetMyTipDiameter(_shankStyleType, _flangeProperties.SizeValue)
                End Select
                Return 0
            End Get
        End Property
        ''' <summary>
        ''' Compares the stored tip with the table value by exact equality. For a Straight shank the
        ''' table gives -1, so a stored tip counts as standard only if it is also -1. The encoders
        ''' apply their own root-substitution rule instead.
        ''' </summary>
        Public ReadOnly Property TipDiameterIsStandard() As Boolean
            Get
                Return _tipDiameter = StandardTipDiameter
            End Get
        End Property

        ''' <summary>
        ''' The standard thickness of the wall at the tip of the thermowell.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property StandardTipThickness() As Double
            Get
                ' Returns the larger of 1/4 and the wall at the tip, so the result is never below
                ' 0.25. Example: tip 0.875 with bore 0.26 gives a wall of 0.3075, which is
                ' returned. Tip 0.5 with bore 0.26 gives 0.12, so 0.25 is returned. Both encoders
                ' compare the stored thickness with a fixed 1/4, not with this property.
                Return If(0.25 < Me.WallThicknessAtTip, Me.WallThicknessAtTip, 0.25)
            End Get
        End Property


        ''' <summary>
        ''' The same 2.5 is written as a literal in GetLANDAVELPartNumber and CatalogOptions.
        ''' </summary>
        Public ReadOnly Property StandardStepLength() As Double
            Get
                Return 2.5
            End Get
        End Property
        ''' <summary>
        ''' Upper limit for the root diameter. Sanitary_Capped takes the sanitary-well limit,
        ''' SwiftWell takes the swift-well value for the shank style and flange size, and every
        ''' other type takes the outer diameter reported by the process connection. Each branch
        ''' dereferences its own sub-object, so that object must be set.
        ''' </summary>
        Public ReadOnly Property MaxRootDiameter() As Double
            Get
                If _processConnection.Type = ProcessConnectionTypes.Sanitary_Capped Then
                    Return _sanitaryWell.GetMaxRootDiameter
                ElseIf _processConnection.Type = ProcessConnectionTypes.SwiftWell Then
                    Return _swiftWellProperties.GetMyMaxRootDiameter(_shankStyleType, _flangeProperties.SizeValue)
                Else
                    Return _processConnection.GetMyOuterDiameter
                End If
            End Get
        End Property
        ''' <summary>
        ''' A fixed 3/4 upper limit on the root fillet, the same for every connection type and
        ''' shank.
        ''' </summary>
        Public ReadOnly Property MaxRootFillet() As Double
            Get
                Return 3 / 4
            End Get
        End Property

        ''' <summary>
        ''' The internal diameter of the thermowell.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private _boreSize As Double
        ''' <summary>
        ''' Setting the bore also sets the matching sensor's diameter, using
        ''' GetStandardMatchingSensorDiameter to pick a standard sheath that clears the bore. The
        ''' sensor object must exist. Replacing MatchingSensorConfiguration afterwards doesn't
        ''' repeat this, so set the sensor first and the bore after it. Example: a bore of 0 sets
        ''' the sensor diameter to 0.
        ''' </summary>
        Public Property BoreSize() As Double
            Get
                Return _boreSize
            End Get
            Set(ByVal Value As Double)
                _boreSize = Value
                _matchingSensorConfiguration.Diameter = GetStandardMatchingSensorDiameter(Value)
            End Set
        End Property
        ''' <summary>
        ''' Matches exact values only: 0.26 gives 2, 0.385 gives 3, and every other bore gives X.
        ''' Callers round the bore to four places first, so a stored value with tiny floating-point
        ''' noise still finds its symbol.
        ''' </summary>
        Public Shared Function GetBoreSizeCatalogSymbol(size As Double) As String
            Select Case size
                Case 0.26
                    Return "2"
                Case 0.385
                    Return "3"
            End Select
            Return "X"
        End Function

        ''' <summary>
        ''' The distance from the top of the thermowell to the final point of the root diameter.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private _insertionDepth As Double
        ''' <summary>
        ''' The stored depth also serves as UnsupportedLength for every connection except socket
        ''' weld and SwiftWell. It also chooses the default lag (2 at exactly 2.5, otherwise 3) and
        ''' feeds OverallLength.
        ''' </summary>
        Public Property InsertionDepth() As Double
            Get
                Return _insertionDepth
            End Get
            Set(ByVal Value As Double)
                _insertionDepth = Value
            End Set
        End Property
        ''' <summary>
        ''' Flanged and SwiftWell map depths 2, 4, 7, 10, 13, 16 and 22 to the letters A through G.
        ''' Every other type maps 2.5, 4.5, 6, 7.5, 10.5, 13.5, 16.5 and 22.5 to B through I, using
        ''' exact Double equality. A depth outside its series becomes U followed by the number: 5 on
        ''' a threaded well gives U5, and 2.5 on a flanged well gives U2.5. The same letter, such as
        ''' B, stands for different depths in the two series.
        ''' </summary>
        Public Shared Function GetInsertionDepthCatalogSymbol(insertionDepth As Double, processConnectionType As ProcessConnection.ProcessConnectionTypes) As String
            Select Case processConnectionType
                Case ProcessConnectionTypes.Flanged, ProcessConnectionTypes.SwiftWell
                    With insertionDepth
                        If .Equals(2) Then
                            Return "A"
                        ElseIf .Equals(4) Then
                            Return "B"
                        ElseIf .Equals(7) Then
                            Return "C"
                        ElseIf .Equals(10) Then
                            Return "D"
                        ElseIf .Equals(13) Then
                            Return "E"
                        ElseIf .Equals(16) Then
                            Return "F"
                        ElseIf .Equals(22) Then
                            Return "G"
                        End If
                    End With
                Case Else
                    With insertionDepth
                        If .Equals(2.5) Then
                            Return "B"
                        ElseIf .Equals(4.5) Then
                            Return "C"
                        ElseIf .Equals(6) Then
                            Return "D"
                        ElseIf .Equals(7.5) Then
                            Return "E"
                        ElseIf .Equals(10.5) Then
                            Return "F"
                        ElseIf .Equals(13.5) Then
                            Return "G"
                        ElseIf .Equals(16.5) Then
                            Return "H"
                        ElseIf .Equals(22.5) Then
                            Return "I"
                        End If
                    End With
            End Select
            Return "U" & insertionDepth
        End Function

        Private _unsupportedLength As Double
        ''' <summary>
        ''' The stored value is returned only for socket weld and SwiftWell. For every other type
        ''' the getter returns the insertion depth and ignores what was set, so a value set there
        ''' shows only after the type changes to one of those two.
        ''' </summary>
        Public Property UnsupportedLength() As Double
            Get
                If _processConnection.Type = ProcessConnectionTypes.Socket_Weld Or _processConnection.Type = ProcessConnectionTypes.SwiftWell Then
                    Return _unsupportedLength
                Else
                    Return _insertionDepth
                End If
            End Get
            Set(ByVal Value As Double)
                _unsupportedLength = Value
            End Set
        End Property
        ''' <summary>
        ''' Formats UnsupportedLength in the display units, or returns the caller's placeholder text
        ''' when the length is zero or less. The metric value is rounded to two places, so 4.5
        ''' inches gives 114.3mm. English units use a fraction and an inch mark.
        ''' </summary>
        Public ReadOnly Property UnsupportedLengthString(ByVal unknown As String) As String
            Get
                If UnsupportedLength > 0 Then
                    If DisplayUnitStandard = EngineeringUtil.UnitStandards.Metric Then
                        Dim theValue As Double = (10 ^ 3) * EngineeringUtil.ConvertLength(UnsupportedLength / 12, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
                        Return Math.Round(theValue, 2) & "mm"
                    Else
                        Return EngineeringUtil.FormatAsFraction(UnsupportedLength) & Chr(34)
                    End If
                Else
                    Return unknown
                End If
            End Get
        End Property


        Private _shieldedLength As Double
        Public Property ShieldedLength() As Double
            Get
                Return _shieldedLength
            End Get
            Set(ByVal Value As Double)
                _shieldedLength = Value
            End Set
        End Property
        ''' <summary>
        ''' Formats ShieldedLength in the display units. Metric goes through inches divided by 12,
        ''' feet to meters, times 1000 and rounding to two places, and English units use a fraction
        ''' with an inch mark.
        ''' </summary>
        Public ReadOnly Property ShieldedLengthString(ByVal unknown As String) As String
            Get
                If DisplayUnitStandard = EngineeringUtil.UnitStandards.Metric Then
                    Dim theValue As Double = (10 ^ 3) * EngineeringUtil.ConvertLength(ShieldedLength / 12, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
                    Return Math.Round(theValue, 2) & "mm"
                Else
                    Return EngineeringUtil.FormatAsFraction(ShieldedLength) & Chr(34)
                End If
            End Get
        End Property
        ''' <summary>
        ''' The overall length of a single-piece thermowell. Available from those manufacturers that specify the dimensions of OL and L. 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>
        ''' <para>Values for flange/half-coupling/spoolpiece thermowells:</para>
        ''' 2-1/4" + Insertion Length + Lag Extension</remarks>
        Public ReadOnly Property OverallLength() As Double
            Get
                ' Flanged and SwiftWell add 2 1/4 inches to the insertion depth plus the lag, and
                ' every other type adds 1 3/4. Examples: a threaded well at depth 4.5 with lag 3
                ' gives 9.25, and a flanged well at depth 4 with no lag gives 6.25.
                Select Case _processConnection.Type
                    Case ProcessConnectionTypes.Flanged, ProcessConnectionTypes.SwiftWell
                        Return _insertionDepth + _lagExtension + (2 + (1 / 4))
                End Select
                Return _insertionDepth + _lagExtension + (1 + (3 / 4))
            End Get
        End Property

        ''' <summary>
        ''' The user's root diameter in inches. It is compared with StandardRootDiameter in
        ''' RootDiameterIsStandard and in both encoders, and it is the inner bound in
        ''' ActualRootFillet and StepFillet.
        ''' </summary>
        Private _rootDiameter As Double
        Public Property RootDiameter() As Double
            Get
                Return _rootDiameter
            End Get
            Set(ByVal Value As Double)
                _rootDiameter = Value
            End Set
        End Property

        ''' <summary>
        ''' The user's root fillet. The encoders compare it with StandardRootFillet after rounding
        ''' to four places; ActualRootFillet computes its own value from the diameters.
        ''' </summary>
        Private _rootFillet As Double
        Public Property RootFillet() As Double
            Get
                Return _rootFillet
            End Get
            Set(ByVal Value As Double)
                _rootFillet = Value
            End Set
        End Property
        ''' <summary>
        ''' Flanged and SwiftWell use a fixed 3/16. Threaded and socket weld take half the radial
        ''' gap left after a 1/32 allowance, with the thread root diameter or the connection size as
        ''' the outer bound, and raise any result below 3/32 to 3/32. Every other type returns 0.
        ''' Example: a socket weld of size 1 with root 0.75 gives (1 - 0.75 - 0.03125) / 2 =
        ''' 0.109375; with root 0.875 the raw 0.046875 is raised to 0.09375.
        ''' </summary>
        Public ReadOnly Property ActualRootFillet() As Double
            Get
                Dim answer As Double = 0
                Select Case _processConnection.Type
                    Case ProcessConnectionTypes.Flanged, ProcessConnectionTypes.SwiftWell
                        Return 3 / 16
                    Case ProcessConnectionTypes.Threaded
                        answer = (_processConnection.GetMyThreadRootDiameter - _rootDiameter - (1 / 32)) / 2
                        If answer < (3 / 32) Then
                            answer = 3 / 32
                        End If
                    Case ProcessConnectionTypes.Socket_Weld
                        answer = (_processConnection.Size - _rootDiameter - (1 / 32)) / 2
                        If answer < (3 / 32) Then
                            answer = 3 / 32
                        End If
                End Select
                Return answer
            End Get
        End Property

        ''' <summary>
        ''' The user's tip diameter in inches. It feeds WallThicknessAtTip and StepFillet, and the
        ''' encoders compare it with the standard tip, which for a Straight shank is the standard
        ''' root.
        ''' </summary>
        Private _tipDiameter As Double
        Public Property TipDiameter() As Double
            Get
                Return _tipDiameter
            End Get
            Set(ByVal Value As Double)
                _tipDiameter = Value
            End Set
        End Property

        ''' <summary>
        ''' Compared with a fixed 1/4 after rounding to four places. Any other value adds a t note,
        ''' which turns the shank position into X.
        ''' </summary>
        Private _tipThickness As Double
        Public Property TipThickness() As Double
            Get
                Return _tipThickness
            End Get
            Set(ByVal Value As Double)
                _tipThickness = Value
            End Set
        End Property
        ''' <summary>
        ''' Half the difference between the tip and the bore, for example tip 0.5 with bore 0.26
        ''' gives 0.12. If either value is zero or below, the result is 0, so an unset bore or tip
        ''' gives no wall.
        ''' </summary>
        Public ReadOnly Property WallThicknessAtTip() As Double
            Get
                If _tipDiameter > 0 And _boreSize > 0 Then
                    Return (_tipDiameter - _boreSize) / 2
                Else
                    Return 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' The length of a step dowen to a smaller diameter.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private _stepLength As Double
        ''' <summary>
        ''' Compared with the fixed 2.5 only for a _Step shank. For any other style the encoders
        ''' ignore it and write no Ls note.
        ''' </summary>
        Public Property StepLength() As Double
            Get
                Return _stepLength
            End Get
            Set(ByVal Value As Double)
                _stepLength = Value
            End Set
        End Property
        ''' <summary>
        ''' The radius and depth of the curve of a step between the root diameter and a smaller diameter.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property StepFillet() As Double
            Get
                ' Only a _Step shank with a positive root and tip, where the root is at least as
                ' large as the tip, gets a fillet. The value is half the gap left after a 1/32
                ' allowance, and a positive result under 3/32 is raised to 3/32. Examples: root
                ' 0.875 with tip 0.5 gives 0.171875. Root 0.625 with tip 0.5 gives 0.046875, which
                ' is raised to 0.09375.
                Dim answer As Double = 0
                If _shankStyleType = ShankStyleTypes._Step And _rootDiameter > 0 And _tipDiameter > 0 And _rootDiameter >= _tipDiameter Then
                    '3/16" ideally, but use 3/32" if not possible
                    answer = (_rootDiameter - _tipDiameter - (1 / 32)) / 2
                End If
                If answer > 0 And answer < (3 / 32) Then
                    answer = 3 / 32
                End If
                Return answer
            End Get
        End Property


        Private _threadProperties As ThreadProperties
        ''' <summary>
        ''' The setter copies the thread type into the current process connection. The connection
        ''' must already exist, and a ProcessConnection assigned afterwards won't carry the type, so
        ''' assign the connection first. The value passed must not be Nothing, because its
        ''' ThreadType is read at once.
        ''' </summary>
        Public Property Thread() As ThreadProperties
            Get
                Return _threadProperties
            End Get
            Set(ByVal Value As ThreadProperties)
                _threadProperties = Value
                _processConnection.ThreadType = Value.ThreadType
            End Set
        End Property
        ''' <summary>
        ''' The SwiftWell branches read its SizeValue as well as the flanged ones do, so it is
        ''' needed even when the connection isn't flanged.
        ''' </summary>
        Private _flangeProperties As FlangeProperties
        ''' <summary>
        ''' Custom properties for flange thermowells.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Flange() As FlangeProperties
            Get
                Return _flangeProperties
            End Get
            Set(ByVal Value As FlangeProperties)
                _flangeProperties = Value
            End Set
        End Property

        ''' <summary>
        ''' Supplies the cap size, cap style, polish and documentation fields to the sanitary
        ''' layouts. It also gives the root-diameter limit for Sanitary_Capped.
        ''' </summary>
        Private _sanitaryWell As SanitaryWellProperties
        ''' <summary>
        ''' Custom properties for sanitary thermowells.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property SanitaryWell() As SanitaryWellProperties
            Get
                Return _sanitaryWell
            End Get
            Set(ByVal Value As SanitaryWellProperties)
                _sanitaryWell = Value
            End Set
        End Property


        Private _swiftWellProperties As SwiftWellProperties
        ''' <summary>
        ''' Custom properties for swift well thermowell.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property SwiftWell() As SwiftWellProperties
            Get
                Return _swiftWellProperties
            End Get
            Set(ByVal Value As SwiftWellProperties)
                _swiftWellProperties = Value
            End Set
        End Property


        ''' <summary>
        ''' When set, the part number gets a W right after the product prefix, and CatalogOptions
        ''' prefixes W to the value of key 2 in every layout.
        ''' </summary>
        Private _includePlugAndChain As Boolean
        Public Property IncludePlugAndChain() As Boolean
            Get
                Return _includePlugAndChain
            End Get
            Set(ByVal Value As Boolean)
                _includePlugAndChain = Value
            End Set
        End Property
        Public ReadOnly Property IncludePlugAndChainYesNo() As String
            Get
                Return TextUtil.BooleanToYesNo(_includePlugAndChain)
            End Get
        End Property

        Private _tagNumbers As Shenker.Library.Collections.RichList(Of TagNumber)
        ''' <summary>
        ''' Its TagNumberObjects count is one of the three tests in HasTagNumberSpecified. The
        ''' constructor creates an empty profile so that the count can always be read.
        ''' </summary>
        Private _tagNumberProfile As LANDAVELAssemblyTagNumberProfile
        Public Property TagNumberProfile() As LANDAVELAssemblyTagNumberProfile
            Get
                Return _tagNumberProfile
            End Get
            Set(ByVal Value As LANDAVELAssemblyTagNumberProfile)
                _tagNumberProfile = Value
            End Set
        End Property

        ''' <summary>
        ''' A positive count here, or the flag below set to True, makes HasTagNumberSpecified true
        ''' even when the profile holds no tag objects.
        ''' </summary>
        Private _detachedTagNumberCount As Integer
        Public Property DetachedTagNumberCount() As Integer
            Get
                Return _detachedTagNumberCount
            End Get
            Set(value As Integer)
                _detachedTagNumberCount = value
            End Set
        End Property
        Private _detachedHasTagNumberSpecified As Boolean
        Public Property DetachedHasTagNumberSpecified As Boolean
            Get
                Return _detachedHasTagNumberSpecified
            End Get
            Set(value As Boolean)
                _detachedHasTagNumberSpecified = value
            End Set
        End Property
        Public ReadOnly Property HasTagNumberSpecified() As Boolean
            Get
                ' True when any of the three sources reports a tag: profile objects, a detached
                ' count above zero, or the detached flag. Or evaluates all three operands, so the
                ' profile must be non-Nothing even when a later test alone would decide the
                ' result.
                Return _tagNumberProfile.TagNumberObjects.Count > 0 Or _detachedTagNumberCount > 0 Or DetachedHasTagNumberSpecified
            End Get
        End Property

        ''' <summary>
        ''' Its CatalogSymbols are joined with no separator at the very end of the part number,
        ''' after the tagging symbol. CatalogOptions includes none of them.
        ''' </summary>
        Private _thermowellOptions As ThermowellOptions
        Public Property Options() As ThermowellOptions
            Get
                Return _thermowellOptions
            End Get
            Set(ByVal Value As ThermowellOptions)
                _thermowellOptions = Value
            End Set
        End Property

        ''' <summary>
        ''' Builds the catalog part number as one string. A product prefix chosen by connection type
        ''' comes first, then one character or short group per design choice, with X wherever a
        ''' value isn't a catalog value, then the tagging and option symbols. Each X adds a readable
        ''' note, and the notes follow the symbols after a semicolon. Example: a flanged well with
        ''' every standard choice gives symbols only. The same well with a 0.3 bore gets X in the
        ''' bore position and a trailing d note.
        ''' </summary>
        Public Function GetLANDAVELPartNumber() As String
            Dim theResponse As New System.Text.StringBuilder
            Dim theExceptions As New List(Of String)
            Dim theNotes As New List(Of String)
            ' The standards are rounded to four places, as are the user values they are compared
            ' with below. Table fractions such as 7/8 and stored values with tiny floating-point
            ' noise then compare equal.
            Dim theRootDiameter As Double = Math.Round(StandardRootDiameter, 4)
            Dim theTipDiameter As Double = Math.Round(StandardTipDiameter, 4)
            ' Fixed catalog defaults for tip thickness and step length. StandardTipThickness and
            ' StandardStepLength aren't read here, so changing either property doesn't change the
            ' comparison.
            Dim theTipThickness As Double = 1 / 4
            Dim theStepLength As Double = 2.5
            Dim theRootFillet As Double = Math.Round(StandardRootFillet, 4)

            ' The tip table gives -1 for every Straight shank, so the standard root stands in as
            ' the expected tip. A straight well whose tip equals its root therefore adds no note.
            If _shankStyleType = ShankStyleTypes.Straight Then
                theTipDiameter = theRootDiameter
            End If
            ' Any difference in root or tip, or in step length for a _Step shank, writes the Q and
            ' B notes together, plus Ls for a step shank. The note gives the full shank geometry
            ' rather than only the changed value. Example: a step shank with standard diameters
            ' but a 3-inch step length gets Q, B and Ls notes.
            If Math.Round(_rootDiameter, 4) <> theRootDiameter Or Math.Round(_tipDiameter, 4) <> theTipDiameter Or (_shankStyleType = ShankStyleTypes._Step And Math.Round(_stepLength, 4) <> theStepLength) Then
                theNotes.Add("Q=" & EngineeringUtil.FormatAsFraction(Math.Round(_rootDiameter, 4)) & Chr(34))
                theNotes.Add("B=" & EngineeringUtil.FormatAsFraction(Math.Round(_tipDiameter, 4)) & Chr(34))
                If _shankStyleType = ShankStyleTypes._Step Then
                    theNotes.Add("Ls=" & EngineeringUtil.FormatAsFraction(Math.Round(_stepLength, 4)) & Chr(34))
                End If
            End If
            ' The fillet and tip-thickness notes are added independently of the diameter notes.
            ' Any note at all turns the shank character into X in every layout that has a shank
            ' position.
            If Math.Round(_rootFillet, 4) <> theRootFillet Then
                theNotes.Add("root fillet=" & EngineeringUtil.FormatAsFraction(Math.Round(_rootFillet, 4)) & Chr(34))
            End If
            If Math.Round(_tipThickness, 4) <> theTipThickness Then
                theNotes.Add("t=" & EngineeringUtil.FormatAsFraction(Math.Round(_tipThickness, 4)) & Chr(34))
            End If

            ' Flanged layout, in order: 5T, an optional W, shank, bore, internal connection, depth
            ' letter, lag, material, an optional F for a full-penetration weld, flange size,
            ' rating, facing and flange material. This layout passes the response option to the
            ' shank lookup, so a fast flanged shank reads F.
            If _processConnection.Type = ProcessConnectionTypes.Flanged Then
                theResponse.Append("5T")
                If _includePlugAndChain Then
                    theResponse.Append("W")
                End If
                If theNotes.Count > 0 Then
                    theResponse.Append("X")
                    ' The exception text names the shank style and then the notes joined with
                    ' commas, so one X covers every geometry difference at once.
                    theExceptions.Add("X: " & ThermowellDesignConfiguration.GetShankStyleString(_shankStyleType) & " Shank, " & TextUtil.JoinFromListOfString(theNotes, ", "))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetShankStyleCatalogSymbol(_shankStyleType, _shankResponse))
                End If

                ' The bore symbol is looked up on the value rounded to four places. An X bore also
                ' records the rounded bore as a d note in fraction form.
                If ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, 4)) = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: d=" & EngineeringUtil.FormatAsFraction(Math.Round(_boreSize, 4)) & Chr(34))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, 4)))
                End If
                theResponse.Append(ThermowellDesignConfiguration.GetInternalConectionTypeCatalogSymbol(_internalConnectionType))

                If ThermowellDesignConfiguration.GetInsertionDepthCatalogSymbol(Math.Round(_insertionDepth, 4), _processConnection.Type) = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: U=" & EngineeringUtil.FormatAsFraction(Math.Round(_insertionDepth, 4)) & Chr(34))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetInsertionDepthCatalogSymbol(Math.Round(_insertionDepth, 4), _processConnection.Type))
                End If

                If ThermowellDesignConfiguration.GetLagExtensionCatalogSymbol(Math.Round(_lagExtension, 4), Math.Round(_insertionDepth, 4)) = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: T=" & EngineeringUtil.FormatAsFraction(Math.Round(_lagExtension, 4)) & Chr(34))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetLagExtensionCatalogSymbol(Math.Round(_lagExtension, 4), Math.Round(_insertionDepth, 4)))
                End If

                ' A material whose symbol is X writes X plus a note with the material name. Any
                ' other symbol, even an empty one, is appended as it is.
                If _thermowellMaterial.LANDAVELCatalogSymbol = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: Mat.=" & _thermowellMaterial.Name)
                Else
                    theResponse.Append(_thermowellMaterial.LANDAVELCatalogSymbol)
                End If

                If _flangeProperties.FullPenetrationWeld Then
                    theResponse.Append("F")
                End If
                ' The flange size symbol is appended as returned, so X appears here without a
                ' separate Append. A size note follows only when the symbol is X.
                theResponse.Append(FlangeProperties.GetSizeCatalogSymbol(_flangeProperties.Size))
                If FlangeProperties.GetSizeCatalogSymbol(_flangeProperties.Size) = "X" Then
                    theExceptions.Add("X: Flange Size=" & FlangeProperties.GetSizeString(_flangeProperties.Size))
                End If
                ' Rating 2500 always writes X with a fixed note and bypasses the rating symbol
                ' lookup. Every other rating uses the lookup's symbol.
                If _flangeProperties.Rating = FlangeProperties.FlangeRating._2500 Then
                    theResponse.Append("X")
                    theExceptions.Add("X: Flange Rating=2500#")
                Else
                    theResponse.Append(FlangeProperties.GetRatingCatalogSymbol(_flangeProperties.Rating))
                End If
                theResponse.Append(FlangeProperties.GetFacingCatalogSymbol(_flangeProperties.Facing))
                If _flangeProperties.Material.LANDAVELCatalogSymbol = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: Flange Mat.=" & _flangeProperties.Material.Name)
                Else
                    theResponse.Append(_flangeProperties.Material.LANDAVELCatalogSymbol)
                End If
            ElseIf _processConnection.Type = ProcessConnectionTypes.Sanitary_Capped Then
                ' Sanitary capped layout, in order: 5F, an optional W, shank, bore, internal
                ' connection, depth, lag, cap size, cap style, material and polish. The shank note
                ' adds (Fast) for a fast response. Cap and polish symbols are appended as returned
                ' and add no notes.
                theResponse.Append("5F")
                If _includePlugAndChain Then
                    theResponse.Append("W")
                End If

                If theNotes.Count > 0 Then
                    theResponse.Append("X")
                    theExceptions.Add("X: " & ThermowellDesignConfiguration.GetShankStyleString(_shankStyleType) & If(_shankResponse = ShankResponseOptions.Fast, " (Fast)", String.Empty) & " Shank, " & TextUtil.JoinFromListOfString(theNotes, ", "))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetShankStyleCatalogSymbol(_shankStyleType, _shankResponse))
                End If

                If ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, 4)) = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: d=" & EngineeringUtil.FormatAsFraction(Math.Round(_boreSize, 4)) & Chr(34))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, 4)))
                End If
                theResponse.Append(ThermowellDesignConfiguration.GetInternalConectionTypeCatalogSymbol(_internalConnectionType))

                If ThermowellDesignConfiguration.GetInsertionDepthCatalogSymbol(Math.Round(_insertionDepth, 4), _processConnection.Type) = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: U=" & EngineeringUtil.FormatAsFraction(Math.Round(_insertionDepth, 4)) & Chr(34))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetInsertionDepthCatalogSymbol(Math.Round(_insertionDepth, 4), _processConnection.Type))
                End If

                If ThermowellDesignConfiguration.GetLagExtensionCatalogSymbol(Math.Round(_lagExtension, 4), Math.Round(_insertionDepth, 4)) = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: T=" & EngineeringUtil.FormatAsFraction(Math.Round(_lagExtension, 4)) & Chr(34))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetLagExtensionCatalogSymbol(Math.Round(_lagExtension, 4), Math.Round(_insertionDepth, 4)))
                End If
                theResponse.Append(SanitaryWellProperties.GetCapSizeCatalogSymbol(_sanitaryWell.CapSize))

                theResponse.Append(SanitaryWellProperties.GetCapStyleCatalogSymbol(_sanitaryWell.CapStyle))

                If _thermowellMaterial.LANDAVELCatalogSymbol = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: Mat.=" & _thermowellMaterial.Name)
                Else
                    theResponse.Append(_thermowellMaterial.LANDAVELCatalogSymbol)
                End If
                theResponse.Append(SanitaryWellProperties.GetPolishCatalogSymbol(_sanitaryWell.Polish))
            ElseIf _processConnection.Type = ProcessConnectionTypes.Sanitary_Weld_In Then
                ' Sanitary weld-in layout: 5C, an optional W, depth, a combined size and material
                ' position, bore, internal connection, lag and polish. It has no shank position,
                ' so the Q, B and fillet notes gathered above don't appear for this type.
                theResponse.Append("5C")
                If _includePlugAndChain Then
                    theResponse.Append("W")
                End If
                If ThermowellDesignConfiguration.GetInsertionDepthCatalogSymbol(Math.Round(_insertionDepth, 4), _processConnection.Type) = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: U=" & EngineeringUtil.FormatAsFraction(Math.Round(_insertionDepth, 4)) & Chr(34))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetInsertionDepthCatalogSymbol(Math.Round(_insertionDepth, 4), _processConnection.Type))
                End If
                ' 1.375 is the only catalog size for this layout. Any other rounded size writes a
                ' single X with the size and the material name in one note, and the material
                ' symbol is then left out.
                If Math.Round(_processConnection.Size, 4) <> 1.375 Then
                    theResponse.Append("X")
                    theExceptions.Add("X: Q=" & EngineeringUtil.FormatAsFraction(Math.Round(_processConnection.Size, 4)) & Chr(34) & ", Mat.=" & Me._thermowellMaterial.Name)
                Else
                    If _thermowellMaterial.LANDAVELCatalogSymbol = "X" Then
                        theResponse.Append("X")
                        theExceptions.Add("X: Mat.=" & _thermowellMaterial.Name)
                    Else
                        theResponse.Append(_thermowellMaterial.LANDAVELCatalogSymbol)
                    End If
                End If
                If ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, 4)) = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: d=" & EngineeringUtil.FormatAsFraction(Math.Round(_boreSize, 4)) & Chr(34))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, 4)))
                End If
                theResponse.Append(ThermowellDesignConfiguration.GetInternalConectionTypeCatalogSymbol(_internalConnectionType))

                If ThermowellDesignConfiguration.GetLagExtensionCatalogSymbol(Math.Round(_lagExtension, 4), Math.Round(_insertionDepth, 4)) = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: T=" & EngineeringUtil.FormatAsFraction(Math.Round(_lagExtension, 4)) & Chr(34))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetLagExtensionCatalogSymbol(Math.Round(_lagExtension, 4), Math.Round(_insertionDepth, 4)))
                End If
                theResponse.Append(SanitaryWellProperties.GetPolishCatalogSymbol(_sanitaryWell.Polish))
            ElseIf _processConnection.Type = ProcessConnectionTypes.Weld_In Then
                ' Weld-in layout, in order: 5, an optional W, connection size, shank, connection
                ' type symbol, bore, internal connection, depth, lag and material. It uses the
                ' one-argument shank lookup, so fast response has no effect on this part number.
                theResponse.Append("5")
                If _includePlugAndChain Then
                    theResponse.Append("W")
                End If

                If ProcessConnection.GetSizeCatalogSymbol(Me.ProcessConnection.Size) = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: Q=" & Me.ProcessConnection("") & " OD")
                Else
                    theResponse.Append(ProcessConnection.GetSizeCatalogSymbol(Me.ProcessConnection.Size))
                End If

                If theNotes.Count > 0 Then
                    theResponse.Append("X")
                    theExceptions.Add("X: " & ThermowellDesignConfiguration.GetShankStyleString(_shankStyleType) & " Shank, " & TextUtil.JoinFromListOfString(theNotes, ", "))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetShankStyleCatalogSymbol(_shankStyleType))
                End If

                theResponse.Append(ProcessConnection.GetCatalogSymbol(_processConnection.Type))

                If ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, 4)) = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: d=" & EngineeringUtil.FormatAsFraction(Math.Round(_boreSize, 4)) & Chr(34))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, 4)))
                End If
                theResponse.Append(ThermowellDesignConfiguration.GetInternalConectionTypeCatalogSymbol(_internalConnectionType))

                If ThermowellDesignConfiguration.GetInsertionDepthCatalogSymbol(Math.Round(_insertionDepth, 4), _processConnection.Type) = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: U=" & EngineeringUtil.FormatAsFraction(Math.Round(_insertionDepth, 4)) & Chr(34))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetInsertionDepthCatalogSymbol(Math.Round(_insertionDepth, 4), _processConnection.Type))
                End If

                If ThermowellDesignConfiguration.GetLagExtensionCatalogSymbol(Math.Round(_lagExtension, 4), Math.Round(_insertionDepth, 4)) = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: T=" & EngineeringUtil.FormatAsFraction(Math.Round(_lagExtension, 4)) & Chr(34))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetLagExtensionCatalogSymbol(Math.Round(_lagExtension, 4), Math.Round(_insertionDepth, 4)))
                End If

                If _thermowellMaterial.LANDAVELCatalogSymbol = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: Mat.=" & _thermowellMaterial.Name)
                Else
                    theResponse.Append(_thermowellMaterial.LANDAVELCatalogSymbol)
                End If

            Else
                ' Every type not matched above, including threaded, socket weld and SwiftWell,
                ' shares this layout. In order it is 5, an optional W, connection size, shank,
                ' connection type symbol, bore, internal connection, depth, lag and material, with
                ' the one-argument shank lookup.
                theResponse.Append("5")
                If _includePlugAndChain Then
                    theResponse.Append("W")
                End If

                ' When the rounded size symbol is X, the note depends on the connection. Socket
                ' weld names a pipe size. A threaded SAE connection adds -14, MT adds the thread
                ' length with TL, and any other thread type is labeled NPT.
                If ProcessConnection.GetSizeCatalogSymbol(Math.Round(_processConnection.Size, 4)) = "X" Then
                    theResponse.Append("X")
                    If _processConnection.Type = ProcessConnectionTypes.Socket_Weld Then
                        theExceptions.Add("X: " & EngineeringUtil.FormatAsFraction(Math.Round(_processConnection.Size, 4)) & Chr(34) & " pipe")
                    ElseIf _processConnection.Type = ProcessConnectionTypes.Threaded Then
                        If _threadProperties.ThreadType = ThreadProperties.ThreadTypes.SAE Then
                            theExceptions.Add("X: SAE " & EngineeringUtil.FormatAsFraction(Math.Round(_processConnection.Size, 4)) & Chr(34) & "-14")
                        ElseIf _threadProperties.ThreadType = ThreadProperties.ThreadTypes.MT Then
                            theExceptions.Add("X: " & EngineeringUtil.FormatAsFraction(Math.Round(_processConnection.Size, 4)) & Chr(34) & " MT " & EngineeringUtil.FormatAsFraction(Math.Round(_threadProperties.ThreadLength, 4)) & Chr(34) & " TL")
                        Else
                            theExceptions.Add("X: " & EngineeringUtil.FormatAsFraction(Math.Round(_processConnection.Size, 4)) & Chr(34) & " NPT")
                        End If
                    Else
                        theResponse.Append(ProcessConnection.GetSizeCatalogSymbol(Math.Round(_processConnection.Size, 4)))
                    End If
                Else
                    theResponse.Append(ProcessConnection.GetSizeCatalogSymbol(Math.Round(_processConnection.Size, 4)))
                End If

                If theNotes.Count > 0 Then
                    theResponse.Append("X")
                    theExceptions.Add("X: " & ThermowellDesignConfiguration.GetShankStyleString(_shankStyleType) & " Shank, " & TextUtil.JoinFromListOfString(theNotes, ", "))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetShankStyleCatalogSymbol(_shankStyleType))
                End If

                theResponse.Append(ProcessConnection.GetCatalogSymbol(_processConnection.Type))

                If ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, 4)) = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: d=" & EngineeringUtil.FormatAsFraction(Math.Round(_boreSize, 4)) & Chr(34))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, 4)))
                End If
                theResponse.Append(ThermowellDesignConfiguration.GetInternalConectionTypeCatalogSymbol(_internalConnectionType))

                If ThermowellDesignConfiguration.GetInsertionDepthCatalogSymbol(Math.Round(_insertionDepth, 4), _processConnection.Type) = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: U=" & EngineeringUtil.FormatAsFraction(Math.Round(_insertionDepth, 4)) & Chr(34))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetInsertionDepthCatalogSymbol(Math.Round(_insertionDepth, 4), _processConnection.Type))
                End If

                If ThermowellDesignConfiguration.GetLagExtensionCatalogSymbol(Math.Round(_lagExtension, 4), Math.Round(_insertionDepth, 4)) = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: T=" & EngineeringUtil.FormatAsFraction(Math.Round(_lagExtension, 4)) & Chr(34))
                Else
                    theResponse.Append(ThermowellDesignConfiguration.GetLagExtensionCatalogSymbol(Math.Round(_lagExtension, 4), Math.Round(_insertionDepth, 4)))
                End If

                If _thermowellMaterial.LANDAVELCatalogSymbol = "X" Then
                    theResponse.Append("X")
                    theExceptions.Add("X: Mat.=" & _thermowellMaterial.Name)
                Else
                    theResponse.Append(_thermowellMaterial.LANDAVELCatalogSymbol)
                End If
            End If
            ' Every layout ends the same way: the tagging symbol, a tagging note when Tagging is
            ' Other, and then the option symbols.
            theResponse.Append(Me.TaggingCatalogSymbol)
            If Me.Tagging = TaggingOptions.Other Then
                theExceptions.Add("X: Tagging=" & TaggingOther)
            End If
            theResponse.Append(TextUtil.JoinFromListOfString(Me._thermowellOptions.CatalogSymbols, ""))

            ' Without exceptions the result is just the symbol string. With exceptions it is the
            ' symbols, a semicolon and space, then each note separated by semicolons.
            Dim answer As String = theResponse.ToString
            If theExceptions.Count > 0 Then
                answer &= "; " & TextUtil.JoinFromListOfString(theExceptions, "; ")
            End If
            Return answer
        End Function

        ''' <summary>
        ''' Returns an empty description. It is Overridable, so a derived class can supply its own
        ''' text through the same interface member.
        ''' </summary>
        Public Overridable Function GetItemDescription() As String Implements IAssemblyItemOld.GetItemDescription
            Return String.Empty
        End Function

        ''' <summary>
        ''' Carries the same choices as GetLANDAVELPartNumber, split into numbered fields keyed "1",
        ''' "2" and so on. What each key means depends on the connection type; see the Description
        ''' remarks. A non-standard value is written as a symbol, then "::", then readable text, and
        ''' CatalogOptionsDelimitedString turns this into symbol[text]. SwiftWell, and any type not
        ''' named below, returns an empty dictionary.
        ''' </summary>
        Public Overrides ReadOnly Property CatalogOptions As Dictionary(Of String, String) Implements IAssemblyItemOld.CatalogOptions
            Get
                Dim theResponse As New Dictionary(Of String, String)
                Dim theNotes As New List(Of String)
                ' roundingDigits and the literal 4 are used side by side below for the same
                ' rounding, so both must change together to keep each comparison and its printed
                ' value consistent.
                Dim roundingDigits As Integer = 4
                Dim theRootDiameter As Double = Math.Round(StandardRootDiameter, roundingDigits)
                Dim theTipDiameter As Double = Math.Round(StandardTipDiameter, 4)
                Dim theTipThickness As Double = 1 / 4
                Dim theStepLength As Double = 2.5
                Dim theRootFillet As Double = Math.Round(StandardRootFillet, roundingDigits)

                ' Same rule as in GetLANDAVELPartNumber: the -1 tip of a Straight shank is
                ' replaced by the standard root.
                If _shankStyleType = ShankStyleTypes.Straight Then
                    theTipDiameter = theRootDiameter
                End If
                ' Builds the same notes, under the same rules, as the part-number builder,
                ' including the Straight tip substitution above. Here the notes end up as text
                ' after :: in the shank field instead of a trailing exception list.
                If Math.Round(_rootDiameter, roundingDigits) <> theRootDiameter Or Math.Round(_tipDiameter, 4) <> theTipDiameter Or (_shankStyleType = ShankStyleTypes._Step And Math.Round(_stepLength, 4) <> theStepLength) Then
                    theNotes.Add("Q=" & EngineeringUtil.FormatAsFraction(Math.Round(_rootDiameter, 4)) & Chr(34))
                    theNotes.Add("B=" & EngineeringUtil.FormatAsFraction(Math.Round(_tipDiameter, 4)) & Chr(34))
                    If _shankStyleType = ShankStyleTypes._Step Then
                        theNotes.Add("Ls=" & EngineeringUtil.FormatAsFraction(Math.Round(_stepLength, 4)) & Chr(34))
                    End If
                End If
                If Math.Round(_rootFillet, roundingDigits) <> theRootFillet Then
                    theNotes.Add("root fillet=" & EngineeringUtil.FormatAsFraction(Math.Round(_rootFillet, 4)) & Chr(34))
                End If
                If Math.Round(_tipThickness, roundingDigits) <> theTipThickness Then
                    theNotes.Add("t=" & EngineeringUtil.FormatAsFraction(Math.Round(_tipThickness, 4)) & Chr(34))
                End If

                ' Computed once before the type branches, because every layout writes it. A custom
                ' lag such as T4 becomes T[4], while a bare T or Z is left as it is.
                Dim lagExtensionSymbol As String = ThermowellDesignConfiguration.GetLagExtensionCatalogSymbol(Math.Round(_lagExtension, 4), Math.Round(_insertionDepth, 4))
                'The delimiters "[" & "]" are wrapped around the symbol for non-standard lag extension values.
                'This allows the front-end display page to loop through all catalog options and separate those
                'database fields delimited by "{" & "}".
                If lagExtensionSymbol.StartsWith("T") And lagExtensionSymbol.Length > 1 Then
                    lagExtensionSymbol = "T[" & Right(lagExtensionSymbol, lagExtensionSymbol.Length - 1) & "]"
                End If

                ' Flanged uses keys 1 to 11. W is folded into key 2, the internal connection
                ' letter joins the bore in key 3, and the full-penetration F joins the flange size
                ' in key 7. The one-argument shank lookup is used, so a fast response shows no F
                ' here.
                If _processConnection.Type = ProcessConnectionTypes.Flanged Then
                    theResponse.Add("1", "5T")
                    If theNotes.Count > 0 Then
                        theResponse.Add("2", (If(_includePlugAndChain, "W", String.Empty)) & "X::" & ThermowellDesignConfiguration.GetShankStyleString(_shankStyleType) & " Shank, " & TextUtil.JoinFromListOfString(theNotes, ", ")) 'Description = "Neck Style"
                    Else
                        theResponse.Add("2", (If(_includePlugAndChain, "W", String.Empty)) & ThermowellDesignConfiguration.GetShankStyleCatalogSymbol(_shankStyleType)) 'Description = "Neck Style"
                    End If
                    If ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, roundingDigits)) = "X" Then
                        ' An off-catalog bore keeps the internal connection letter before the ::.
                        ' For an NPT well that gives XN followed by the bore fraction.
                        theResponse.Add("3", "X" & ThermowellDesignConfiguration.GetInternalConectionTypeCatalogSymbol(_internalConnectionType) & "::" & EngineeringUtil.FormatAsFraction(Math.Round(_boreSize, 4))) 'Description = "Internal Thread"
                    Else
                        theResponse.Add("3", ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, 4)) & ThermowellDesignConfiguration.GetInternalConectionTypeCatalogSymbol(_internalConnectionType)) 'Description = "Internal Thread"
                    End If

                    ' A depth outside its series becomes U with the number in brackets, so U5 is
                    ' written as U[5], the same bracket form the lag uses.
                    Dim depthSymbol As String = ThermowellDesignConfiguration.GetInsertionDepthCatalogSymbol(Math.Round(_insertionDepth, 4), _processConnection.Type)
                    If depthSymbol.StartsWith("U") Then
                        depthSymbol = "U[" & Right(depthSymbol, depthSymbol.Length - 1) & "]"
                    End If
                    theResponse.Add("4", depthSymbol) 'Description = "Insertion Depth"

                    theResponse.Add("5", lagExtensionSymbol) 'Description = "Lag Extension [Y][0L]"
                    ' An empty material symbol is treated like X, so the field always holds either
                    ' a real symbol or X with the material name.
                    If _thermowellMaterial.LANDAVELCatalogSymbol = "X" Or String.IsNullOrEmpty(_thermowellMaterial.LANDAVELCatalogSymbol) Then
                        theResponse.Add("6", "X::" & _thermowellMaterial.Name) 'Description = "Thermowell Material"
                    Else
                        theResponse.Add("6", _thermowellMaterial.LANDAVELCatalogSymbol) 'Description = "Thermowell Material"
                    End If
                    If FlangeProperties.GetSizeCatalogSymbol(_flangeProperties.Size) = "X" Then
                        theResponse.Add("7", (If(_flangeProperties.FullPenetrationWeld, "F", String.Empty)) & "X::" & FlangeProperties.GetSizeString(_flangeProperties.Size)) 'Description = "Flange Size"
                    Else
                        theResponse.Add("7", (If(_flangeProperties.FullPenetrationWeld, "F", String.Empty)) & FlangeProperties.GetSizeCatalogSymbol(_flangeProperties.Size)) 'Description = "Flange Size"
                    End If
                    theResponse.Add("8", FlangeProperties.GetRatingCatalogSymbol(_flangeProperties.Rating)) 'Description = "Flange Rating"
                    theResponse.Add("9", FlangeProperties.GetFacingCatalogSymbol(_flangeProperties.Facing)) 'Description = "Flange Facing"
                    If _flangeProperties.Material.LANDAVELCatalogSymbol = "X" Or String.IsNullOrEmpty(_flangeProperties.Material.LANDAVELCatalogSymbol) Then
                        theResponse.Add("10", "X::" & _flangeProperties.Material.Name) 'Description = "Flange Material"
                    Else
                        theResponse.Add("10", _flangeProperties.Material.LANDAVELCatalogSymbol) 'Description = "Flange Material"
                    End If
                    ' Tagging field: X becomes X:: followed by the custom tagging text, an empty
                    ' symbol stays empty, and any other symbol is written as it is. Every layout
                    ' applies this same three-way rule under its own key.
                    If Me.TaggingCatalogSymbol = "X" Then
                        theResponse.Add("11", "X::" & Me.TaggingOther) 'Description = "Custom Options"
                    ElseIf Me.TaggingCatalogSymbol = String.Empty Then
                        theResponse.Add("11", String.Empty) 'Description = "Custom Options"
                    Else
                        theResponse.Add("11", Me.TaggingCatalogSymbol) 'Description = "Custom Options"
                    End If
                ElseIf _processConnection.Type = ProcessConnectionTypes.Sanitary_Capped Then
                    ' Sanitary capped uses keys 1 to 11: prefix, shank with W, bore with internal
                    ' connection, depth, lag, then cap size, cap style, material, polish, tagging
                    ' and documentation in keys 6 to 11. Its shank note adds (Fast) for a fast
                    ' response.
                    theResponse.Add("1", "5F")
                    If theNotes.Count > 0 Then
                        theResponse.Add("2", (If(_includePlugAndChain, "W", String.Empty)) & "X::" & ThermowellDesignConfiguration.GetShankStyleString(_shankStyleType) & If(_shankResponse = ShankResponseOptions.Fast, " (Fast)", String.Empty) & " Shank, " & TextUtil.JoinFromListOfString(theNotes, ", ")) 'Description = "Neck Style"
                    Else
                        theResponse.Add("2", (If(_includePlugAndChain, "W", String.Empty)) & ThermowellDesignConfiguration.GetShankStyleCatalogSymbol(_shankStyleType)) 'Description = "Neck Style"
                    End If
                    If ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, roundingDigits)) = "X" Then
                        theResponse.Add("3", "X" & ThermowellDesignConfiguration.GetInternalConectionTypeCatalogSymbol(_internalConnectionType) & "::" & EngineeringUtil.FormatAsFraction(Math.Round(_boreSize, 4))) 'Description = "Internal Thread"
                    Else
                        theResponse.Add("3", ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, 4)) & ThermowellDesignConfiguration.GetInternalConectionTypeCatalogSymbol(_internalConnectionType)) 'Description = "Internal Thread"
                    End If

                    Dim depthSymbol As String = ThermowellDesignConfiguration.GetInsertionDepthCatalogSymbol(Math.Round(_insertionDepth, 4), _processConnection.Type)
                    If depthSymbol.StartsWith("U") Then
                        depthSymbol = "U[" & Right(depthSymbol, depthSymbol.Length - 1) & "]"
                    End If
                    theResponse.Add("4", depthSymbol) 'Description = "Insertion Depth"

                    theResponse.Add("5", lagExtensionSymbol) 'Description = "Lag Extension [Y][0L]"
                    If SanitaryWellProperties.GetCapSizeCatalogSymbol(_sanitaryWell.CapSize) = "X" Then
                        theResponse.Add("6", "X::" & SanitaryWellProperties.GetCapSizeString(_sanitaryWell.CapSize)) 'Description = "Cap Size"
                    Else
                        theResponse.Add("6", SanitaryWellProperties.GetCapSizeCatalogSymbol(_sanitaryWell.CapSize)) 'Description = "Cap Size"
                    End If
                    If SanitaryWellProperties.GetCapStyleCatalogSymbol(_sanitaryWell.CapStyle) = "X" Then
                        theResponse.Add("7", "X::" & SanitaryWellProperties.GetCapStyleString(_sanitaryWell.CapStyle)) 'Description = "Cap Style"
                    Else
                        theResponse.Add("7", SanitaryWellProperties.GetCapStyleCatalogSymbol(_sanitaryWell.CapStyle)) 'Description = "Cap Style"
                    End If
                    If _thermowellMaterial.LANDAVELCatalogSymbol = "X" Or String.IsNullOrEmpty(_thermowellMaterial.LANDAVELCatalogSymbol) Then
                        theResponse.Add("8", "X::" & _thermowellMaterial.Name) 'Description = "Thermowell Material"
                    Else
                        theResponse.Add("8", _thermowellMaterial.LANDAVELCatalogSymbol) 'Description = "Thermowell Material"
                    End If
                    If SanitaryWellProperties.GetPolishCatalogSymbol(_sanitaryWell.Polish) = "X" Then
                        theResponse.Add("9", "X::??") 'Description = "Polish"
                    Else
                        theResponse.Add("9", SanitaryWellProperties.GetPolishCatalogSymbol(_sanitaryWell.Polish)) 'Description = "Polish"
                    End If
                    If Me.TaggingCatalogSymbol = "X" Then
                        theResponse.Add("10", "X::" & Me.TaggingOther) 'Description = "Custom Options"
                    ElseIf Me.TaggingCatalogSymbol = String.Empty Then
                        theResponse.Add("10", String.Empty) 'Description = "Custom Options"
                    Else
                        theResponse.Add("10", Me.TaggingCatalogSymbol) 'Description = "Custom Options"
                    End If

                    If SanitaryWellProperties.GetDocumentationCatalogSymbol(_sanitaryWell.Documentation) = "X" Then
                        theResponse.Add("11", "X::None") 'Description = "Extra Documentation"
                    Else
                        theResponse.Add("11", SanitaryWellProperties.GetDocumentationCatalogSymbol(_sanitaryWell.Documentation)) 'Description = "Extra Documentation"
                    End If
                ElseIf _processConnection.Type = ProcessConnectionTypes.Sanitary_Weld_In Then
                    ' Sanitary weld-in uses keys 1 to 7. Key 2 always writes the depth, rounded to
                    ' four places, in U[...] form, even when the depth is in the catalog series.
                    ' No shank or connection size field is produced.
                    theResponse.Add("1", "5C")
                    theResponse.Add("2", (If(_includePlugAndChain, "W", String.Empty)) & "U[" & (Math.Round(_insertionDepth, roundingDigits)) & "]")
                    If _thermowellMaterial.LANDAVELCatalogSymbol = "X" Or String.IsNullOrEmpty(_thermowellMaterial.LANDAVELCatalogSymbol) Then
                        theResponse.Add("3", "X::" & _thermowellMaterial.Name) 'Description = "Thermowell Material"
                    Else
                        theResponse.Add("3", _thermowellMaterial.LANDAVELCatalogSymbol) 'Description = "Thermowell Material"
                    End If
                    If ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, roundingDigits)) = "X" Then
                        theResponse.Add("4", "X" & ThermowellDesignConfiguration.GetInternalConectionTypeCatalogSymbol(_internalConnectionType) & "::" & EngineeringUtil.FormatAsFraction(Math.Round(_boreSize, 4))) 'Description = "Internal Thread"
                    Else
                        theResponse.Add("4", ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, 4)) & ThermowellDesignConfiguration.GetInternalConectionTypeCatalogSymbol(_internalConnectionType)) 'Description = "Internal Thread"
                    End If

                    theResponse.Add("5", lagExtensionSymbol) 'Description = "Lag Extension [Y][0L]"

                    If Me.TaggingCatalogSymbol = "X" Then
                        theResponse.Add("6", "X::" & Me.TaggingOther) 'Description = "Custom Options"
                    ElseIf Me.TaggingCatalogSymbol = String.Empty Then
                        theResponse.Add("6", String.Empty) 'Description = "Custom Options"
                    Else
                        theResponse.Add("6", Me.TaggingCatalogSymbol) 'Description = "Custom Options"
                    End If

                    If SanitaryWellProperties.GetDocumentationCatalogSymbol(_sanitaryWell.Documentation) = "X" Then
                        theResponse.Add("7", "X::None") 'Description = "Extra Documentation"
                    Else
                        theResponse.Add("7", SanitaryWellProperties.GetDocumentationCatalogSymbol(_sanitaryWell.Documentation)) 'Description = "Extra Documentation"
                    End If

                ElseIf _processConnection.Type = ProcessConnectionTypes.Threaded Or _processConnection.Type = ProcessConnectionTypes.Socket_Weld Or _processConnection.Type = ProcessConnectionTypes.Weld_In Then
                    ' Threaded, socket weld and weld-in share keys 1 to 9: prefix 5, W with the
                    ' connection size, shank, connection type symbol, bore with internal
                    ' connection, depth, lag, material and tagging. Only weld-in writes an X note
                    ' for an off-catalog size; the other two take the size symbol as returned.
                    theResponse.Add("1", "5")
                    If _processConnection.Type = ProcessConnectionTypes.Weld_In Then
                        If ProcessConnection.GetSizeCatalogSymbol(Math.Round(_processConnection.Size, roundingDigits)) = "X" Then
                            theResponse.Add("2", (If(_includePlugAndChain, "W", String.Empty)) & "X::Q=" & EngineeringUtil.FormatAsFraction(Math.Round(_processConnection.Size, 4)) & Chr(34) & " OD") 'Description = "Connection Type"
                        Else
                            theResponse.Add("2", (If(_includePlugAndChain, "W", String.Empty)) & ProcessConnection.GetSizeCatalogSymbol(Math.Round(_processConnection.Size, 4))) 'Description = "Connection Type"
                        End If
                    Else
                        theResponse.Add("2", (If(_includePlugAndChain, "W", String.Empty)) & ProcessConnection.GetSizeCatalogSymbol(Math.Round(_processConnection.Size, 4))) 'Description = "Connection Type"
                    End If

                    If theNotes.Count > 0 Then
                        ' Like the sanitary capped note, this shank note adds (Fast) for a fast
                        ' response. The plain symbol in the Else branch still comes from the
                        ' one-argument lookup.
                        theResponse.Add("3", "X::" & ThermowellDesignConfiguration.GetShankStyleString(_shankStyleType) & If(_shankResponse = ShankResponseOptions.Fast, " (Fast)", String.Empty) & " Shank, " & TextUtil.JoinFromListOfString(theNotes, ", ")) 'Description = "Neck Style"
                    Else
                        theResponse.Add("3", ThermowellDesignConfiguration.GetShankStyleCatalogSymbol(_shankStyleType)) 'Description = "Neck Style"
                    End If

                    theResponse.Add("4", ProcessConnection.GetCatalogSymbol(_processConnection.Type)) 'Description = "Process Connection Type"
                    If ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, roundingDigits)) = "X" Then
                        theResponse.Add("5", "X" & ThermowellDesignConfiguration.GetInternalConectionTypeCatalogSymbol(_internalConnectionType) & "::" & EngineeringUtil.FormatAsFraction(Math.Round(_boreSize, 4))) 'Description = "Internal Thread"
                    Else
                        theResponse.Add("5", ThermowellDesignConfiguration.GetBoreSizeCatalogSymbol(Math.Round(_boreSize, 4)) & ThermowellDesignConfiguration.GetInternalConectionTypeCatalogSymbol(_internalConnectionType)) 'Description = "Internal Thread"
                    End If

                    Dim depthSymbol As String = ThermowellDesignConfiguration.GetInsertionDepthCatalogSymbol(Math.Round(_insertionDepth, 4), _processConnection.Type)
                    If depthSymbol.StartsWith("U") Then
                        depthSymbol = "U[" & Right(depthSymbol, depthSymbol.Length - 1) & "]"
                    End If
                    theResponse.Add("6", depthSymbol) 'Description = "Insertion Depth"

                    theResponse.Add("7", lagExtensionSymbol) 'Description = "Lag Extension [Y][0L]"
                    If _thermowellMaterial.LANDAVELCatalogSymbol = "X" Or String.IsNullOrEmpty(_thermowellMaterial.LANDAVELCatalogSymbol) Then
                        theResponse.Add("8", "X::" & _thermowellMaterial.Name) 'Description = "Thermowell Material"
                    Else
                        theResponse.Add("8", _thermowellMaterial.LANDAVELCatalogSymbol) 'Description = "Thermowell Material"
                    End If
                    If Me.TaggingCatalogSymbol = "X" Then
                        theResponse.Add("9", "X::" & Me.TaggingOther) 'Description = "Custom Options"
                    ElseIf Me.TaggingCatalogSymbol = String.Empty Then
                        theResponse.Add("9", String.Empty) 'Description = "Custom Options"
                    Else
                        theResponse.Add("9", Me.TaggingCatalogSymbol) 'Description = "Custom Options"
                    End If
                End If
                Return theResponse
            End Get
        End Property
        ''' <summary>
        ''' Flattens CatalogOptions into Option_ plus key plus = plus value entries, joined by the
        ''' caller's delimiter, in the dictionary's enumeration order. Each value is split on *. Any
        ''' piece holding :: becomes the text before the first :: followed by the text after the
        ''' last :: in brackets, and the pieces are joined again with *. Example: key 6 holding
        ''' X::Brass gives Option_6=X[Brass].
        ''' </summary>
        Public ReadOnly Property CatalogOptionsDelimitedString(delimiter As String) As String Implements IAssemblyItemOld.CatalogOptionsDelimitedString
            Get
                Dim returnedData As New List(Of String)
                ' CatalogOptions builds a new dictionary on every access, and For Each reads it
                ' once at the start, so the loop works on one consistent snapshot.
                For Each aKVP As KeyValuePair(Of String, String) In CatalogOptions
                    Dim theOption As String = "Option_" & aKVP.Key & "="
                    Dim theOptionList As List(Of String) = TextUtil.SplitIntoListOfString(aKVP.Value, "*")
                    Dim theList As New List(Of String)
                    For Each item As String In theOptionList
                        If item.Contains("::") Then
                            Dim theValue As String = TextUtil.LeftTo(item, "::")
                            theList.Add(theValue & "[" & TextUtil.RightFromLast(item, "::") & "]")
                        Else
                            theList.Add(item)
                        End If
                    Next
                    returnedData.Add(theOption & TextUtil.JoinFromListOfString(theList, "*"))
                Next
                Return TextUtil.JoinFromListOfString(returnedData, delimiter)
            End Get
        End Property
        ''' <summary>
        ''' Serializes the option dictionary to a JSON object with Newtonsoft.Json, with the option
        ''' keys as property names. Building the dictionary happens inside the Try as well, so any
        ''' exception in either step gives an empty string instead of propagating.
        ''' </summary>
        Public ReadOnly Property CatalogOptionsJSON As String Implements IAssemblyItemOld.CatalogOptionsJSON
            Get
                Dim returnedData As String
                Try
                    returnedData = Newtonsoft.Json.JsonConvert.SerializeObject(CatalogOptions)
                Catch ex As Exception
                    returnedData = String.Empty
                End Try
                Return returnedData
            End Get
        End Property
        'Intended for temporary storage to display returned matching sensor configuration inline. 
        'Bulk of the details avaiable to user through the matching LANDAVELAssembly listed in the Related LANDAVELAssemblies grid.
        Private _matchingSensorConfiguration As ProbeConfiguration
        ''' <summary>
        ''' Replacing the sensor doesn't reapply the current bore or unit standard. BoreSize and
        ''' DisplayUnitStandard write only into whichever object is held at the moment they are set.
        ''' </summary>
        Public Property MatchingSensorConfiguration As ProbeConfiguration
            Get
                Return _matchingSensorConfiguration
            End Get
            Set(value As ProbeConfiguration)
                _matchingSensorConfiguration = value
            End Set
        End Property
        ''' <summary>
        ''' A non-empty Id marks a sensor that has been chosen. The test dereferences the sensor,
        ''' which the constructor always creates.
        ''' </summary>
        Public ReadOnly Property HasMatchingSensorConfigurationSpecified As Boolean
            Get
                Return Not String.IsNullOrEmpty(_matchingSensorConfiguration.Id)
            End Get
        End Property
        ''' <summary>
        ''' Tests the probe type family instead of the Id, so a sensor can have an Id and still
        ''' count as incomplete, or the reverse.
        ''' </summary>
        Public ReadOnly Property HasMatchingSensorConfigurationSpecified_Complete As Boolean
            Get
                Return _matchingSensorConfiguration.ProbeType.Family <> Probes.ProbeTypes.ProbeType.ProbeTypeFamilies.Unknown
            End Get
        End Property
        Private _noSensor As Boolean
        Public Property NoSensor As Boolean
            Get
                Return _noSensor
            End Get
            Set(value As Boolean)
                _noSensor = value
            End Set
        End Property
        ''' <summary>
        ''' Finds a sensor diameter for a bore in inches. A bore of exactly 0.393 returns 0.375
        ''' directly. Otherwise the result is the first key of the English sheath-diameter list that
        ''' is at least 0.01 smaller than the bore, so the answer depends on that list's order. A
        ''' bore of zero or less, or one with no fitting key, gives 0.
        ''' </summary>
        Public Shared Function GetStandardMatchingSensorDiameter(boreSize As Double) As Double
            If boreSize > 0 Then
                Select Case boreSize
                    Case 0.393
                        Return 0.375
                End Select
                Dim theConfig As New ProbeConfiguration
                For Each key As Double In ProbeConfiguration.GetStandardSheathDiametersList(EngineeringUtil.UnitStandards.English).Keys
                    ' With the 0.01 clearance, a bore of 0.26 accepts keys up to 0.25 and a bore
                    ' of 0.385 accepts keys up to 0.375.
                    If key <= (boreSize - 0.01) Then
                        Return key
                    End If
                Next
            End If
            Return 0
        End Function

        Private _processConfiguration As ProcessConfiguration
        Public Property ProcessConfiguration() As ProcessConfiguration
            Get
                Return _processConfiguration
            End Get
            Set(ByVal value As ProcessConfiguration)
                _processConfiguration = value
            End Set
        End Property
        Public ReadOnly Property HasProcessConfigurationSpecified As Boolean
            Get
                ' A non-empty Id marks an attached process configuration. The test reads whatever
                ' object is held, starting with the one the constructor creates.
                Return Not String.IsNullOrEmpty(_processConfiguration.Id)
            End Get
        End Property
        Private _currentDrawing As LANDAVELDrawing
        Public Property CurrentDrawing() As LANDAVELDrawing
            Get
                Return _currentDrawing
            End Get
            Set(ByVal value As LANDAVELDrawing)
                _currentDrawing = value
            End Set
        End Property


        Private _project As ThermowellDesignProject
        Public Property Project() As ThermowellDesignProject
            Get
                Return _project
            End Get
            Set(ByVal value As ThermowellDesignProject)
                _project = value
            End Set
        End Property
        Public ReadOnly Property IsProjectConfiguration As Boolean
            Get
                ' True once the held project has an Id. The test reads the Id of whatever project
                ' is assigned, starting with the one the constructor creates.
                Return Not String.IsNullOrEmpty(_project.Id)
            End Get
        End Property

        ''' <summary>
        ''' Chains through the id-only constructor to the full one with an empty id and name, so
        ''' every constructor reaches the same initialization.
        ''' </summary>
        Public Sub New()
            MyClass.New(String.Empty)
        End Sub

        Public Sub New(ByVal id As String)
            MyClass.New(id, String.Empty)
        End Sub

        ''' <summary>
        ''' Creates every sub-object that other members read without a Nothing check: project,
        ''' connection, material, flange, thread, sanitary and swift-well properties, options,
        ''' process and sensor configurations, tag profile and drawing. Any new constructor must
        ''' chain here, or those members fail on first use.
        ''' </summary>
        Public Sub New(ByVal id As String, ByVal name As String)
            MyBase.New(id, name)
            With Me
                ._project = New ThermowellDesignProject
                ._processConnection = New ProcessConnection
                ._thermowellMaterial = New Material
                ._flangeProperties = New FlangeProperties
                ._threadProperties = New ThreadProperties
                ._sanitaryWell = New SanitaryWellProperties
                ._swiftWellProperties = New SwiftWellProperties
                ._thermowellOptions = New ThermowellOptions


                ._processConfiguration = New ProcessConfiguration
                ' The sensor configuration must exist before BoreSize or DisplayUnitStandard is
                ' set, because both setters write into it.
                ._matchingSensorConfiguration = New ProbeConfiguration
                ._tagNumberProfile = New LANDAVELAssemblyTagNumberProfile
                ._currentDrawing = New LANDAVELDrawing
            End With
        End Sub

    End Class


End Namespace
