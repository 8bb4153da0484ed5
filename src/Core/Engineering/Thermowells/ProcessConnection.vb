' Describes how a thermowell joins the process: a connection type, a nominal size and, for
' threaded types, a thread family. From these it works out outer diameters, thread root diameters,
' labelled standard sizes and catalog text. The pipe and thread lookup tables are built in the
' constructor. The thread tables are rebuilt whenever ThreadType is set, so lookups follow the
' current family. StandardSizes is computed anew from Type and ThreadType on each read and feeds
' both SizeString and DefaultStandardSize, while GetMyOuterDiameter and GetMyThreadRootDiameter
' apply the stored Size to the shared lookups GetOuterDiameter and GetThreadRootDiameter.
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities

Namespace Core.Engineering.Thermowells

    Public Class ProcessConnection
#Region "Enums..."
        ''' <summary>
        ''' Unknown is 0, so it is what an unassigned field holds and what the parameterless
        ''' constructor passes on.
        ''' </summary>
        Public Enum ProcessConnectionTypes As Integer
            Unknown = 0
            Flanged = 1
            Threaded = 2
            Socket_Weld = 3
            Weld_In = 4
            Sanitary_Capped = 5
            Sanitary_Weld_In = 6
            SwiftWell = 7
        End Enum
#End Region

#Region "Members..."
        Dim _type As ProcessConnectionTypes
        ''' <summary>in specified unit standard</summary>
        Dim _size As Double
        ''' <summary>
        ''' Keyed by nominal pipe size, valued by the outer diameter GetOuterDiameter returns for
        ''' every non-threaded type; filled by InitializePipeSizes during construction.
        ''' </summary>
        Dim _pipeSizes As Dictionary(Of Double, Double)
        ''' <summary>
        ''' Keyed by nominal size, or for MT by coded keys such as 1.51, valued by the tapped-hole
        ''' diameter used as the outer diameter of threaded connections; replaced by a fresh
        ''' dictionary on every ThreadType change.
        ''' </summary>
        Dim _threadSizes As Dictionary(Of Double, Double)
        ''' <summary>
        ''' Uses the same keys as _threadSizes for NPT and SAE; nothing is added for MT, so
        ''' GetThreadRootDiameter yields 0 for MT sizes.
        ''' </summary>
        Dim _threadRootDiameters As Dictionary(Of Double, Double)
        Dim _threadType As ThreadProperties.ThreadTypes
        Dim _displayUnitStandard As EngineeringUtil.UnitStandards
#End Region

