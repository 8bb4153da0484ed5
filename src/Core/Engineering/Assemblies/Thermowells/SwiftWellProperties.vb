' Holds the settable options of a SwiftWell assembly (shank style, process pipe, flange, nozzle
' and weld connection) and derives dimensions from them with fixed lookup tables. The read-only
' dimension properties read the private fields directly rather than going through the public
' properties. ThreadRootDiameter is derived from ThreadSize, and TipDiameter partly from
' RootDiameter. Each lookup falls back to 0 when the combination has no entry. Shared helpers
' build GenericObject lists for choosing pipe sizes, connection types and ratings. ObjectGraph and
' FillFromObjectGraph round-trip the settable state through a JObject with matching key names, so
' a key changed in one must be changed in the other.
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Assemblies.Thermowells

    ''' <summary>
    ''' Marked serializable, so the backing fields are what get serialized, including the Pipe and
    ''' FlangeProperties instances they hold; those types must be serializable as well.
    ''' </summary>
    <Serializable()>
    Public Class SwiftWellProperties

        Inherits EngineeringObject


#Region "Standard Properties"

        ''' <summary>
        ''' Selects the outer branch of ThreadSize, RootDiameter, MaxRootDiameter and TipDiameter. A
        ''' style with no branch there, such as the Unknown used as the parse fallback, makes them
        ''' return 0.
        ''' </summary>
        Private _shankStyle As Thermowell.ShankStyles
        Public Property ShankStyle As Thermowell.ShankStyles
            Get
                Return _shankStyle
            End Get
            Set(value As Thermowell.ShankStyles)
                _shankStyle = value
            End Set
        End Property


        ''' <summary>
        ''' Created up front because ObjectGraph and FillFromObjectGraph call into this instance
        ''' without a null check. FillFromObjectGraph fills it in place rather than replacing it.
        ''' </summary>
        Private _processPipe As Pipe = New Pipe
        Public Property ProcessPipe As Pipe
            Get
                Return _processPipe
            End Get
            Set(value As Pipe)
                _processPipe = value
            End Set
        End Property
        ''' <summary>
        ''' Builds the process pipe choices from EngineeringHelper.GetPipes in the order it yields
        ''' them, keeping only sizes of 2 and up. A pipe of Size 3 becomes Id 3 with its SizeName as
        ''' Name, while a Size of 1.5 is dropped by the test below.
        ''' </summary>
        Public Shared Function GetProcessPipeSizesList() As List(Of GenericObject)
            Dim objectsList As New List(Of GenericObject)
            For Each pipeItem In EngineeringHelper.GetPipes()
                If pipeItem.Size >= 2 Then
                    ' Id carries the numeric Size rather than text, unlike the enum lists further
                    ' down whose Id is the member name.
                    objectsList.Add(New GenericObject With {.Id = pipeItem.Size, .Name = pipeItem.SizeName})
                End If
            Next
            Return objectsList
        End Function

        ''' <summary>
        ''' Its Size is a key of each lookup table below, and its PressureRating is a further key of
        ''' MinimumNozzleHeight. Like _processPipe it is created here because the graph code
        ''' dereferences it.
        ''' </summary>
        Private _flangeProperties As FlangeProperties = New FlangeProperties
        Public Property Flange As FlangeProperties
            Get
                Return _flangeProperties
            End Get
            Set(value As FlangeProperties)
                _flangeProperties = value
            End Set
        End Property

        Private _includeNozzle As Boolean
        Public Property IncludeNozzle As Boolean
            Get
                Return _includeNozzle
            End Get
            Set(value As Boolean)
                _includeNozzle = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as given; nothing in this class compares it with MinimumNozzleHeight.
        ''' </summary>
        Private _nozzleHeight As Double
        Public Property NozzleHeight As Double
            Get
                Return _nozzleHeight
            End Get
            Set(value As Double)
                _nozzleHeight = value
            End Set
        End Property

        ''' <summary>
        ''' Looks up a fixed value by four nested keys in order: connection type, connection rating,
        ''' flange size (1, 1.5, 2 or 3) and flange pressure rating (150 through 2500). For example,
        ''' ButtWeld with _3000, a size 2 flange and pressure rating 300 returns 4.31. A combination
        ''' that misses any level falls out of the nested Selects to the final Return 0.
        ''' </summary>
        Public ReadOnly Property MinimumNozzleHeight As Double
            Get
                Select Case _connectionType
                    Case ConnectionTypes.ButtWeld
                        Select Case _connectionRating
                            Case ConnectionRatings._3000
                                ' Select Case on a Double matches by exact equality, so a flange
                                ' size of 1.25 matches no row. The listed sizes are values a
                                ' Double holds exactly, so a Size set from those literals does
                                ' match.
                                Select Case _flangeProperties.Size
                                    Case 1
                                        Select Case _flangeProperties.PressureRating
                                            Case 150 : Return 3.3
                                            Case 300 : Return 3.56
                                            ' In every row of this property, pressure ratings 400
                                            ' and 600 give the same height, and 900 and 1500 do
                                            ' too except in the size 3 rows.
                                            Case 400 : Return 3.81
                                            Case 600 : Return 3.81
                                            Case 900 : Return 4.25
                                            Case 1500 : Return 4.25
                                            Case 2500 : Return 4.87
                                        End Select
                                    Case 1.5
                                        Select Case _flangeProperties.PressureRating
                                            Case 150 : Return 3.81
                                            Case 300 : Return 4.06
                                            Case 400 : Return 4.37
                                            Case 600 : Return 4.37
                                            Case 900 : Return 4.87
                                            Case 1500 : Return 4.87
                                            Case 2500 : Return 6
                                        End Select
                                    Case 2
                                        Select Case _flangeProperties.PressureRating
                                            Case 150 : Return 4.06
                                            Case 300 : Return 4.31
                                            Case 400 : Return 4.69
                                            Case 600 : Return 4.69
                                            Case 900 : Return 5.81
                                            Case 1500 : Return 5.81
                                            Case 2500 : Return 6.81
                                        End Select
                                    Case 3
                                        Select Case _flangeProperties.PressureRating
                                            Case 150 : Return 4.56
                                            Case 300 : Return 4.93
                                            Case 400 : Return 5.31
                                            Case 600 : Return 5.31
                                            Case 900 : Return 6.06
                                            Case 1500 : Return 6.68
                                            Case 2500 : Return 8.68
                                        End Select
                                End Select

                            ' Same size and pressure keys as the _3000 branch above. Each entry
                            ' here is larger than its _3000 counterpart for the same size and
                            ' pressure, e.g. 4.99 against 4.31 for size 2 at 300.
                            Case ConnectionRatings._6000
                                Select Case _flangeProperties.Size
                                    Case 1
                                        Select Case _flangeProperties.PressureRating
                                            Case 150 : Return 3.74
                                            Case 300 : Return 4
                                            Case 400 : Return 4.25
                                            Case 600 : Return 4.25
                                            Case 900 : Return 4.69
                                            Case 1500 : Return 4.69
                                            Case 2500 : Return 5.31
                                        End Select
                                    Case 1.5
                                        Select Case _flangeProperties.PressureRating
                                            Case 150 : Return 4.5
                                            Case 300 : Return 4.75
                                            Case 400 : Return 5.06
                                            Case 600 : Return 5.06
                                            Case 900 : Return 5.56
                                            Case 1500 : Return 5.56
                                            Case 2500 : Return 6.69
                                        End Select
                                    Case 2
                                        Select Case _flangeProperties.PressureRating
                                            Case 150 : Return 4.74
                                            Case 300 : Return 4.99
                                            Case 400 : Return 5.37
                                            Case 600 : Return 5.37
                                            Case 900 : Return 6.49
                                            Case 1500 : Return 6.49
                                            Case 2500 : Return 7.49
                                        End Select
                                    Case 3
                                        Select Case _flangeProperties.PressureRating
                                            Case 150 : Return 5.69
                                            Case 300 : Return 6.06
                                            Case 400 : Return 6.44
                                            Case 600 : Return 6.44
                                            Case 900 : Return 7.19
                                            Case 1500 : Return 7.81
                                            Case 2500 : Return 9.81
                                        End Select
                                End Select
                        End Select

                    ' SocketWeld repeats the ButtWeld layout with its own values. For example,
                    ' _3000 with a size 1 flange at pressure rating 150 gives 3.62, against 3.3
                    ' for ButtWeld.
                    Case ConnectionTypes.SocketWeld
                        Select Case _connectionRating
                            Case ConnectionRatings._3000
                                Select Case _flangeProperties.Size
                                    Case 1
                                        Select Case _flangeProperties.PressureRating
                                            Case 150 : Return 3.62
                                            Case 300 : Return 3.88
                                            Case 400 : Return 4.13
                                            Case 600 : Return 4.13
                                            Case 900 : Return 4.57
                                            Case 1500 : Return 4.57
                                            Case 2500 : Return 5.19
                                        End Select
                                    Case 1.5
                                        Select Case _flangeProperties.PressureRating
                                            Case 150 : Return 3.94
                                            Case 300 : Return 4.19
                                            Case 400 : Return 4.5
                                            Case 600 : Return 4.5
                                            Case 900 : Return 5
                                            Case 1500 : Return 5
                                            Case 2500 : Return 6.13
                                        End Select
                                    Case 2
                                        Select Case _flangeProperties.PressureRating
                                            Case 150 : Return 4.12
                                            Case 300 : Return 4.37
                                            Case 400 : Return 4.75
                                            Case 600 : Return 4.75
                                            Case 900 : Return 5.87
                                            Case 1500 : Return 5.87
                                            Case 2500 : Return 6.87
                                        End Select
                                    Case 3
                                        Select Case _flangeProperties.PressureRating
                                            Case 150 : Return 4.62
                                            Case 300 : Return 4.99
                                            Case 400 : Return 5.37
                                            Case 600 : Return 5.37
                                            Case 900 : Return 6.12
                                            Case 1500 : Return 6.74
                                            Case 2500 : Return 8.74
                                        End Select
                                End Select

                            Case ConnectionRatings._6000
                                Select Case _flangeProperties.Size
                                    Case 1
                                        Select Case _flangeProperties.PressureRating
                                            Case 150 : Return 3.87
                                            Case 300 : Return 4.13
                                            Case 400 : Return 4.38
                                            Case 600 : Return 4.38
                                            Case 900 : Return 4.82
                                            Case 1500 : Return 4.82
                                            Case 2500 : Return 5.44
                                        End Select
                                    Case 1.5
                                        Select Case _flangeProperties.PressureRating
                                            Case 150 : Return 4.25
                                            Case 300 : Return 4.5
                                            Case 400 : Return 4.81
                                            Case 600 : Return 4.81
                                            Case 900 : Return 5.31
                                            Case 1500 : Return 5.31
                                            Case 2500 : Return 6.44
                                        End Select
                                    Case 2
                                        Select Case _flangeProperties.PressureRating
                                            Case 150 : Return 4.62
                                            Case 300 : Return 4.87
                                            Case 400 : Return 5.25
                                            Case 600 : Return 5.25
                                            Case 900 : Return 6.37
                                            Case 1500 : Return 6.37
                                            Case 2500 : Return 7.37
                                        End Select
                                    ' SocketWeld with _6000 has no size 3 entry, so it returns 0
                                    ' explicitly here, the same value the fall-through gives.
                                    Case 3
                                        Return 0
                                End Select
                        End Select
                End Select
                ' Reached for rating Other, for any size or pressure rating not listed, and for a
                ' connection type outside the two enum members. A caller therefore sees 0 both for
                ' a missing entry and for no table at all.
                Return 0
            End Get
        End Property

        Private _includeConnection As Boolean
        Public Property IncludeConnection As Boolean
            Get
                Return _includeConnection
            End Get
            Set(value As Boolean)
                _includeConnection = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to ButtWeld, the enum's zero member, on a new instance.
        ''' </summary>
        Private _connectionType As ConnectionTypes
        Public Property ConnectionType As ConnectionTypes
            Get
                Return _connectionType
            End Get
            Set(value As ConnectionTypes)
                _connectionType = value
            End Set
        End Property
        ''' <summary>
        ''' Display text comes from running the enum member name through
        ''' TextUtil.GetParsedOnTitleCase, so renaming a member changes what users see.
        ''' </summary>
        Public Shared Function GetConnectionTypeString(connectionType As ConnectionTypes) As String
            Return TextUtil.GetParsedOnTitleCase(connectionType.ToString)
        End Function
        ''' <summary>
        ''' Lists every ConnectionTypes member in declaration order. Id holds the member name as
        ''' text, e.g. "ButtWeld", which is the same text ObjectGraph writes under
        ''' "Connection_Type".
        ''' </summary>
        Public Shared Function GetConnectionTypeList() As List(Of GenericObject)
            Dim objectsList As New List(Of GenericObject)
            For Each connType As ConnectionTypes In [Enum].GetValues(GetType(ConnectionTypes))
                objectsList.Add(New GenericObject With {.Id = connType.ToString, .Name = GetConnectionTypeString(connType)})
            Next
            Return objectsList
        End Function

        ''' <summary>
        ''' Defaults to Other, the enum's zero member, so a new instance gets 0 from each lookup
        ''' keyed on the rating until a rating is set.
        ''' </summary>
        Private _connectionRating As ConnectionRatings
        Public Property ConnectionRating As ConnectionRatings
            Get
                Return _connectionRating
            End Get
            Set(value As ConnectionRatings)
                _connectionRating = value
            End Set
        End Property
        ''' <summary>
        ''' For ButtWeld the two ratings map to fixed schedule labels and unitStandard is not used.
        ''' For SocketWeld, the number after the underscore in the member name (3000 from "_3000")
        ''' is converted with CDbl and formatted by EngineeringUtil.GetPressureString for the given
        ''' unit standard. Rating Other, or any type and rating pair with no branch, returns the
        ''' text "Other".
        ''' </summary>
        Public Shared Function GetConnectionRatingString(unitStandard As EngineeringUtil.UnitStandards, connectionType As ConnectionTypes, connectionRating As ConnectionRatings) As String
            ' Keeps Other out of the SocketWeld branch, whose CDbl conversion needs a number after
            ' the underscore in the member name.
            If connectionRating <> ConnectionRatings.Other Then
                Select Case connectionType
                    Case ConnectionTypes.ButtWeld
                        Select Case connectionRating
                            Case ConnectionRatings._3000
                                Return "Schedule 80 (XS)"
                            Case ConnectionRatings._6000
                                Return "Schedule 160"
                        End Select
                    Case ConnectionTypes.SocketWeld
                        Return EngineeringUtil.GetPressureString(unitStandard, CDbl(TextUtil.RightFrom(connectionRating.ToString, "_")))
                End Select
            End If
            ' Also the result for a ButtWeld rating that is neither _3000 nor _6000, because that
            ' inner Select has no Case Else.
            Return ConnectionRatings.Other.ToString
        End Function
        ''' <summary>
        ''' Returns one entry per ConnectionRatings member, Other included, in declaration order.
        ''' The Name depends on connectionType, so the same Id, e.g. "_3000", is labelled "Schedule
        ''' 80 (XS)" for ButtWeld but a pressure string for SocketWeld.
        ''' </summary>
        Public Shared Function GetConnectionRatingList(unitStandard As EngineeringUtil.UnitStandards, connectionType As ConnectionTypes) As List(Of GenericObject)
            Dim objectsList As New List(Of GenericObject)
            For Each connRating As ConnectionRatings In [Enum].GetValues(GetType(ConnectionRatings))
                ' Id is the member name, matching the text ObjectGraph writes under
                ' "Connection_Rating".
                objectsList.Add(New GenericObject With {.Id = connRating.ToString, .Name = GetConnectionRatingString(unitStandard, connectionType, connRating)})
            Next
            Return objectsList
        End Function

        Public Shared Function GetConnectionRatingCatalogSymbol(swiftWell As SwiftWellProperties) As String
            Dim catalogSymb As String = String.Empty
            Return catalogSymb
        End Function

        ''' <summary>
        ''' Keyed by shank style, then flange size, then connection rating. Straight is the only
        ''' style with a _6000 entry for size 1 (0.5), and no style has a _6000 entry for size 3, so
        ''' those combinations give 0. Elsewhere the three styles share the same values, e.g. size 2
        ''' with _3000 gives 1.625 for each.
        ''' </summary>
        Public ReadOnly Property ThreadSize As Double
            Get
                Select Case _shankStyle
                    Case Thermowell.ShankStyles._Step
                        Select Case _flangeProperties.Size
                            Case 1
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 0.625
                                End Select
                            Case 1.5
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1.1875
                                    Case ConnectionRatings._6000 : Return 1
                                End Select
                            Case 2
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1.625
                                    Case ConnectionRatings._6000 : Return 1.3125
                                End Select
                            Case 3
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 2.5
                                End Select
                        End Select

                    Case Thermowell.ShankStyles.Straight
                        Select Case _flangeProperties.Size
                            Case 1
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 0.625
                                    Case ConnectionRatings._6000 : Return 0.5
                                End Select
                            Case 1.5
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1.1875
                                    Case ConnectionRatings._6000 : Return 1
                                End Select
                            Case 2
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1.625
                                    Case ConnectionRatings._6000 : Return 1.3125
                                End Select
                            Case 3
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 2.5
                                End Select
                        End Select

                    Case Thermowell.ShankStyles.Tapered
                        Select Case _flangeProperties.Size
                            Case 1
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 0.625
                                End Select
                            Case 1.5
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1.1875
                                    Case ConnectionRatings._6000 : Return 1
                                End Select
                            Case 2
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1.625
                                    Case ConnectionRatings._6000 : Return 1.3125
                                End Select
                            Case 3
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 2.5
                                End Select
                        End Select
                End Select
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Maps each value ThreadSize can return to a second fixed value. The seven cases are
        ''' exactly the nonzero ThreadSize results, e.g. 1.3125 (size 2 with _6000) gives 1.2116.
        ''' </summary>
        Public ReadOnly Property ThreadRootDiameter As Double
            Get
                ' Exact Double matching works here because ThreadSize returns the same literals
                ' listed below. A ThreadSize of 0 matches nothing and yields 0.
                Select Case ThreadSize
                    Case 0.5 : Return 0.4392
                    Case 0.625 : Return 0.5575
                    Case 1 : Return 0.899
                    Case 1.1875 : Return 1.0866
                    Case 1.3125 : Return 1.2116
                    Case 1.625 : Return 1.524
                    Case 2.5 : Return 2.3989
                End Select
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Uses the same keys and the same gaps as ThreadSize, so it is 0 exactly where ThreadSize
        ''' is 0. Each entry is below the matching ThreadSize, e.g. size 1.5 with _3000 gives 1
        ''' against 1.1875.
        ''' </summary>
        Public ReadOnly Property RootDiameter As Double
            Get
                Select Case _shankStyle
                    Case Thermowell.ShankStyles._Step
                        Select Case _flangeProperties.Size
                            Case 1
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 0.5
                                End Select
                            Case 1.5
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1
                                    Case ConnectionRatings._6000 : Return 0.8125
                                End Select
                            Case 2
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1.4375
                                    Case ConnectionRatings._6000 : Return 1.125
                                End Select
                            Case 3
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 2.3125
                                End Select
                        End Select

                    Case Thermowell.ShankStyles.Straight
                        Select Case _flangeProperties.Size
                            Case 1
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 0.5
                                    Case ConnectionRatings._6000 : Return 0.375
                                End Select
                            Case 1.5
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1
                                    Case ConnectionRatings._6000 : Return 0.8125
                                End Select
                            Case 2
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1.4375
                                    Case ConnectionRatings._6000 : Return 1.125
                                End Select
                            Case 3
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 2.3125
                                End Select
                        End Select

                    Case Thermowell.ShankStyles.Tapered
                        Select Case _flangeProperties.Size
                            Case 1
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 0.5
                                End Select
                            Case 1.5
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1
                                    Case ConnectionRatings._6000 : Return 0.8125
                                End Select
                            Case 2
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1.4375
                                    Case ConnectionRatings._6000 : Return 1.125
                                End Select
                            Case 3
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 2.3125
                                End Select
                        End Select
                End Select
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Uses the same keys and gaps as RootDiameter. Each entry sits slightly above its
        ''' RootDiameter counterpart, e.g. Straight size 2 with _6000 gives 1.1804 against 1.125.
        ''' </summary>
        Public ReadOnly Property MaxRootDiameter As Double
            Get
                Select Case _shankStyle
                    Case Thermowell.ShankStyles._Step
                        Select Case _flangeProperties.Size
                            Case 1
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 0.52625
                                End Select
                            Case 1.5
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1.0554
                                    Case ConnectionRatings._6000 : Return 0.8678
                                End Select
                            Case 2
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1.4928
                                    Case ConnectionRatings._6000 : Return 1.1804
                                End Select
                            Case 3
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 2.3677
                                End Select
                        End Select

                    Case Thermowell.ShankStyles.Straight
                        Select Case _flangeProperties.Size
                            Case 1
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 0.5263
                                    Case ConnectionRatings._6000 : Return 0.408
                                End Select
                            Case 1.5
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1.0554
                                    Case ConnectionRatings._6000 : Return 0.8678
                                End Select
                            Case 2
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1.4928
                                    Case ConnectionRatings._6000 : Return 1.1804
                                End Select
                            Case 3
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 2.3677
                                End Select
                        End Select

                    Case Thermowell.ShankStyles.Tapered
                        Select Case _flangeProperties.Size
                            Case 1
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 0.5263
                                End Select
                            Case 1.5
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1.0554
                                    Case ConnectionRatings._6000 : Return 0.8678
                                End Select
                            Case 2
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 1.4928
                                    Case ConnectionRatings._6000 : Return 1.1804
                                End Select
                            Case 3
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 2.3677
                                End Select
                        End Select
                End Select
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Only Tapered has its own table here, and it has the same gaps as RootDiameter. For
        ''' example, Tapered size 2 gives 0.875 with _3000 but 0.625 with _6000. Any style without a
        ''' branch returns 0.
        ''' </summary>
        Public ReadOnly Property TipDiameter As Double
            Get
                Select Case _shankStyle
                    ' A constant for every size and rating, including combinations where
                    ' RootDiameter and ThreadSize are 0.
                    Case Thermowell.ShankStyles._Step : Return 0.5

                    ' Delegates to RootDiameter, so a Straight tip always equals its root diameter
                    ' and is 0 wherever RootDiameter is.
                    Case Thermowell.ShankStyles.Straight : Return RootDiameter

                    Case Thermowell.ShankStyles.Tapered
                        Select Case _flangeProperties.Size
                            Case 1
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 0.475
                                End Select
                            Case 1.5
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 0.625
                                    Case ConnectionRatings._6000 : Return 0.625
                                End Select
                            Case 2
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 0.875
                                    Case ConnectionRatings._6000 : Return 0.625
                                End Select
                            Case 3
                                Select Case _connectionRating
                                    Case ConnectionRatings._3000 : Return 0.875
                                End Select
                        End Select
                End Select
                Return 0
            End Get
        End Property