#Region "Properties..."
        Public Property DisplayUnitStandard As EngineeringUtil.UnitStandards
            Get
                Return _displayUnitStandard
            End Get
            Set(value As EngineeringUtil.UnitStandards)
                _displayUnitStandard = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Process Connection Type
        ''' </summary>
        ''' <remarks>The default is ProcessConnectionTypes.Unknown</remarks>
        Public Property Type As ProcessConnectionTypes
            Get
                Return _type
            End Get
            Set
                _type = Value
            End Set
        End Property

        ''' <summary>
        ''' True for Sanitary_Capped and Sanitary_Weld_In only; SwiftWell and all other types count
        ''' as not sanitary.
        ''' </summary>
        Public ReadOnly Property IsSanitary As Boolean
            Get
                Return _type = ProcessConnectionTypes.Sanitary_Capped Or _
                        _type = ProcessConnectionTypes.Sanitary_Weld_In
            End Get
        End Property

        Public Property Size As Double
            Get
                Return _size
            End Get
            Set(ByVal value As Double)
                _size = value
            End Set
        End Property

        ''' <summary>
        ''' Default indexed property whose argument is the text to return when no size is set. A
        ''' size equal to a StandardSizes value returns that entry's label, e.g. Socket_Weld with
        ''' Size 0.75 gives the label carrying its 1.05 outer diameter and ' (Std)'. Any other
        ''' positive size is formatted in DisplayUnitStandard, and zero or a negative size returns
        ''' the argument.
        ''' </summary>
        Default Public ReadOnly Property SizeString(ByVal unknown As String) As String
            Get
                ' StandardSizes builds a new dictionary on every read, so it is built twice here;
                ' the loop returns the first label whose value equals the size exactly.
                If StandardSizes.ContainsValue(_size) Then
                    For Each sized As KeyValuePair(Of String, Double) In StandardSizes
                        If sized.Value = _size Then
                            Return sized.Key
                        End If
                    Next
                End If

                If _size > 0 Then
                    Return EngineeringUtil.GetDimensionString(DisplayUnitStandard, _size)
                Else
                    Return unknown
                End If
            End Get
        End Property


        Public Property ThreadType As ThreadProperties.ThreadTypes
            Get
                Return _threadType
            End Get
            Set
                _threadType = Value
                ' The thread tables depend on the thread family, so both are discarded and rebuilt
                ' here for later lookups to use the new family's values.
                InitializeThreadSizes()
            End Set
        End Property

        ''standard dimensions
        Public ReadOnly Property StandardSizes() As Dictionary(Of String, Double)
            Get
                ' Builds a new label-to-size dictionary from Type and, for Threaded, ThreadType;
                ' labels use the English standard whatever DisplayUnitStandard holds. Flanged,
                ' Sanitary_Capped, SwiftWell and Unknown have no case and yield an empty
                ' dictionary. Labels must stay unique because Add throws on a duplicate key.
                Dim unitStandard = EngineeringUtil.UnitStandards.English
                Const STD_STRING As String = " (Std)"
                Dim doubleList As New List(Of Double)
                Dim stdSize As Double = 0
                Dim sizes As New Dictionary(Of String, Double)
                Select Case _type
                    Case ProcessConnectionTypes.Socket_Weld
                        ' Socket-weld labels show the nominal size and, in brackets, the outer
                        ' diameter from GetOuterDiameter; e.g. 0.75 finds 1.05 in _pipeSizes.
                        sizes.Add(EngineeringUtil.GetDimensionString(unitStandard, 0.75) & " [" & EngineeringUtil.GetDimensionString(unitStandard, GetOuterDiameter(0.75)) & " Ø]" & STD_STRING, 0.75)
                        sizes.Add(EngineeringUtil.GetDimensionString(unitStandard, 1) & " [" & EngineeringUtil.GetDimensionString(unitStandard, GetOuterDiameter(1)) & " Ø]", 1)
                        sizes.Add(EngineeringUtil.GetDimensionString(unitStandard, 1.25) & " [" & EngineeringUtil.GetDimensionString(unitStandard, GetOuterDiameter(1.25)) & " Ø]", 1.25)
                        sizes.Add(EngineeringUtil.GetDimensionString(unitStandard, 1.5) & " [" & EngineeringUtil.GetDimensionString(unitStandard, GetOuterDiameter(1.5)) & " Ø]", 1.5)
                        sizes.Add(EngineeringUtil.GetDimensionString(unitStandard, 2) & " [" & EngineeringUtil.GetDimensionString(unitStandard, GetOuterDiameter(2)) & " Ø]", 2)
                    Case ProcessConnection.ProcessConnectionTypes.Threaded
                        ' Threaded sizes depend on ThreadType; a family other than NPT, SAE or MT
                        ' adds nothing.
                        If ThreadType = ThreadProperties.ThreadTypes.NPT Then
                            sizes.Add(EngineeringUtil.GetDimensionString(unitStandard, 0.5) & " NPT", 0.5)
                            sizes.Add(EngineeringUtil.GetDimensionString(unitStandard, 0.75) & " NPT" & STD_STRING, 0.75)
                            sizes.Add(EngineeringUtil.GetDimensionString(unitStandard, 1) & " NPT", 1)
                            sizes.Add(EngineeringUtil.GetDimensionString(unitStandard, 1.25) & " NPT", 1.25)
                            sizes.Add(EngineeringUtil.GetDimensionString(unitStandard, 1.5) & " NPT", 1.5)
                            sizes.Add(EngineeringUtil.GetDimensionString(unitStandard, 2) & " NPT", 2)
                            sizes.Add(EngineeringUtil.GetDimensionString(unitStandard, 2.5) & " NPT", 2.5)
                        ElseIf ThreadType = ThreadProperties.ThreadTypes.SAE Then
                            sizes.Add("SAE " & EngineeringUtil.GetDimensionString(unitStandard, 7 / 8) & "-14", 7 / 8)
                        ElseIf ThreadType = ThreadProperties.ThreadTypes.MT Then 'MT Series
                            sizes.Add(EngineeringUtil.GetDimensionString(unitStandard, 1.5) & " 12 UNF", 1.5)
                            ' The keys 1.51 and 1.52 are labelled as 1.5 but stay distinct so
                            ' three 1.5 variants can coexist, and they match the _threadSizes keys
                            ' so GetOuterDiameter finds 1.25 and 1.2 for them.
                            sizes.Add(EngineeringUtil.GetDimensionString(unitStandard, 1.5) & " UN-8-2A", 1.51)
                            sizes.Add(EngineeringUtil.GetDimensionString(unitStandard, 1.5) & " UN-6-2A", 1.52)
                            sizes.Add(EngineeringUtil.GetDimensionString(unitStandard, 1.6875) & " UN-8-2A", 1.6875)
                            sizes.Add(EngineeringUtil.GetDimensionString(unitStandard, 1.75) & " UN-8-2A" & STD_STRING & " ", 1.75)
                        End If
                    ' Weld-in types only collect sizes and the standard size here; their labels
                    ' are built after the Select.
                    Case ProcessConnectionTypes.Weld_In
                        doubleList.Add(0.75)
                        doubleList.Add(1)
                        doubleList.Add(1.25)
                        doubleList.Add(1.5)
                        stdSize = 1.5
                    Case ProcessConnectionTypes.Sanitary_Weld_In
                        doubleList.Add(0.75)
                        doubleList.Add(1)
                        doubleList.Add(1.25)
                        doubleList.Add(1.375)
                        stdSize = 1.375
                End Select

                ' Each collected size becomes a label: a fraction with an inch mark in English, or
                ' millimetres to two decimals in Metric (numeric / 12 feet converted to metres,
                ' times 1000). ' (Std)' is appended when the size equals stdSize, e.g. 1.5 for
                ' Weld_In.
                If doubleList.Count > 0 Then
                    For Each numeric As Double In doubleList
                        If unitStandard = EngineeringUtil.UnitStandards.Metric Then
                            Dim mm As Double = EngineeringUtil.ConvertLength(numeric / 12, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
                            sizes.Add(Math.Round(mm * 1000, 3).ToString("0.00") & "mm" & If(numeric = stdSize, STD_STRING, ""), numeric)
                        Else
                            sizes.Add(EngineeringUtil.FormatAsFraction(numeric) & """" & If(numeric = stdSize, STD_STRING, ""), numeric)
                        End If
                    Next
                End If

                Return sizes
            End Get
        End Property

        ''' <summary>Gets the default Standard Size in the Unit Standard</summary>
        Public ReadOnly Property DefaultStandardSize As Double
            Get
                ' Returns the value of the first label containing 'Std': 0.75 for Socket_Weld or
                ' NPT, 1.75 for MT, 1.5 for Weld_In and 1.375 for Sanitary_Weld_In. SAE and types
                ' with no sizes have no such label and give 0.
                For Each stdSize As KeyValuePair(Of String, Double) In StandardSizes
                    If stdSize.Key.Contains("Std") Then
                        Return stdSize.Value
                    End If
                Next
                Return 0
            End Get
        End Property

        Public ReadOnly Property PipeSizes As Dictionary(Of Double, Double)
            Get
                Return _pipeSizes
            End Get
        End Property

        Public ReadOnly Property ThreadSizes() As Dictionary(Of Double, Double)
            Get
                Return _threadSizes 'thread sizes will never get mm treatment
            End Get
        End Property

        Public ReadOnly Property ThreadRootDiameters() As Dictionary(Of Double, Double)
            Get
                Return _threadRootDiameters
            End Get
        End Property
#End Region

#Region "Constructors..."
        Public Sub New()
            ' Chains to the typed constructor so both paths build the lookup tables.
            Me.New(ProcessConnectionTypes.Unknown)
        End Sub

        Public Sub New(type As ProcessConnectionTypes)
            MyBase.New()
            _type = type
            ' The tables must exist before GetOuterDiameter or GetThreadRootDiameter runs, since
            ' both index them directly; the thread tables are built for whatever _threadType holds
            ' at this point.
            InitializePipeSizes()
            InitializeThreadSizes()
            _displayUnitStandard = EngineeringUtil.UnitStandards.English
        End Sub
#End Region

#Region "Private Functions..."
        Private Sub InitializePipeSizes()
            _pipeSizes = New Dictionary(Of Double, Double)
            _pipeSizes.Add(1 / 2, 0.84)
            _pipeSizes.Add(3 / 4, 1.05)
            _pipeSizes.Add(1, 1.315)
            _pipeSizes.Add(1.25, 1.66)
            _pipeSizes.Add(1.5, 1.9)
            _pipeSizes.Add(2, 2.375)
        End Sub

        Private Sub InitializeThreadSizes()
            ' key = Pipe NPS, value = TappedHoleDia
            _threadSizes = New Dictionary(Of Double, Double)
            _threadRootDiameters = New Dictionary(Of Double, Double)

            ' Only NPT, SAE and MT fill the tables; for any other family both stay empty and
            ' lookups fall back to their defaults.
            If _threadType = ThreadProperties.ThreadTypes.NPT Then
                _threadSizes.Add(1 / 2, 0.68)
                _threadRootDiameters.Add(1 / 2, 0.7013)

                _threadSizes.Add(3 / 4, 0.875)
                _threadRootDiameters.Add(3 / 4, 0.9105)

                _threadSizes.Add(1, 1.1)
                _threadRootDiameters.Add(1, 1.1441)

                _threadSizes.Add(1.25, 1.44)
                _threadRootDiameters.Add(1.25, 1.4876)

                _threadSizes.Add(1.5, 1.68)
                _threadRootDiameters.Add(1.5, 1.7265)

                _threadSizes.Add(2, 2.1683)
                _threadRootDiameters.Add(2, 2.1995)

                _threadSizes.Add(2.5, 2.4)
                _threadRootDiameters.Add(2.5, 2.6195)

            ElseIf _threadType = ThreadProperties.ThreadTypes.SAE Then
                _threadSizes.Add(7 / 8, 0.75)
                _threadRootDiameters.Add(7 / 8, 0.79)
            ElseIf _threadType = ThreadProperties.ThreadTypes.MT Then
                ' No MT entry gets a root diameter, so GetThreadRootDiameter returns 0 for every
                ' MT size.
                _threadSizes.Add(1.5, 1.25)  '12 UNF
                _threadSizes.Add(1.51, 1.25) 'UN-8-2A  '12 UNF
                _threadSizes.Add(1.52, 1.2)  'UN-6-2A  '16 UNF
                _threadSizes.Add(1.6875, 1.5)  '12 UNF
                _threadSizes.Add(1.75, 1.59)  '12 UNF
                'MT series TR = 1.21 X 1.5 - 12 UNF with UN-6-2A threads
            End If
        End Sub