#End Region 'Standard Properties

        ''' <summary>
        ''' Member names are what ObjectGraph writes and what FillFromObjectGraph parses back, so
        ''' renaming one changes the stored text. ButtWeld is first and therefore the zero default.
        ''' </summary>
        Public Enum ConnectionTypes
            ButtWeld
            SocketWeld
        End Enum
        ''' <summary>
        ''' The names start with an underscore and are bracketed because an identifier cannot begin
        ''' with a digit. GetConnectionRatingString reads the digits back out of the name, so the
        ''' names carry data. Other is the zero member and therefore the default.
        ''' </summary>
        Public Enum ConnectionRatings
            Other
            [_3000]
            [_6000]
        End Enum


        Public Sub New()

        End Sub


#Region "Object Overrides"

        Default Public Overrides ReadOnly Property Description(displaySettings As DisplaySettings) As String
            Get
                Dim descriptionParts As New List(Of String)
                Dim descriptionText As String = TextUtil.JoinFromListOfString(descriptionParts, ", ")
                Return descriptionText
            End Get
        End Property

        ''' <summary>
        ''' Delegates to the prefixed overload with an empty prefix, so every key is written
        ''' unprefixed.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectGraph As JObject
            Get
                Return ObjectGraph(String.Empty)
            End Get
        End Property
        ''' <summary>
        ''' Starts from the base class graph, drops the identity and display keys it holds, then
        ''' adds this object's state. JObject.Remove leaves the graph unchanged for a key the base
        ''' did not add. Nested Pipe and FlangeProperties graphs are built with the same keyPrefix
        ''' and stored as child JObjects. Enum values are stored by member name.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As JObject
            Get
                Dim obj As JObject
                obj = MyBase.ObjectGraph(keyPrefix)
                obj.Remove(keyPrefix & NameOf(Id))
                obj.Remove(keyPrefix & "TypeClass")
                obj.Remove(keyPrefix & NameOf(Name))
                obj.Remove(keyPrefix & NameOf(UserId))
                obj.Remove(keyPrefix & NameOf(DisplaySettings))
                ' Three keys below use underscored literals rather than NameOf ("Nozzle_Height",
                ' "Connection_Type", "Connection_Rating"), and FillFromObjectGraph must read the
                ' same spellings.
                obj(keyPrefix & NameOf(ShankStyle)) = ShankStyle.ToString
                obj(keyPrefix & NameOf(ProcessPipe)) = ProcessPipe.ObjectGraph(keyPrefix)
                ' Keyed by the runtime type name of Flange, not a fixed string.
                ' FillFromObjectGraph looks up the type name of the instance it holds at that
                ' time, so both must be the same type for the key to be found.
                obj(keyPrefix & Flange.GetType.Name) = Flange.ObjectGraph(keyPrefix)
                obj(keyPrefix & NameOf(IncludeNozzle)) = IncludeNozzle
                obj(keyPrefix & "Nozzle_Height") = NozzleHeight
                obj(keyPrefix & NameOf(IncludeConnection)) = IncludeConnection
                obj(keyPrefix & "Connection_Type") = ConnectionType.ToString
                obj(keyPrefix & "Connection_Rating") = ConnectionRating.ToString
                Return obj
            End Get
        End Property
        ''' <summary>
        ''' Uses an empty prefix, matching the parameterless ObjectGraph.
        ''' </summary>
        Public Overloads Overrides Sub FillFromObjectGraph(jObj As JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub
        ''' <summary>
        ''' Reads each key ObjectGraph writes and assigns it through the public setters, passing
        ''' fallback values to the parse helpers: ShankStyles.Unknown, False, 0, ButtWeld and Other.
        ''' The base class reads its own fields first.
        ''' </summary>
        Public Overloads Overrides Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)

            ShankStyle = CType(Helper.ParseEnum(GetType(Thermowell.ShankStyles),
                                                AppHelper.ParseJSONObjectValue(jObj, keyPrefix & NameOf(ShankStyle)),
                                                Thermowell.ShankStyles.Unknown), Thermowell.ShankStyles)
            ' Pipe and flange are filled in place on the existing instances, so these fields must
            ' not be Nothing here. Their stored value is read as JSON text and turned back into a
            ' JObject with JsonConvert before being passed on with the same prefix.
            ProcessPipe.FillFromObjectGraph(CType(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & NameOf(ProcessPipe), Nothing)), JObject), keyPrefix)
            ' The key is built from the current _flangeProperties type name, mirroring the key
            ' ObjectGraph writes from Flange.GetType.
            Flange.FillFromObjectGraph(CType(JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _flangeProperties.GetType.Name, Nothing)), JObject), keyPrefix)

            IncludeNozzle = TextUtil.ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & NameOf(IncludeNozzle), False))
            ' Reads "Nozzle_Height", the spelling ObjectGraph writes; the NameOf form of the
            ' property name would not match it.
            NozzleHeight = TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Nozzle_Height", 0))

            IncludeConnection = TextUtil.ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & NameOf(IncludeConnection), False))
            ' Missing or unmatched text falls back to ButtWeld, the same value a new instance
            ' starts with.
            ConnectionType = CType(Helper.ParseEnum(GetType(ConnectionTypes),
                                                    AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Connection_Type"),
                                                    ConnectionTypes.ButtWeld), ConnectionTypes)
            ' Falls back to Other, which makes each rating-keyed lookup return 0 until a real
            ' rating is set.
            ConnectionRating = CType(Helper.ParseEnum(GetType(ConnectionRatings),
                                                    AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Connection_Rating"),
                                                    ConnectionRatings.Other), ConnectionRatings)
        End Sub

#End Region 'Object Overrides/Properties

    End Class 'SwiftWellProperties

End Namespace 'LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Thermowells