#End Region

#Region "Public Functions..."
        'Determined in Proposal: IProposalAssembly.MyOuterDiameter
        Public Function GetMyOuterDiameter() As Double
            ' Flanged always reports 1.25 whatever the size. Socket_Weld and Threaded go through
            ' the tables, and every other type, Weld_In included, returns the stored size
            ' unchanged. E.g. Threaded NPT size 1 gives 1.1, while Weld_In size 1 gives 1.
            Select Case _type
                Case ProcessConnectionTypes.Flanged
                    Return 1.25
                Case ProcessConnectionTypes.Socket_Weld
                    Return GetOuterDiameter(_size)
                Case ProcessConnectionTypes.Threaded
                    Return GetOuterDiameter(_size)
                Case Else
                    Return _size
            End Select
        End Function

        Public Function GetOuterDiameter(ByVal pipeSize As Double) As Double
            ' Threaded sizes resolve through the current family's tapped-hole table and all other
            ' types through the pipe table. A size missing from the chosen table is returned as
            ' given, e.g. 0.6 returns 0.6.
            If Me.Type = ProcessConnectionTypes.Threaded Then
                If _threadSizes.ContainsKey(pipeSize) = True Then
                    Return _threadSizes(pipeSize)

                End If
            Else  'Socket_Weld, Weld_In, Sanitary_Capped, Sanitary_Weld_In
                If _pipeSizes.ContainsKey(pipeSize) = True Then
                    Return _pipeSizes(pipeSize)
                End If
            End If
            Return pipeSize
        End Function

        'Determined in Proposal: IProposalAssembly.MyThreadRootDiameter
        Public Function GetMyThreadRootDiameter() As Double
            ' Only Threaded connections have a root diameter; every other type reports 0.
            Select Case Me.Type
                Case ProcessConnectionTypes.Threaded
                    Return GetThreadRootDiameter(_size)
                Case Else
                    Return 0
            End Select
        End Function

        Public Function GetThreadRootDiameter(ByVal threadSize As Double) As Double
            ' 0 stands for no root diameter: a non-threaded type, an MT or unlisted family, or a
            ' size not in the table. E.g. NPT 1.5 gives 1.7265 and MT 1.5 gives 0.
            If Me.Type = ProcessConnectionTypes.Threaded Then
                If _threadRootDiameters.ContainsKey(threadSize) = True Then
                    Return _threadRootDiameters(threadSize)
                End If
            End If
            Return 0
        End Function

        Public Function GetIntConnectionSize() As Double
            ' For the two weld-in types the result steps with size: from 0.5 to just below 1 gives
            ' 1/8, 1 through 1.25 gives 1/4, and anything else, below 0.5 or above 1.25, gives
            ' 1/2. E.g. 0.75 gives 0.125 and 1.375 gives 0.5; every other type gets 1/2.
            If (Me.Type = ProcessConnectionTypes.Sanitary_Weld_In Or Me.Type = ProcessConnectionTypes.Weld_In) Then
                If _size >= 1 / 2 And _size < 1 Then
                    Return (1 / 8) 'V4-0R0-0000
                ElseIf _size >= 1 And _size <= 1.25 Then
                    Return (1 / 4) 'v41-0R0-0000
                Else
                    Return (1 / 2) 'V4-0R0-0000
                End If
            Else
                Return (1 / 2) 'V4-0R0-0000
            End If

        End Function

        Public Overloads Shared Function GetTypeString(type As ProcessConnectionTypes) As String
            ' Display names per type; Unknown and any unmatched value give an empty string.
            Select Case type
                Case ProcessConnectionTypes.Flanged
                    Return "Flanged"
                Case ProcessConnectionTypes.Socket_Weld
                    Return "Socket Weld"
                Case ProcessConnectionTypes.Threaded
                    Return "Threaded"
                Case ProcessConnectionTypes.Weld_In
                    Return "Weld-in"
                Case ProcessConnectionTypes.Sanitary_Capped
                    Return "Sanitary: Capped"
                Case ProcessConnectionTypes.Sanitary_Weld_In
                    Return "Sanitary: Weld-In"
                Case ProcessConnectionTypes.SwiftWell
                    Return "SwiftWell"
                Case Else
                    Return String.Empty
            End Select
        End Function

        Public Overloads Shared Function GetCatalogSymbol(type As ProcessConnectionTypes) As String
            ' Only socket weld, threaded and weld-in types have a catalog letter; the rest return
            ' an empty string.
            Select Case type
                Case ProcessConnectionTypes.Socket_Weld
                    Return "S" 'in picture
                Case ProcessConnectionTypes.Threaded
                    Return "T"
                Case ProcessConnectionTypes.Weld_In
                    Return "W"
                Case Else
                    Return String.Empty 'S=socket weld, T=Threaded, W=Weld-In
            End Select
        End Function

        Public Shared Function GetSizeCatalogSymbol(ByVal pipeSize As Double) As String
            ' Sizes match by exact Double equality, so callers must pass the same values the
            ' tables use. 1.25 maps to '5' and 1.5 to '4', while 2 or any unlisted size gives 'X'.
            Select Case pipeSize
                Case 1 / 2
                    Return "1"
                Case 3 / 4
                    Return "2"
                Case 1
                    Return "3"
                Case 1.25
                    Return "5"
                Case 1.5
                    Return "4"
                Case Else
                    Return "X"
            End Select
        End Function
#End Region

    End Class
End Namespace
