' Models a thermowell as an assembly item: it holds the well type, shank style, lengths and
' diameters, plus thread, flange, sanitary and SwiftWell sub-objects, and derives standard
' dimensions from nested lookup tables keyed on those values. Shared functions build the selection
' lists of allowed values and the catalog symbols. GetCatalogOptions picks which symbol builders
' run for each type, and a symbol containing "X" gets a text description of the non-standard
' values. ObjectGraph and FillFromObjectGraph write and read the same JSON keys. Several setters
' push values into the sub-objects, so the constructor creates those first.
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors
Imports LANDAVEL.Apps.Common.Core.Engineering.Template
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities

Namespace Core.Engineering.Assemblies.Thermowells
    ''' <summary>
    ''' Names with a leading underscore that are never declared as fields, such as _thermowellType,
    ''' _boreSize, _material, _tipThickness and _shankResponse, are the backing fields VB generates
    ''' for the auto-implemented properties of the same name, so reading them gives exactly the
    ''' property value without any getter logic.
    ''' </summary>
    <Serializable> _
    Public Class Thermowell
        Inherits AssemblyItem

        ''' <summary>
        ''' Backing store for ProcessConnectionSize; the property setter also copies each value into
        ''' the thread sub-object's Size.
        ''' </summary>
        Private _processConnectionSize As Double
        ''' <summary>
        ''' Backing store for ShankStyle; the setter mirrors every value into the SwiftWell
        ''' sub-object.
        ''' </summary>
        Private _shankStyle As ShankStyles
        Private _stemLength As Double
        ''' <summary>
        ''' Read back by UnsupportedLength only for Socket_Weld and SwiftWell wells; for every other
        ''' type the stem length is reported instead.
        ''' </summary>
        Private _unsupportedLength As Double
        ''' <summary>
        ''' The sub-objects below are created in the constructor, and setters and the
        ''' standard-dimension tables dereference them without null checks, so assigning Nothing
        ''' through Thread, Flange, Sanitary or SwiftWell would make those paths throw.
        ''' </summary>
        Private _threadProperties As ThreadProperties
        Private _flangeProperties As FlangeProperties
        Private _sanitaryProperties As SanitaryProperties
        Private _swiftWellProperties As SwiftWellProperties

#Region "Properties"
        ''' <summary>
        ''' The short form is the fixed word "Thermowell"; the long form is left to the base class.
        ''' </summary>
        Public Overrides ReadOnly Property TypeName(ByVal shortForm As Boolean) As String
            Get
                If shortForm Then
                    Return "Thermowell"
                Else
                    Return MyBase.TypeName(shortForm)
                End If
            End Get
        End Property

        ''' <summary>
        ''' A well whose type is still Unknown cannot be drawn; any chosen type can, even before its
        ''' dimensions are set.
        ''' </summary>
        Public Overrides ReadOnly Property CanBeDrawn As Boolean
            Get
                If ThermowellType = ThermowellTypes.Unknown Then Return False
                Return True
            End Get
        End Property
        ''' <summary>
        ''' Standard or Sanitary; it filters the type and shank lists, and ObjectGraph writes it
        ''' only when it is not Standard.
        ''' </summary>
        Public Property ConfigurationType As ConfigurationTypes
        Public Property ThermowellType As ThermowellTypes
        ''' <summary>
        ''' Walks every ThermowellTypes member in declaration order. A Standard configuration keeps
        ''' them all, with Unknown labelled "(Select)"; a Sanitary configuration keeps only the
        ''' three sanitary types, so Unknown drops out there. Each item's Id is the enum member
        ''' name.
        ''' </summary>
        Shared Function GetThermowellTypeList(ByVal wellConfigurationType As ConfigurationTypes) As List(Of Shenker.Library.GenericObject)
            Dim oTypeList As New List(Of Shenker.Library.GenericObject)
            For Each oType As ThermowellTypes In [Enum].GetValues(GetType(ThermowellTypes))
                'Adding only those that are valid for selected configuration
                If wellConfigurationType = ConfigurationTypes.Standard Or (wellConfigurationType = ConfigurationTypes.Sanitary And GetTypeIsSanitary(oType)) Then
                    Dim sName As String = GetTypeString(oType)
                    If oType = ThermowellTypes.Unknown Then sName = "(Select)"
                    oTypeList.Add(New Shenker.Library.GenericObject With {.Id = oType.ToString, .Name = sName})
                End If
            Next

            Return oTypeList
        End Function
        ''' <summary>
        ''' Display names per type; Unknown and any unlisted value fall through to an empty string,
        ''' which is why Description checks for Unknown before calling this.
        ''' </summary>
        Shared Function GetTypeString(ByVal type As ThermowellTypes) As String
            Select Case type
                Case ThermowellTypes.Flanged : Return "Flanged"
                Case ThermowellTypes.Socket_Weld : Return "Socket Weld"
                Case ThermowellTypes.Threaded : Return "Threaded"
                Case ThermowellTypes.LimitedSpace : Return "Limited Space"
                Case ThermowellTypes.CoalPulverizing : Return "Coal Pulverizing"
                Case ThermowellTypes.Weld_In : Return "Weld-in"
                Case ThermowellTypes.Sanitary_Capped : Return "Sanitary: Capped"
                Case ThermowellTypes.Sanitary_Weld_In : Return "Sanitary: Weld-In"
                Case ThermowellTypes.Sanitary_SlimWell : Return "Sanitary: Slim-Well"
                Case ThermowellTypes.SwiftWell : Return "SwiftWell"
            End Select
            Return String.Empty
        End Function
        ''' <summary>
        ''' LimitedSpace and CoalPulverizing wells connect by thread, so they report "Threaded"
        ''' instead of their own names; every other type uses its display name from GetTypeString.
        ''' </summary>
        Shared Function GetConnectionTypeString(ByVal type As ThermowellTypes) As String
            Select Case type
                Case ThermowellTypes.LimitedSpace, ThermowellTypes.CoalPulverizing : Return "Threaded"
                Case Else : Return GetTypeString(type)
            End Select
        End Function

        ''' <summary>
        ''' The instance flags here each forward the current type to a shared test, so the same
        ''' question can be answered from a type value alone, before any well exists.
        ''' </summary>
        Public ReadOnly Property HasThreads As Boolean
            Get
                Return GetTypeHasThreads(_thermowellType)
            End Get
        End Property
        ''' <summary>
        ''' Threads belong to Threaded and the two types that share its thread data, LimitedSpace
        ''' and CoalPulverizing; the same three types select the thread branches in the dimension
        ''' tables, the description and serialization.
        ''' </summary>
        Shared Function GetTypeHasThreads(ByVal thermowellType As ThermowellTypes) As Boolean
            Select Case thermowellType
                Case ThermowellTypes.Threaded, ThermowellTypes.LimitedSpace, ThermowellTypes.CoalPulverizing : Return True
            End Select
            Return False
        End Function
        Public ReadOnly Property HasFlange As Boolean
            Get
                Return GetTypeHasFlange(_thermowellType)
            End Get
        End Property
        ''' <summary>
        ''' SwiftWell counts as flanged along with Flanged; both read the flange size in the
        ''' standard root and tip diameter tables.
        ''' </summary>
        Shared Function GetTypeHasFlange(ByVal thermowellType As ThermowellTypes) As Boolean
            Select Case thermowellType
                Case ThermowellTypes.Flanged, ThermowellTypes.SwiftWell : Return True
            End Select
            Return False
        End Function

        Public ReadOnly Property IsSanitary As Boolean
            Get
                Return GetTypeIsSanitary(_thermowellType)
            End Get
        End Property
        ''' <summary>
        ''' Only the three Sanitary_ members return True; GetThermowellTypeList and
        ''' GetShankStyleList use this test to enforce the Sanitary configuration.
        ''' </summary>
        Shared Function GetTypeIsSanitary(ByVal thermowellType As ThermowellTypes) As Boolean
            Select Case thermowellType
                Case ThermowellTypes.Sanitary_Capped, ThermowellTypes.Sanitary_Weld_In, ThermowellTypes.Sanitary_SlimWell : Return True
            End Select
            Return False
        End Function

        Public ReadOnly Property IsTypical As Boolean
            Get
                Return GetTypeIsTypical(_thermowellType)
            End Get
        End Property
        ''' <summary>
        ''' Every type except LimitedSpace and CoalPulverizing is typical, Unknown included.
        ''' </summary>
        Shared Function GetTypeIsTypical(ByVal thermowellType As ThermowellTypes) As Boolean
            Select Case thermowellType
                Case ThermowellTypes.LimitedSpace, ThermowellTypes.CoalPulverizing : Return False
                Case Else : Return True
            End Select
        End Function

        ''' <summary>
        ''' Thread types offered for the process connection, in the fixed order NPT, SAE, MT;
        ''' shortName picks the short or long label from ThreadProperties, and Id is the enum name.
        ''' </summary>
        Shared Function GetThreadTypeList(ByVal shortName As Boolean) As List(Of Shenker.Library.GenericObject)
            Dim oList As New List(Of Shenker.Library.GenericObject)
            Dim oTypeList As New List(Of ThreadProperties.ThreadTypes)
            oTypeList.Add(ThreadProperties.ThreadTypes.NPT)
            oTypeList.Add(ThreadProperties.ThreadTypes.SAE)
            oTypeList.Add(ThreadProperties.ThreadTypes.MT)
            For Each oType As ThreadProperties.ThreadTypes In oTypeList
                oList.Add(New Shenker.Library.GenericObject With {.Id = oType.ToString, .Name = ThreadProperties.GetThreadTypeString(oType, shortName)})
            Next
            Return oList
        End Function

#Region "Catalog"
        ''' <summary>
        ''' Default "5" covers Threaded, Socket_Weld, Weld_In, SwiftWell and Unknown; the remaining
        ''' types add a suffix, so a Flanged well gives "5T" and a CoalPulverizing well "5V".
        ''' </summary>
        Shared Function GetTypeCatalogSymbol(ByVal well As Thermowell) As String
            Dim sVal As String = "5"
            Select Case well.ThermowellType
                Case ThermowellTypes.Flanged : sVal = "5T"
                Case ThermowellTypes.Sanitary_Capped : sVal = "5F"
                Case ThermowellTypes.Sanitary_Weld_In : sVal = "5C"
                Case ThermowellTypes.Sanitary_SlimWell : sVal = "5SL"
                Case ThermowellTypes.LimitedSpace : sVal = "5L"
                Case ThermowellTypes.CoalPulverizing : sVal = "5V"
            End Select
            Return sVal
        End Function
        ''' <summary>
        ''' Wraps the type symbol as a single item named "Type"; GetCatalogOptions always adds this
        ''' option first, with id "1".
        ''' </summary>
        Shared Function GetTypeCatalogOption(ByVal optionId As String, ByVal well As Thermowell) As CatalogOption
            Dim oOption As New CatalogOption(optionId)
            Dim oItem As New CatalogOptionItem("Type", GetTypeCatalogSymbol(well))
            oOption.Items.Add(oItem)
            Return oOption
        End Function
#End Region

        ''' <summary>
        ''' Nominal pipe size paired with outside diameter, both in inches; a fresh list is built on
        ''' every call, so a caller changing it affects nothing else.
        ''' </summary>
        Shared Function GetPipes() As List(Of Pipe)
            Dim oList As New List(Of Pipe)
            oList.Add(New Pipe(0.5, 0.84))
            oList.Add(New Pipe(0.75, 1.05))
            oList.Add(New Pipe(1.0, 1.315))
            oList.Add(New Pipe(1.25, 1.66))
            oList.Add(New Pipe(1.5, 1.9))
            oList.Add(New Pipe(2.0, 2.375))
            Return oList
        End Function

        ''' <summary>
        ''' Finds the outside diameter by exact Double match on the nominal size; a size not in the
        ''' table comes back unchanged, so 1.0 gives 1.315 while 0.875 gives 0.875.
        ''' </summary>
        Shared Function GetPipeOutsizeDiameter(ByVal pipeSize As Double) As Double
            Dim oPipe As Pipe = GetPipes.Find(Function(obj) obj.Size = pipeSize)
            If oPipe IsNot Nothing Then Return oPipe.OuterDiameter
            Return pipeSize
        End Function

        ''' <summary>
        ''' Engagement letters exist only for Threaded, Socket_Weld and Weld_In, the three types
        ''' GetCatalogOptions sends here; any other type yields "X".
        ''' </summary>
        Shared Function GetProcessEngagementCatalogSymbol(ByVal well As Thermowell) As String
            Select Case well.ThermowellType
                Case ThermowellTypes.Threaded : Return "T"
                Case ThermowellTypes.Socket_Weld : Return "S"
                Case ThermowellTypes.Weld_In : Return "W"
            End Select
            Return "X"
        End Function
        ''' <summary>
        ''' The engagement item carries no description, even when its symbol is "X".
        ''' </summary>
        Shared Function GetProcessEngagementCatalogOption(ByVal optionId As String, ByVal well As Thermowell) As CatalogOption
            Dim oOption As New CatalogOption(optionId)
            Dim oItem As New CatalogOptionItem("ProcessEngangement", GetProcessEngagementCatalogSymbol(well))
            oOption.Items.Add(oItem)
            Return oOption
        End Function

        ''' <summary>
        ''' Setting the size also sets the thread's Size, so the thread sub-object must exist;
        ''' FillFromObjectGraph applies the size again after the thread is refilled from JSON.
        ''' </summary>
        Public Property ProcessConnectionSize As Double
            Get
                Return _processConnectionSize
            End Get
            Set(value As Double)
                _processConnectionSize = value
                _threadProperties.Size = value
            End Set
        End Property
        ''' <summary>
        ''' A size of zero or less counts as standard, meaning not yet chosen. A positive size is
        ''' standard only if its precisely rounded value is a key of the type's standard list; types
        ''' without a list, such as Flanged, treat every positive size as non-standard. Example:
        ''' Threaded NPT at 0.75 is standard, at 0.625 it is not.
        ''' </summary>
        Public ReadOnly Property ProcessConnectionSizeIsStandard As Boolean
            Get
                Dim dCurrent As Double = RoundedInchesValue_Precise(ProcessConnectionSize)
                Return Not (dCurrent > 0 And Not GetStandardProcessConnectionSizesList(Me).ContainsKey(dCurrent))
            End Get
        End Property

        ''' <summary>
        ''' Works in two passes: the first picks a code from the rounded size and leaves "X" when
        ''' none applies; the second decides per type whether that code is used and, when it is "X",
        ''' appends readable text to details for the caller's description. CoalPulverizing matches
        ''' no case in the second pass, so its first-pass code is returned as is.
        ''' </summary>
        Shared Function GetProcessConnectionSizeCatalogSymbol(ByVal well As Thermowell, ByRef details As List(Of String)) As String
            Dim dSize As Double = RoundedInchesValue(well.ProcessConnectionSize)
            Dim sVal As String = "X"

            Select Case well.ThermowellType
                ' CoalPulverizing uses letters for its three NPT sizes whatever the thread type;
                ' any other size is described in details while the code stays "X".
                Case ThermowellTypes.CoalPulverizing
                    Select Case dSize
                        Case 0.75 : sVal = "A" 'NPT
                        Case 1 : sVal = "B" 'NPT
                        Case 1.25 : sVal = "C" 'NPT
                        Case Else : details.Add(Utilities.EngineeringUtil.GetInchesString(dSize) & " NPT")
                    End Select
                Case Else
                    ' Digits are given only to standard sizes on NPT threads. Threaded NPT 2.0 and
                    ' 2.5 are standard yet have no digit, so they stay "X"; an SAE or MT thread
                    ' always stays "X".
                    If well.ProcessConnectionSizeIsStandard And well.Thread.ThreadType = ThreadProperties.ThreadTypes.NPT Then
                        'NPT
                        Select Case dSize
                            Case 0.5 : sVal = "1" 'NPT
                            Case 0.75 : sVal = "2" 'NPT
                            Case 1 : sVal = "3" 'NPT
                            Case 1.25 : sVal = "5" 'NPT
                            Case 1.5 : sVal = "4" 'NPT
                        End Select
                    End If
            End Select

            ' Sanitary, Flanged and SwiftWell wells have no connection code here and return empty,
            ' discarding the first pass; with no "X" in the symbol the caller then sets no
            ' description.
            Select Case well.ThermowellType
                Case ThermowellTypes.Sanitary_Weld_In
                    Return String.Empty
                Case ThermowellTypes.Flanged, ThermowellTypes.Sanitary_Capped, ThermowellTypes.Sanitary_SlimWell, ThermowellTypes.SwiftWell
                    Return String.Empty
                Case ThermowellTypes.Threaded, ThermowellTypes.LimitedSpace
                    ' Only an uncoded size gets details: SAE writes the size with "-14", MT writes
                    ' size, thread length and, if a fitting is included, its diameter, length and
                    ' material joined by bars, and any other thread is described as NPT.
                    If sVal = "X" Then
                        If well.Thread.ThreadType = ThreadProperties.ThreadTypes.SAE Then
                            details.Add("SAE " & Utilities.EngineeringUtil.GetInchesString(dSize) & "-14")
                        ElseIf well.Thread.ThreadType = ThreadProperties.ThreadTypes.MT Then
                            Dim oLst As New List(Of String)
                            oLst.Add(Utilities.EngineeringUtil.GetInchesString(dSize) & " MT")
                            oLst.Add(Utilities.EngineeringUtil.GetInchesString(Math.Round(well.Thread.ThreadLength, 4)) & " TL")
                            If well.Thread.IncludeFitting Then
                                Dim oLstDtl As New List(Of String)
                                oLstDtl.Add(Utilities.EngineeringUtil.GetInchesString(Math.Round(well.Thread.FittingDiameter, 4)) & " Dia (A)")
                                oLstDtl.Add(Utilities.EngineeringUtil.GetInchesString(Math.Round(well.Thread.FittingLength, 4)) & " Len (B)")
                                oLstDtl.Add(well.Thread.FittingMaterial.Name)
                                oLst.Add("Ftng " & Shenker.Library.Utilities.TextUtil.JoinFromListOfString(oLstDtl, " | "))
                            End If
                            details.Add(Shenker.Library.Utilities.TextUtil.JoinFromListOfString(oLst, ", "))
                        Else
                            details.Add(Utilities.EngineeringUtil.GetInchesString(dSize) & " NPT")
                        End If
                    End If
                ' Uncoded socket and weld-in sizes are described by Q, the connection size, and B,
                ' the current tip diameter.
                Case ThermowellTypes.Socket_Weld, ThermowellTypes.Weld_In
                    If sVal = "X" Then
                        details.Add("Q=" & Utilities.EngineeringUtil.GetInchesString(dSize, False))
                        details.Add("B=" & Utilities.EngineeringUtil.GetInchesString(well.TipDiameter, False))
                    End If
            End Select

            Return sVal
        End Function
        ''' <summary>
        ''' With checkPlugAndChain set and plug and chain included, "W" goes in front of the code,
        ''' so a standard 1.0 Threaded NPT well gives "W3". The description is filled only when the
        ''' final symbol contains "X", so "WX" still gets one.
        ''' </summary>
        Shared Function GetProcessConnectionSizeCatalogOption(ByVal optionId As String, ByVal well As Thermowell, ByVal checkPlugAndChain As Boolean) As CatalogOption
            Dim oOption As New CatalogOption(optionId)
            Dim oDetails As New List(Of String)
            Dim sCatSymbol As String = GetProcessConnectionSizeCatalogSymbol(well, oDetails)
            If checkPlugAndChain And well.IncludePlugAndChain Then sCatSymbol = "W" & sCatSymbol
            Dim oItem As New CatalogOptionItem("ProcessConnectionSize", String.Empty, sCatSymbol)
            If oItem.CatalogSymbol.Contains("X") Then oItem.Description = Shenker.Library.Utilities.TextUtil.JoinFromListOfString(oDetails, ", ")

            oOption.Items.Add(oItem)
            Return oOption
        End Function

        ''' <summary>
        ''' Flanged wells name the flange size, Sanitary_Capped the cap size in English units, and
        ''' every other type takes the name from its standard size list.
        ''' </summary>
        Shared Function GetStandardProcessConnectionSizeName(ByVal well As Thermowell) As String
            Dim sName As String = String.Empty

            Select Case well.ThermowellType
                Case ThermowellTypes.Flanged
                    Dim sSize As String = FlangeProperties.GetSizeString(well.Flange.Size)
                    sName = sSize

                Case ThermowellTypes.Sanitary_Capped
                    sName = SanitaryProperties.GetCapSizeString(EngineeringUtil.UnitStandards.English, well.Sanitary.CapSize)
                Case Else
                    Dim oStdSize As New Shenker.Library.GenericObject
                    ' TryGetValue uses the unrounded size and, when the key is missing, sets
                    ' oStdSize to Nothing, so a non-standard size leaves the name empty rather
                    ' than showing the pre-built object.
                    GetStandardProcessConnectionSizesList(well).TryGetValue(well.ProcessConnectionSize, oStdSize)
                    If oStdSize IsNot Nothing Then sName = oStdSize.Name
            End Select
            ' LeftTo is applied with the " (Std)" marker that
            ' GetStandardProcessConnectionSizesList adds to the default size.
            sName = Shenker.Library.Utilities.TextUtil.LeftTo(sName, " (Std)")
            Return sName
        End Function

        ''' <summary>
        ''' Each tuple holds a size in inches, the suffix text for its name and an extra
        ''' description; dStdSize marks the one default whose name gets " (Std)". Types with no case
        ''' here, such as Flanged, Sanitary_Capped and SwiftWell, return an empty dictionary. Sizes
        ''' must be unique per type because Dictionary.Add throws on a duplicate key.
        ''' </summary>
        Shared Function GetStandardProcessConnectionSizesList(ByVal well As Thermowell) As Dictionary(Of Double, Shenker.Library.GenericObject)
            Dim unitStandard As EngineeringUtil.UnitStandards = EngineeringUtil.UnitStandards.English

            Dim oDict As New Dictionary(Of Double, Shenker.Library.GenericObject)
            Dim oList As New List(Of Tuple(Of Double, String, String))
            Dim dStdSize As Double

            Select Case well.ThermowellType
                Case ThermowellTypes.Socket_Weld
                    ' Socket weld names show the nominal size, then the pipe outside diameter from
                    ' GetPipes after an opening bracket; this suffix supplies the diameter symbol
                    ' and the closing bracket.
                    oList.Add(New Tuple(Of Double, String, String)(0.75, " " & Shenker.Library.Utilities.TextUtil.SYMBOL_SLASHZERO & "]", String.Empty))
                    oList.Add(New Tuple(Of Double, String, String)(1.0, " " & Shenker.Library.Utilities.TextUtil.SYMBOL_SLASHZERO & "]", String.Empty))
                    oList.Add(New Tuple(Of Double, String, String)(1.25, " " & Shenker.Library.Utilities.TextUtil.SYMBOL_SLASHZERO & "]", String.Empty))
                    oList.Add(New Tuple(Of Double, String, String)(1.5, " " & Shenker.Library.Utilities.TextUtil.SYMBOL_SLASHZERO & "]", String.Empty))
                    oList.Add(New Tuple(Of Double, String, String)(2.0, " " & Shenker.Library.Utilities.TextUtil.SYMBOL_SLASHZERO & "]", String.Empty))
                    dStdSize = 0.75
                Case ThermowellTypes.Threaded
                    ' Threaded lists depend on the thread type; any thread type other than these
                    ' three leaves the list empty and dStdSize at 0.
                    If well.Thread.ThreadType = ThreadProperties.ThreadTypes.NPT Then
                        oList.Add(New Tuple(Of Double, String, String)(0.5, " NPT", String.Empty))
                        oList.Add(New Tuple(Of Double, String, String)(0.75, " NPT", String.Empty))
                        oList.Add(New Tuple(Of Double, String, String)(1.0, " NPT", String.Empty))
                        oList.Add(New Tuple(Of Double, String, String)(1.25, " NPT", String.Empty))
                        oList.Add(New Tuple(Of Double, String, String)(1.5, " NPT", String.Empty))
                        oList.Add(New Tuple(Of Double, String, String)(2.0, " NPT", String.Empty))
                        oList.Add(New Tuple(Of Double, String, String)(2.5, " NPT", String.Empty))
                        dStdSize = 0.75
                    ElseIf well.Thread.ThreadType = ThreadProperties.ThreadTypes.SAE Then
                        oList.Add(New Tuple(Of Double, String, String)(0.875, "-14", String.Empty))
                        dStdSize = 0.875
                    ElseIf well.Thread.ThreadType = ThreadProperties.ThreadTypes.MT Then
                        oList.Add(New Tuple(Of Double, String, String)(1.5, " 12 UNF", String.Empty))
                        oList.Add(New Tuple(Of Double, String, String)(1.51, " UN-8-2A", String.Empty))
                        oList.Add(New Tuple(Of Double, String, String)(1.52, " UN-6-2A", String.Empty))
                        oList.Add(New Tuple(Of Double, String, String)(1.6875, " UN-8-2A", String.Empty))
                        oList.Add(New Tuple(Of Double, String, String)(1.75, " UN-8-2A", String.Empty))
                        dStdSize = 1.75
                    End If
                Case ThermowellTypes.LimitedSpace
                    oList.Add(New Tuple(Of Double, String, String)(0.5, " NPT", String.Empty))
                    oList.Add(New Tuple(Of Double, String, String)(0.75, " NPT", String.Empty))
                    oList.Add(New Tuple(Of Double, String, String)(1.0, " NPT", String.Empty))
                    dStdSize = 1.0
                Case ThermowellTypes.CoalPulverizing
                    oList.Add(New Tuple(Of Double, String, String)(0.75, " NPT", String.Empty))
                    oList.Add(New Tuple(Of Double, String, String)(1.0, " NPT", String.Empty))
                    oList.Add(New Tuple(Of Double, String, String)(1.25, " NPT", String.Empty))
                    dStdSize = 0.75
                Case ThermowellTypes.Weld_In
                    oList.Add(New Tuple(Of Double, String, String)(0.75, String.Empty, String.Empty))
                    oList.Add(New Tuple(Of Double, String, String)(1.0, String.Empty, String.Empty))
                    oList.Add(New Tuple(Of Double, String, String)(1.25, String.Empty, String.Empty))
                    oList.Add(New Tuple(Of Double, String, String)(1.5, String.Empty, String.Empty))
                    dStdSize = 1.5
                Case ThermowellTypes.Sanitary_Weld_In
                    oList.Add(New Tuple(Of Double, String, String)(0.75, String.Empty, String.Empty))
                    oList.Add(New Tuple(Of Double, String, String)(1.0, String.Empty, String.Empty))
                    oList.Add(New Tuple(Of Double, String, String)(1.25, String.Empty, String.Empty))
                    oList.Add(New Tuple(Of Double, String, String)(1.375, String.Empty, String.Empty))
                    dStdSize = 1.375
            End Select

            For Each oItem As Tuple(Of Double, String, String) In oList
                Dim dSize As Double = oItem.Item1
                ' dStdSize is compared by exact equality: for Threaded NPT, 0.75 matches and is
                ' marked " (Std)" while 1.0 is not.
                Dim sName As String = oItem.Item2 & If(dSize = dStdSize, " (Std)", String.Empty)
                Dim sDims As String = String.Empty
                Dim sCustDtl As String = oItem.Item3
                Select Case well.ThermowellType
                    Case ThermowellTypes.Socket_Weld : sDims = EngineeringUtil.GetDimensionString_Precise(unitStandard, dSize) & " [" & EngineeringUtil.GetDimensionString_Precise(unitStandard, GetPipeOutsizeDiameter(dSize)) & sName
                    ' LimitedSpace and CoalPulverizing lists hold only NPT entries, yet the text
                    ' still follows the well's thread type; a thread type not named here leaves
                    ' sDims empty.
                    Case ThermowellTypes.Threaded, ThermowellTypes.LimitedSpace, ThermowellTypes.CoalPulverizing
                        If well.Thread.ThreadType = ThreadProperties.ThreadTypes.NPT Then
                            sDims = EngineeringUtil.GetDimensionString_Precise(unitStandard, dSize) & sName
                        ElseIf well.Thread.ThreadType = ThreadProperties.ThreadTypes.SAE Then
                            sDims = "SAE " & EngineeringUtil.GetDimensionString_Precise(unitStandard, dSize) & sName
                        ElseIf well.Thread.ThreadType = ThreadProperties.ThreadTypes.MT Then
                            sDims = EngineeringUtil.GetDimensionString_Precise(unitStandard, dSize) & sName
                        End If
                    Case ThermowellTypes.Weld_In, ThermowellTypes.Sanitary_Weld_In : sDims = EngineeringUtil.GetDimensionString_Precise(unitStandard, dSize) & sName
                End Select
                ' Id holds the size as a Double and Name the display text; Description carries the
                ' tuple's third field, which is empty for every connection size.
                oDict.Add(dSize, New Shenker.Library.GenericObject With {.Id = dSize, .Name = sDims, .Description = sCustDtl})
            Next
            Return oDict
        End Function

        ''' <summary>
        ''' Outside diameter of the connection, used as the default root limit: Flanged and
        ''' SwiftWell use a fixed 1.25, socket welds use the pipe outside diameter (1.0 nominal
        ''' gives 1.315), the threaded families use the thread diameter, and the rest return the raw
        ''' connection size.
        ''' </summary>
        Function ProcessConnectionOuterDiameter() As Double
            Select Case _thermowellType
                Case ThermowellTypes.Flanged, ThermowellTypes.SwiftWell : Return 1.25
                Case ThermowellTypes.Socket_Weld : Return GetPipeOutsizeDiameter(_processConnectionSize)
                Case ThermowellTypes.Threaded, ThermowellTypes.LimitedSpace, ThermowellTypes.CoalPulverizing : Return ThreadProperties.GetThreadDiameter(_threadProperties)
                Case Else : Return _processConnectionSize
            End Select
        End Function

        ''' <summary>
        ''' Sanitary_SlimWell stores this in place of ProcessConnectionSize when serialized.
        ''' </summary>
        Public Property WellDiameter As Double

        ''' <summary>
        ''' Only Sanitary_SlimWell has entries here; each diameter's description names the sensor
        ''' diameter it fits, so 0.25 fits a 0.1875 sensor. Every other type returns an empty
        ''' dictionary.
        ''' </summary>
        Shared Function GetStandardWellDiametersList(ByVal thermowellType As ThermowellTypes) As Dictionary(Of Double, Shenker.Library.GenericObject)
            Dim unitStandard As EngineeringUtil.UnitStandards = EngineeringUtil.UnitStandards.English

            Dim oDict As New Dictionary(Of Double, Shenker.Library.GenericObject)
            Dim oList As New List(Of Tuple(Of Double, String, String))
            Dim dStdSize As Double

            Select Case thermowellType
                Case ThermowellTypes.Sanitary_SlimWell
                    oList.Add(New Tuple(Of Double, String, String)(0.1875, " " & Shenker.Library.Utilities.TextUtil.SYMBOL_SLASHZERO, "fits " & EngineeringUtil.GetDimensionString_Precise(unitStandard, 0.125) & " " & Shenker.Library.Utilities.TextUtil.SYMBOL_SLASHZERO & " sensor"))
                    oList.Add(New Tuple(Of Double, String, String)(0.25, " " & Shenker.Library.Utilities.TextUtil.SYMBOL_SLASHZERO, "fits " & EngineeringUtil.GetDimensionString_Precise(unitStandard, 0.1875) & " " & Shenker.Library.Utilities.TextUtil.SYMBOL_SLASHZERO & " sensor"))
                    oList.Add(New Tuple(Of Double, String, String)(0.3125, " " & Shenker.Library.Utilities.TextUtil.SYMBOL_SLASHZERO, "fits " & EngineeringUtil.GetDimensionString_Precise(unitStandard, 0.25) & " " & Shenker.Library.Utilities.TextUtil.SYMBOL_SLASHZERO & " sensor"))
            End Select

            For Each oItem As Tuple(Of Double, String, String) In oList
                Dim dSize As Double = oItem.Item1
                Dim sName As String = oItem.Item2 & If(dSize = dStdSize, " (Std)", String.Empty)
                Dim sCustDesc As String = oItem.Item3

                oDict.Add(dSize, New Shenker.Library.GenericObject With {.Id = dSize, .Name = EngineeringUtil.GetDimensionString_Precise(unitStandard, dSize) & sName, .Description = sCustDesc})
            Next
            Return oDict
        End Function

        ''' <summary>
        ''' The setter keeps the SwiftWell sub-object's ShankStyle equal to the well's, so the
        ''' sub-object must exist.
        ''' </summary>
        Public Property ShankStyle As ShankStyles
            Get
                Return _shankStyle
            End Get
            Set(value As ShankStyles)
                _shankStyle = value
                _swiftWellProperties.ShankStyle = value
            End Set
        End Property
        ''' <summary>
        ''' Starts from every style except Unknown and removes those the type forbids: weld-in types
        ''' allow only Tapered, SlimWell, LimitedSpace and CoalPulverizing only Straight, and an MT
        ''' thread drops Step. A Sanitary configuration with a non-sanitary type empties the list.
        ''' Example: Threaded with MT yields Straight and Tapered; Sanitary_Capped yields all three.
        ''' </summary>
        Shared Function GetShankStyleList(ByVal configurationType As ConfigurationTypes, ByVal thermowellType As ThermowellTypes, ByVal threadType As ThreadProperties.ThreadTypes) As List(Of Shenker.Library.GenericObject)
            Dim oList As New List(Of Shenker.Library.GenericObject)

            For Each oStyle As ShankStyles In [Enum].GetValues(GetType(ShankStyles))
                If oStyle = ShankStyles.Unknown Then Continue For

                Dim bIsValid As Boolean = True

                'Checking validity against thermowell type restricitons
                Select Case thermowellType
                    Case ThermowellTypes.Weld_In, ThermowellTypes.Sanitary_Weld_In
                        If oStyle <> ShankStyles.Tapered Then bIsValid = False
                    Case ThermowellTypes.Threaded
                        If oStyle = ShankStyles._Step And threadType = ThreadProperties.ThreadTypes.MT Then bIsValid = False
                    Case ThermowellTypes.Sanitary_SlimWell, ThermowellTypes.LimitedSpace, ThermowellTypes.CoalPulverizing
                        If oStyle <> ShankStyles.Straight Then bIsValid = False
                End Select

                'Checking validity against configuration type
                If configurationType = ConfigurationTypes.Sanitary And Not GetTypeIsSanitary(thermowellType) Then bIsValid = False

                If bIsValid Then
                    oList.Add(New Shenker.Library.GenericObject With {.Id = oStyle.ToString, .Name = GetShankStyleString(oStyle)})
                End If
            Next
            Return oList
        End Function
        ''' <summary>
        ''' Unknown gives empty text; other names pass through RightFrom on "_" and title-case
        ''' parsing, which turns the _Step member, underscored because Step is a Visual Basic
        ''' keyword, into readable text.
        ''' </summary>
        Shared Function GetShankStyleString(ByVal shankStyle As ShankStyles) As String
            If shankStyle = ShankStyles.Unknown Then Return String.Empty
            Return Shenker.Library.Utilities.TextUtil.GetParsedOnTitleCase(Shenker.Library.Utilities.TextUtil.RightFrom(shankStyle.ToString, "_"))
        End Function
        ''' <summary>
        ''' Any non-standard dimension adds a detail and forces "X": root and tip go in together
        ''' when either differs, step length counts only for Step shanks. With all dimensions
        ''' standard the symbol is "F" for fast response whatever the style, else A, S or T; an
        ''' Unknown style stays "X" with no details. The Count test assumes the caller passes an
        ''' empty list.
        ''' </summary>
        Shared Function GetShankStyleCatalogSymbol(ByVal well As Thermowell, ByRef details As List(Of String)) As String
            Dim sVal As String = "X"
            If Not (well.RootDiameterIsStandard And well.TipDiameterIsStandard) Then
                details.Add("Q=" + Utilities.EngineeringUtil.GetInchesString(well.RootDiameter, False))
                details.Add("B=" + Utilities.EngineeringUtil.GetInchesString(well.TipDiameter, False))
            End If
            If well.ShankStyle = ShankStyles._Step And Not well.StepLengthIsStandard Then
                details.Add("Ls=" + Utilities.EngineeringUtil.GetInchesString(well.StepLength, False))
            End If
            If Not well.RootFilletIsStandard Then
                details.Add("root fillet=" + Utilities.EngineeringUtil.GetInchesString(well.RootFillet, False))
            End If
            If Not well.TipThicknessIsStandard Then
                details.Add("t=" + Utilities.EngineeringUtil.GetInchesString(well.TipThickness, False))
            End If

            If details.Count = 0 Then
                If well.ShankResponse = Thermowell.ShankResponseOptions.Fast Then
                    sVal = "F"
                Else
                    Select Case well.ShankStyle
                        Case ShankStyles._Step : sVal = "A"
                        Case ShankStyles.Straight : sVal = "S"
                        Case ShankStyles.Tapered : sVal = "T"
                    End Select
                End If
            End If

            Return sVal
        End Function
        ''' <summary>
        ''' The description starts with the style and any "(Fast)" note, then the details, and is
        ''' set only when the symbol contains "X". GetCatalogOptions sets checkPlugAndChain here
        ''' only for Flanged and Sanitary_Capped.
        ''' </summary>
        Shared Function GetShankStyleCatalogOption(ByVal optionId As String, ByVal well As Thermowell, ByVal checkPlugAndChain As Boolean) As CatalogOption
            Dim oOption As New CatalogOption(optionId)
            Dim oDetails As New List(Of String)
            Dim sCatSymbol As String = GetShankStyleCatalogSymbol(well, oDetails)
            If checkPlugAndChain And well.IncludePlugAndChain Then sCatSymbol = "W" & sCatSymbol
            Dim oItem As New CatalogOptionItem("ShankStyle", String.Empty, sCatSymbol)
            If oItem.CatalogSymbol.Contains("X") Then oItem.Description = GetShankStyleString(well.ShankStyle) + " Shank" & If(well.ShankResponse = Thermowell.ShankResponseOptions.Fast, " (Fast)", String.Empty) & ", " & Shenker.Library.Utilities.TextUtil.JoinFromListOfString(oDetails, ", ")
            oOption.Items.Add(oItem)
            Return oOption
        End Function

        ''' <summary>
        ''' Fast changes the shank code to "F", withholds the 0.385 bore from straight capped wells
        ''' and lowers their standard root diameter with the 0.26 bore.
        ''' </summary>
        Public Property ShankResponse As ShankResponseOptions
        ''' <summary>
        ''' One item per ShankResponseOptions member, labelled with its enum name.
        ''' </summary>
        Shared Function GetShankResponseList() As List(Of Shenker.Library.GenericObject)
            Dim oList As New List(Of Shenker.Library.GenericObject)

            For Each oResp As ShankResponseOptions In [Enum].GetValues(GetType(ShankResponseOptions))
                oList.Add(New Shenker.Library.GenericObject With {.Id = oResp.ToString, .Name = GetShankResponseString(oResp)})
            Next
            Return oList
        End Function
        Shared Function GetShankResponseString(ByVal shankResponse As ShankResponseOptions) As String
            Return shankResponse.ToString
        End Function

        Public Property Material As Material
        ''' <summary>
        ''' A Nothing material or one with an empty name counts as no material.
        ''' </summary>
        Public ReadOnly Property HasMaterial As Boolean
            Get
                If _material Is Nothing Then Return False
                Return (Not String.IsNullOrEmpty(_material.Name))
            End Get
        End Property
        ''' <summary>
        ''' Each read performs a fresh lookup through EngineeringHelper.GetMaterial.
        ''' </summary>
        Public ReadOnly Property StandardMaterial As Material
            Get
                Return EngineeringHelper.GetMaterial(4) ' 316 SS
            End Get
        End Property

#Region "Catalog"
        ''' <summary>
        ''' The symbol is the material's own catalog symbol unless an earlier step already set one;
        ''' a symbol of "X" adds the material name to details so the option can describe it.
        ''' </summary>
        Shared Function GetMaterialCatalogSymbol(ByVal well As Thermowell, ByRef details As List(Of String)) As String
            Dim sMatSymbol As String = String.Empty

            'Handling material dependancies due to connection type
            If well.ThermowellType = ThermowellTypes.Sanitary_Weld_In Then
                'Sanitary Weld-In well: with BoreSize and SensorConnection dependancies
                sMatSymbol = GetProcessConnectionSizeCatalogSymbol(well, details)
                If sMatSymbol = "X" Then details.Add("Q=" + Utilities.EngineeringUtil.GetInchesString(well.ProcessConnectionSize, False))
            End If

            'Derived material symbol from formerly materials: letter or symbol or description
            If String.IsNullOrEmpty(sMatSymbol) Then sMatSymbol = well.Material.LANDAVELCatalogSymbol
            If sMatSymbol = "X" Then details.Add(well.Material.Name)

            Return sMatSymbol
        End Function
        ''' <summary>
        ''' LimitedSpace wells pack more into the material code: a size digit in front (1 for 0.5, 2
        ''' for 0.75, none for 1.0), then a plug-and-chain "W" in front of that, and "N" at the end
        ''' for an NPT sensor connection. Example: 0.5 connection, plug and chain, NPT sensor and
        ''' material symbol M give "W1MN". The size test uses the unrounded value.
        ''' </summary>
        Shared Function GetMaterialCatalogOption(ByVal optionId As String, ByVal well As Thermowell, ByVal checkPlugAndChain As Boolean) As CatalogOption
            Dim oOption As New CatalogOption(optionId)
            Dim oDetails As New List(Of String)
            Dim sCatSymbol As String = GetMaterialCatalogSymbol(well, oDetails)

            If well.ThermowellType = ThermowellTypes.LimitedSpace Then
                Select Case well.ProcessConnectionSize
                    Case 0.5 : sCatSymbol = "1" & sCatSymbol
                    Case 0.75 : sCatSymbol = "2" & sCatSymbol
                End Select
                If checkPlugAndChain And well.IncludePlugAndChain Then sCatSymbol = "W" & sCatSymbol
                If well.SensorConnectionType = ThreadProperties.ThreadTypes.NPT Then sCatSymbol &= "N"
            End If

            Dim oItem As New CatalogOptionItem("Material", String.Empty, sCatSymbol, "Material", "Mat.")
            If oItem.CatalogSymbol.Contains("X") Then oItem.Description = Shenker.Library.Utilities.TextUtil.JoinFromListOfString(oDetails, ", ")

            oOption.Items.Add(oItem)
            Return oOption
        End Function
#End Region

        ''' <summary>
        ''' Defaults to NPT when missing from JSON; NPT appends "N" to the bore code and, for
        ''' LimitedSpace, to the material code.
        ''' </summary>
        Public Property SensorConnectionType As ThreadProperties.ThreadTypes
        ''' <summary>
        ''' Sensor thread choices by type: NPS or NPT for LimitedSpace, NPSM only for
        ''' CoalPulverizing, NPT only for SlimWell, NPSM or NPT for the rest. The given size is put
        ''' into each label, and Id is the enum name.
        ''' </summary>
        Shared Function GetSensorConnectionTypeList(ByVal thermowellType As ThermowellTypes, ByVal sensorConnectionSize As Double) As List(Of Shenker.Library.GenericObject)
            Dim oList As New List(Of Shenker.Library.GenericObject)

            Dim oTypeList As New List(Of ThreadProperties.ThreadTypes)
            Select Case thermowellType
                Case ThermowellTypes.LimitedSpace
                    oTypeList.Add(ThreadProperties.ThreadTypes.NPS)
                    oTypeList.Add(ThreadProperties.ThreadTypes.NPT)
                Case ThermowellTypes.CoalPulverizing
                    oTypeList.Add(ThreadProperties.ThreadTypes.NPSM)
                Case ThermowellTypes.Sanitary_SlimWell
                    oTypeList.Add(ThreadProperties.ThreadTypes.NPT)
                Case Else
                    oTypeList.Add(ThreadProperties.ThreadTypes.NPSM)
                    oTypeList.Add(ThreadProperties.ThreadTypes.NPT)
            End Select

            For Each oType As ThreadProperties.ThreadTypes In oTypeList
                oList.Add(New Shenker.Library.GenericObject With {.Id = oType.ToString, .Name = GetSensorConnectionTypeString(sensorConnectionSize, oType)})
            Next
            Return oList
        End Function

        ''' <summary>
        ''' Defaults to 1/2. Weld-in wells use smaller sensor connections on small bodies: under 1.0
        ''' gives 1/8, from 1.0 to under 1.25 gives 1/4, and 1.25 or more keeps 1/2. Example: a
        ''' Weld_In at 1.0 returns 0.25.
        ''' </summary>
        Shared Function GetSensorConnectionSize(ByVal tw As Thermowell) As Double
            Dim dSize As Double = 1.0 / 2.0
            Select Case tw.ThermowellType
                Case ThermowellTypes.Weld_In, ThermowellTypes.Sanitary_Weld_In
                    If tw.ProcessConnectionSize < 1.0 Then
                        dSize = 1.0 / 8.0
                    ElseIf tw.ProcessConnectionSize < 1.25 Then
                        dSize = 1.0 / 4.0
                    End If
            End Select
            Return dSize
        End Function
        Shared Function GetSensorConnectionTypeString(ByVal tw As Thermowell) As String
            Return GetSensorConnectionTypeString(GetSensorConnectionSize(tw), tw.SensorConnectionType)
        End Function
        ''' <summary>
        ''' Sizes of zero or less are shown as 0; the thread type's enum name follows a space, so
        ''' the 1/2 default with NPT ends in " NPT".
        ''' </summary>
        Shared Function GetSensorConnectionTypeString(ByVal sensorConnectionSize As Double, ByVal SensorConnectionType As ThreadProperties.ThreadTypes) As String
            Return EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, If(sensorConnectionSize > 0, sensorConnectionSize, 0)) + " " & SensorConnectionType.ToString
        End Function
#Region "Catalog"
        ''' <summary>
        ''' Only NPT contributes a suffix, "N"; every other thread type adds nothing.
        ''' </summary>
        Shared Function GetSensorConectionTypeCatalogSymbol(ByVal SensorConnectionType As ThreadProperties.ThreadTypes) As String
            If SensorConnectionType = ThreadProperties.ThreadTypes.NPT Then Return "N"
            Return String.Empty
        End Function
#End Region

        ''' <summary>
        ''' Puts "W" on one option per type in GetCatalogOptions and a plug-and-chain note in
        ''' Description; serialized under the key PlugAndChain.
        ''' </summary>
        Public Property IncludePlugAndChain As Boolean

        Public Property BoreSize As Double
#Region "Catalog"
        ''' <summary>
        ''' Rounded bore 0.26 gives "2", 0.385 gives "3" and anything else "X"; the sensor suffix is
        ''' appended either way, so bore 0.385 with an NPT sensor gives "3N" and a custom bore with
        ''' NPT gives "XN".
        ''' </summary>
        Shared Function GetBoreSizeCatalogSymbol(ByVal well As Thermowell) As String
            Dim sVal As String = "X"
            Dim dSize As Double = RoundedInchesValue_Precise(well.BoreSize)
            Select Case dSize
                Case 0.26 : sVal = "2"
                Case 0.385 : sVal = "3"
            End Select
            Return sVal & GetSensorConectionTypeCatalogSymbol(well.SensorConnectionType)
        End Function
        ''' <summary>
        ''' The bore value becomes the description only when the symbol contains "X", so "XN" still
        ''' gets it.
        ''' </summary>
        Shared Function GetBoreSizeCatalogOption(ByVal optionId As String, ByVal well As Thermowell) As CatalogOption
            Dim oOption As New CatalogOption(optionId)
            Dim sCatSymbol As String = GetBoreSizeCatalogSymbol(well)
            Dim oItem As New CatalogOptionItem("BoreSize", "d", sCatSymbol)
            If oItem.CatalogSymbol.Contains("X") Then oItem.Description = Utilities.EngineeringUtil.GetInchesString(well.BoreSize, False)
            oOption.Items.Add(oItem)

            Return oOption
        End Function
#End Region
        ''' <summary>
        ''' 0.26 is always offered and is the one marked standard. 0.385 is added for
        ''' Sanitary_Capped unless the shank is straight with fast response, and for other types
        ''' only on straight or tapered shanks, so a Step shank offers 0.26 alone.
        ''' </summary>
        Shared Function GetStandardBoreSizesList(ByVal unitStandard As EngineeringUtil.UnitStandards, ByVal well As Thermowell) As Dictionary(Of Double, Shenker.Library.GenericObject)
            Dim oList As New List(Of Double)
            Dim oDict As New Dictionary(Of Double, Shenker.Library.GenericObject)

            oList.Add(0.26)
            Select Case well.ThermowellType
                Case ThermowellTypes.Sanitary_Capped
                    If well.ShankStyle = ShankStyles.Straight Then
                        If well.ShankResponse <> ShankResponseOptions.Fast Then
                            oList.Add(0.385)
                        End If
                    Else
                        oList.Add(0.385)
                    End If
                Case Else
                    Select Case well.ShankStyle
                        Case ShankStyles.Straight, ShankStyles.Tapered
                            oList.Add(0.385)
                    End Select
            End Select

            For Each dSize As Double In oList
                Dim sStd As String = If(dSize = 0.26, " (Std)", String.Empty)
                oDict.Add(dSize, New Shenker.Library.GenericObject With {.Id = dSize, .Name = EngineeringUtil.GetDimensionString_Precise(unitStandard, dSize) & sStd})
            Next

            Return oDict
        End Function

        Public Property LagExtension As Double
#Region "Catalog"
        ''' <summary>
        ''' Zero lag gives "Z". CoalPulverizing drops the number for its standard lag, 2 on a 2.5
        ''' stem or 3 on any other stem, returning plain "T". Otherwise the number is appended: lag
        ''' 4 gives "T4", and a non-coal lag of 3 still gives "T3".
        ''' </summary>
        Shared Function GetLagExtensionCatalogSymbol(ByVal well As Thermowell) As String
            Dim dLagExt As Double = RoundedInchesValue(well.LagExtension)
            Dim dStemLen As Double = RoundedInchesValue(well.StemLength)
            If dLagExt = 0 Then Return "Z"

            'Coal pulverizing thermowell has different length variations
            If well.ThermowellType = ThermowellTypes.CoalPulverizing Then
                Select Case dStemLen
                    Case 2.5 'Stem length
                        If dLagExt = 2 Then Return "T"
                    Case Else
                        If dLagExt = 3 Then Return "T"
                End Select
            End If

            Return "T" & dLagExt
        End Function
        ''' <summary>
        ''' Numbered lags are bracketed, "T4" becoming "T[4]"; plain "T" and "Z" are left as they
        ''' are.
        ''' </summary>
        Shared Function GetLagExtensionCatalogOption(ByVal optionId As String, ByVal well As Thermowell) As CatalogOption
            Dim oOption As New CatalogOption(optionId)
            Dim sCatSymbol As String = GetLagExtensionCatalogSymbol(well)

            If sCatSymbol.StartsWith("T") And sCatSymbol.Length > 1 Then
                sCatSymbol = "T[" & Right(sCatSymbol, sCatSymbol.Length - 1) & "]"
            End If

            Dim oItem As New CatalogOptionItem("Lag", "Lag", sCatSymbol)
            oOption.Items.Add(oItem)

            Return oOption
        End Function
#End Region

        ''' <summary>
        ''' Flanged, sanitary and SwiftWell wells offer only no lag. Other types offer the standard
        ''' lag and then no lag: 2 and 0 for a 2.5 stem, 3 and 0 otherwise. The entry equal to
        ''' GetStandardLagExtension gets " (Std)", and 0 is labelled "No Lag" in place of a
        ''' dimension.
        ''' </summary>
        Shared Function GetStandardLagExtensionsList(ByVal unitStandard As EngineeringUtil.UnitStandards, ByVal well As Thermowell) As Dictionary(Of Double, Shenker.Library.GenericObject)
            Dim oDict As New Dictionary(Of Double, Shenker.Library.GenericObject)
            Dim oList As New List(Of Double)

            Select Case well.ThermowellType
                Case ThermowellTypes.Flanged, ThermowellTypes.Sanitary_Capped, ThermowellTypes.Sanitary_Weld_In, ThermowellTypes.Sanitary_SlimWell, ThermowellTypes.SwiftWell
                    oList.Add(0)
                Case Else
                    Select Case well.StemLength
                        Case 2.5 'Long stem
                            oList.Add(2) : oList.Add(0)
                        Case Else
                            oList.Add(3) : oList.Add(0)
                    End Select
            End Select

            For Each dLagExt As Double In oList
                Dim sStd As String = If(dLagExt = GetStandardLagExtension(well), " (Std)", String.Empty)
                Dim sDimName As String = EngineeringUtil.GetDimensionString_Precise(unitStandard, dLagExt) & sStd
                If dLagExt = 0 Then sDimName = "No Lag" & sStd

                oDict.Add(dLagExt, New Shenker.Library.GenericObject With {.Id = dLagExt, .Name = sDimName})
            Next

            Return oDict
        End Function

        ''' <summary>
        ''' Uses the same type and stem split as GetStandardLagExtensionsList, so the two must
        ''' change together; the 2.5 test is an exact comparison on the stored stem length.
        ''' </summary>
        Shared Function GetStandardLagExtension(ByVal well As Thermowell) As Double
            Select Case well.ThermowellType
                Case ThermowellTypes.Flanged, ThermowellTypes.Sanitary_Capped, ThermowellTypes.Sanitary_Weld_In, ThermowellTypes.Sanitary_SlimWell, ThermowellTypes.SwiftWell
                    Return 0
            End Select

            Select Case well.StemLength
                Case 2.5 'Long stem
                    Return 2
                Case Else
                    Return 3
            End Select
        End Function

        ''' <summary>
        ''' For Socket_Weld and SwiftWell the setter also overwrites the unsupported length, so
        ''' UnsupportedLength must be assigned afterwards to make them differ; since it reads the
        ''' current type, ThermowellType has to be set first, as FillFromObjectGraph does.
        ''' </summary>
        Public Property StemLength As Double
            Get
                Return _stemLength
            End Get
            Set(value As Double)
                _stemLength = value
                If _thermowellType = ThermowellTypes.Socket_Weld Or _thermowellType = ThermowellTypes.SwiftWell Then _unsupportedLength = value
            End Set
        End Property
        ''' <summary>
        ''' Only LimitedSpace has a fixed standard stem, 1.625; every other type returns 0.
        ''' </summary>
        Public ReadOnly Property StandardStemLength As Double
            Get
                Select Case ThermowellType
                    Case ThermowellTypes.LimitedSpace : Return 1.625
                End Select
                Return 0
            End Get
        End Property
#Region "Catalog"
        ''' <summary>
        ''' Letter codes come from the type's length table. A Flanged or SwiftWell length outside
        ''' its table falls through to "U" plus the number. CoalPulverizing returns the bare number,
        ''' so 4.5 gives "4.5", and other types give "U" plus the number for unlisted lengths, so 5
        ''' gives "U5".
        ''' </summary>
        Shared Function GetStemLengthCatalogSymbol(ByVal well As Thermowell) As String
            Dim dSize As Double = RoundedInchesValue(well.StemLength)

            Select Case well.ThermowellType
                Case ThermowellTypes.Flanged, ThermowellTypes.SwiftWell 'Special flanged shank lengths: A=2", B=4", C=7", D=10", E=13", F=16", G=22"
                    Select Case dSize
                        Case 2 : Return "A"
                        Case 4 : Return "B"
                        Case 7 : Return "C"
                        Case 10 : Return "D"
                        Case 13 : Return "E"
                        Case 16 : Return "F"
                        Case 22 : Return "G"
                    End Select
                Case ThermowellTypes.CoalPulverizing
                    'Coal pulverizing thermowell is treated differently since it is specified with length inches
                    Return dSize
                Case Else 'Standard lengths: B=2.5", C=4.5", D=6", E=7.5", F=10.5", G=13.5", H=16.5", I=22.5"
                    'Standard list
                    Select Case dSize
                        Case 2.5 : Return "B"
                        Case 4.5 : Return "C"
                        Case 6 : Return "D"
                        Case 7.5 : Return "E"
                        Case 10.5 : Return "F"
                        Case 13.5 : Return "G"
                        Case 16.5 : Return "H"
                        Case 22.5 : Return "I"
                    End Select
            End Select

            Return "U" & dSize
        End Function
        ''' <summary>
        ''' A "U" code is bracketed to "U[5]" before any "W" goes in front, giving "WU[5]" with plug
        ''' and chain.
        ''' </summary>
        Shared Function GetStemLengthCatalogOption(ByVal optionId As String, ByVal well As Thermowell, ByVal checkPlugAndChain As Boolean) As CatalogOption
            Dim oOption As New CatalogOption(optionId)
            Dim sCatSymbol As String = GetStemLengthCatalogSymbol(well)
            If sCatSymbol.StartsWith("U") Then sCatSymbol = "U[" & Right(sCatSymbol, sCatSymbol.Length - 1) & "]"
            If checkPlugAndChain And well.IncludePlugAndChain Then sCatSymbol = "W" & sCatSymbol
            Dim oItem As New CatalogOptionItem("StemLength", "U", sCatSymbol)
            oOption.Items.Add(oItem)

            Return oOption
        End Function
#End Region

        ''' <summary>
        ''' Flanged and SwiftWell list their seven lettered lengths, Sanitary_Capped stops at 7.5,
        ''' and all other types get the full eight; no entry here is marked standard.
        ''' </summary>
        Shared Function GetStandardStemLengthsList(ByVal unitStandard As EngineeringUtil.UnitStandards, ByVal well As Thermowell) As Dictionary(Of Double, Shenker.Library.GenericObject)
            Dim oList As New List(Of Double)
            Dim oDict As New Dictionary(Of Double, Shenker.Library.GenericObject)

            Select Case well.ThermowellType
                Case ThermowellTypes.Flanged, ThermowellTypes.SwiftWell
                    'A=2", B=4", C=7", D=10", E=13", F=16", G=22"
                    oList.Add(2) : oList.Add(4) : oList.Add(7) : oList.Add(10) : oList.Add(13) : oList.Add(16) : oList.Add(22)
                Case ThermowellTypes.Sanitary_Capped
                    oList.Add(2.5) : oList.Add(4.5) : oList.Add(6) : oList.Add(7.5)
                Case Else
                    oList.Add(2.5) : oList.Add(4.5) : oList.Add(6) : oList.Add(7.5) : oList.Add(10.5) : oList.Add(13.5) : oList.Add(16.5) : oList.Add(22.5)
            End Select

            For Each dSize As Double In oList
                oDict.Add(dSize, New Shenker.Library.GenericObject With {.Id = dSize, .Name = EngineeringUtil.GetDimensionString_Precise(unitStandard, dSize)})
            Next

            Return oDict
        End Function

        ''' <summary>
        ''' Only Socket_Weld and SwiftWell keep a separate value; for other types the getter ignores
        ''' what was stored and returns the stem length.
        ''' </summary>
        Public Property UnsupportedLength As Double
            Get
                If _thermowellType = ThermowellTypes.Socket_Weld Or _thermowellType = ThermowellTypes.SwiftWell Then
                    Return _unsupportedLength
                End If
                Return _stemLength
            End Get
            Set(value As Double)
                _unsupportedLength = value
            End Set
        End Property

        Public Property ShieldedLength As Double

        ''' <summary>
        ''' Stem plus lag plus a fixed allowance by type: 2.25 for Flanged and SwiftWell, 1.75 for
        ''' the rest, while LimitedSpace adds 1.0625 and ignores lag. Example: Threaded with a 4.5
        ''' stem and 3 lag gives 9.25; a Flanged 4 stem without lag gives 6.25.
        ''' </summary>
        Public ReadOnly Property OverallLength As Double
            Get
                Select Case _thermowellType
                    Case ThermowellTypes.Flanged, ThermowellTypes.SwiftWell
                        Return StemLength + LagExtension + 2.25
                    Case ThermowellTypes.LimitedSpace
                        Return StemLength + 1.0625
                End Select

                Return StemLength + LagExtension + 1.75
            End Get
        End Property

        Public Property RootDiameter As Double
        ''' <summary>
        ''' Zero or less counts as standard, meaning not set; a positive value must equal
        ''' StandardRootDiameter once both are rounded with RoundedInchesValue_Precise. The other
        ''' IsStandard checks in this class follow the same rule.
        ''' </summary>
        Public ReadOnly Property RootDiameterIsStandard As Boolean
            Get
                Dim dCurrent As Double = RoundedInchesValue_Precise(RootDiameter)
                Return Not (dCurrent > 0 And dCurrent <> RoundedInchesValue_Precise(StandardRootDiameter))
            End Get
        End Property
        ''' <summary>
        ''' Nested lookup by type, then shank style, then connection or flange size, with bore and
        ''' stem length splitting some cases. Combinations not in the tables reach the final Return
        ''' 0, and against a standard of 0 any positive root diameter counts as non-standard.
        ''' </summary>
        Public ReadOnly Property StandardRootDiameter As Double
            Get
                Dim dVal As Double = 0

                Select Case _thermowellType
                    Case ThermowellTypes.Socket_Weld
                        Select Case _shankStyle
                            Case ShankStyles._Step
                                Select Case _processConnectionSize
                                    Case 0.75 : Return 0.75
                                    Case 1 : Return 0.875
                                    Case 1.25 : Return 1.0
                                    Case 1.5 : Return 1.0
                                    Case 2 : Return 1.375
                                End Select
                            Case ShankStyles.Straight
                                ' Straight socket welds with the 0.26 bore get a thicker root on
                                ' stems over 2.5: a 1.0 connection gives 0.875 on a 4.5 stem but
                                ' 0.75 on exactly 2.5, since the test is strictly greater.
                                If BoreSize = 0.26 Then
                                    Select Case _processConnectionSize
                                        Case 0.75
                                            If StemLength > 2.5 Then Return 0.75
                                            Return 0.5
                                        Case 1
                                            If StemLength > 2.5 Then Return 0.875
                                            Return 0.75
                                        Case 1.25
                                            If StemLength > 2.5 Then Return 1.0625
                                            Return 0.875
                                        Case 1.5
                                            If StemLength > 2.5 Then Return 1.125
                                            Return 1.0
                                        Case 2 : Return 1.375
                                    End Select
                                Else  '0.385
                                    Select Case _processConnectionSize
                                        Case 0.75
                                            If StemLength > 2.5 Then Return 0.766
                                            Return 0.766
                                        Case 1
                                            If StemLength > 2.5 Then Return 0.875
                                            Return 0.766
                                        Case 1.25
                                            If StemLength > 2.5 Then Return 1.0625
                                            Return 0.875
                                        Case 1.5
                                            If StemLength > 2.5 Then Return 1.125
                                            Return 1.0
                                        Case 2 : Return 1.375
                                    End Select
                                End If
                            Case ShankStyles.Tapered
                                Select Case _processConnectionSize
                                    Case 0.75 : Return 0.75
                                    Case 1 : Return 1.0
                                    Case 1.25 : Return 1.125
                                    Case 1.5 : Return 1.375
                                    Case 2 : Return 1.375
                                End Select
                        End Select
                    Case ThermowellTypes.Threaded, ThermowellTypes.LimitedSpace, ThermowellTypes.CoalPulverizing
                        ' The threaded families branch on thread type. MT uses the exact keys of
                        ' its standard size list, and any other MT size, such as 1.75, gets 1.5.
                        ' SAE depends only on shank style.
                        Select Case _threadProperties.ThreadType
                            Case ThreadProperties.ThreadTypes.MT
                                Select Case _processConnectionSize
                                    Case 1.5 : Return 1.25
                                    Case 1.51 : Return 1.25
                                    Case 1.52 : Return 1.2
                                    Case Else : Return 1.5
                                End Select
                            Case ThreadProperties.ThreadTypes.SAE
                                Select Case _shankStyle
                                    Case ShankStyles._Step : Return 0.7
                                    Case ShankStyles.Straight : Return 0.5
                                    Case ShankStyles.Tapered : Return 0.7
                                End Select
                            Case Else
                                Select Case _shankStyle
                                    Case ShankStyles._Step
                                        Select Case _processConnectionSize
                                            Case 0.5 : Return 0.625
                                            Case 0.75 : Return 0.75
                                            Case 1 : Return 0.875
                                            Case 1.25 : Return 1.0
                                            Case 1.5 : Return 1.0
                                            Case 2 : Return 1.0
                                            Case 2.5 : Return 1.0
                                        End Select
                                    Case ShankStyles.Straight
                                        ' For straight NPT shanks the bore is compared exactly
                                        ' with 0.26; those entries grow on stems over 2.5, so 1.25
                                        ' gives 1.25 long and 1.0 short, while any other bore uses
                                        ' one value per size.
                                        Select Case BoreSize
                                            Case 0.26
                                                Select Case _processConnectionSize
                                                    Case 0.5
                                                        If StemLength > 2.5 Then Return 0.625
                                                        Return 0.5
                                                    Case 0.75
                                                        If StemLength > 2.5 Then Return 0.75
                                                        Return 0.5
                                                    Case 0.875 : Return 0.75
                                                    Case 1
                                                        If StemLength > 2.5 Then Return 0.875
                                                        Return 0.75
                                                    Case 1.25
                                                        If StemLength > 2.5 Then Return 1.25
                                                        Return 1.0
                                                    Case 1.5
                                                        If StemLength > 2.5 Then Return 1.5
                                                        Return 1.375
                                                    Case 2
                                                        If StemLength > 2.5 Then Return 1.5
                                                        Return 1.375
                                                    Case 2.5
                                                        If StemLength > 2.5 Then Return 1.5
                                                        Return 1.375
                                                End Select
                                            Case Else
                                                Select Case _processConnectionSize
                                                    Case 0.5 : Return 0.68
                                                    Case 0.75 : Return 0.766
                                                    Case 1 : Return 0.875
                                                    Case 1.25 : Return 1.25
                                                    Case 1.5 : Return 1.5
                                                    Case 2 : Return 1.5
                                                    Case 2.5 : Return 1.5
                                                End Select
                                        End Select
                                    Case ShankStyles.Tapered
                                        Select Case _processConnectionSize
                                            Case 0.5 : Return 0.68
                                            Case 0.75 : Return 0.875
                                            Case 1 : Return 1.0625
                                            Case 1.25 : Return 1.375
                                            Case 1.5 : Return 1.625
                                            Case 2 : Return 1.75
                                            Case 2.5 : Return 2.0
                                        End Select
                                End Select
                        End Select
                    Case ThermowellTypes.Weld_In
                        ' Weld-in shanks take the connection size itself as their root diameter.
                        Return _processConnectionSize 'Shank = process connection size
                    Case ThermowellTypes.Flanged
                        ' Flanged values depend on facing and flange size; raised and flat faces
                        ' share one table and other facings use another. Example: straight shank,
                        ' raised face, size 2 flange gives 0.75 with the 0.26 bore and 1.125
                        ' otherwise.
                        Select Case _shankStyle
                            Case ShankStyles._Step
                                Select Case _flangeProperties.Facing
                                    Case FlangeProperties.FlangeFacing.Raised, FlangeProperties.FlangeFacing.Flat
                                        Select Case _flangeProperties.Size
                                            Case 1.5 : Return 0.875
                                            Case 2 : Return 1.25
                                            Case 2.5 : Return 1.25
                                            Case Else : Return 0.75
                                        End Select
                                    Case Else : Return 0.75
                                End Select
                            Case ShankStyles.Straight
                                Select Case _flangeProperties.Facing
                                    Case FlangeProperties.FlangeFacing.Raised, FlangeProperties.FlangeFacing.Flat
                                        Select Case _flangeProperties.Size
                                            Case 0.75 : Return 0.75
                                            Case 1.75 : Return 0.75
                                            Case 2
                                                If BoreSize = 0.26 Then Return 0.75
                                                Return 1.125
                                            Case 2.5
                                                If BoreSize = 0.26 Then Return 0.75
                                                Return 1.125
                                            Case Else
                                                If BoreSize = 0.26 Then Return 0.75
                                                Return 0.875
                                        End Select
                                    Case Else
                                        Select Case _flangeProperties.Size
                                            Case 0.75 : Return 0.75
                                            Case 1.75 : Return 0.75
                                        End Select
                                        If BoreSize = 0.26 Then Return 0.75
                                        Return 0.875
                                End Select
                            Case ShankStyles.Tapered
                                Select Case _flangeProperties.Facing
                                    Case FlangeProperties.FlangeFacing.Raised, FlangeProperties.FlangeFacing.Flat
                                        Select Case _flangeProperties.Size
                                            Case 0.75 : Return 0.75
                                            Case 1.0 : Return 0.875
                                            Case 1.5 : Return 1.0625
                                            Case 1.75 : Return 1.0625
                                            Case 2 : Return 1.375
                                            Case 2.5 : Return 1.375
                                            Case Else : Return 1.375
                                        End Select
                                    Case Else
                                        Select Case _flangeProperties.Size
                                            Case 0.75 : Return 0.75
                                            Case 1.0 : Return 0.875
                                            Case Else : Return 1.0625
                                        End Select
                                End Select
                        End Select
                    Case ThermowellTypes.Sanitary_Capped
                        ' Capped straight shanks with the 0.26 bore give 0.5 when fast and 0.75
                        ' otherwise; any other bore gives 0.766.
                        Select Case _shankStyle
                            Case ShankStyles.Straight
                                If BoreSize = 0.26 Then
                                    If _shankResponse = ShankResponseOptions.Fast Then Return 0.5
                                    Return 0.75
                                Else
                                    Return 0.766
                                End If
                            Case Else
                                Return 0.75 'Rest all through 0.75, except for straight
                        End Select
                    Case ThermowellTypes.Sanitary_Weld_In
                        Return _processConnectionSize 'Shank = process connection size
                    Case ThermowellTypes.SwiftWell
                        ' SwiftWell values come from flange size and connection rating; a pair not
                        ' listed falls to 0, as with a size 1 Step shank at the 6000 rating.
                        Select Case ShankStyle
                            Case ShankStyles._Step
                                Select Case _flangeProperties.Size
                                    Case 1
                                        Select Case _swiftWellProperties.ConnectionRating
                                            Case SwiftWellProperties.ConnectionRatings._3000 : Return 0.5
                                        End Select
                                    Case 1.5
                                        Select Case _swiftWellProperties.ConnectionRating
                                            Case SwiftWellProperties.ConnectionRatings._3000 : Return 1.0
                                            Case SwiftWellProperties.ConnectionRatings._6000 : Return 0.8125
                                        End Select
                                    Case 2
                                        Select Case _swiftWellProperties.ConnectionRating
                                            Case SwiftWellProperties.ConnectionRatings._3000 : Return 1.4375
                                            Case SwiftWellProperties.ConnectionRatings._6000 : Return 1.125
                                        End Select
                                    Case 3
                                        Select Case _swiftWellProperties.ConnectionRating
                                            Case SwiftWellProperties.ConnectionRatings._3000 : Return 2.3125
                                        End Select
                                End Select
                            Case ShankStyles.Straight
                                Select Case _flangeProperties.Size
                                    Case 1
                                        Select Case _swiftWellProperties.ConnectionRating
                                            Case SwiftWellProperties.ConnectionRatings._3000 : Return 0.5
                                            Case SwiftWellProperties.ConnectionRatings._6000 : Return 0.375
                                        End Select
                                    Case 1.5
                                        Select Case _swiftWellProperties.ConnectionRating
                                            Case SwiftWellProperties.ConnectionRatings._3000 : Return 1.0
                                            Case SwiftWellProperties.ConnectionRatings._6000 : Return 0.8125
                                        End Select
                                    Case 2
                                        Select Case _swiftWellProperties.ConnectionRating
                                            Case SwiftWellProperties.ConnectionRatings._3000 : Return 1.4375
                                            Case SwiftWellProperties.ConnectionRatings._6000 : Return 1.125
                                        End Select
                                    Case 3
                                        Select Case _swiftWellProperties.ConnectionRating
                                            Case SwiftWellProperties.ConnectionRatings._3000 : Return 2.3125
                                        End Select
                                End Select
                            Case ShankStyles.Tapered
                                Select Case _flangeProperties.Size
                                    Case 1
                                        Select Case _swiftWellProperties.ConnectionRating
                                            Case SwiftWellProperties.ConnectionRatings._3000 : Return 0.5
                                        End Select
                                    Case 1.5
                                        Select Case _swiftWellProperties.ConnectionRating
                                            Case SwiftWellProperties.ConnectionRatings._3000 : Return 1.0
                                            Case SwiftWellProperties.ConnectionRatings._6000 : Return 0.8125
                                        End Select
                                    Case 2
                                        Select Case _swiftWellProperties.ConnectionRating
                                            Case SwiftWellProperties.ConnectionRatings._3000 : Return 1.4375
                                            Case SwiftWellProperties.ConnectionRatings._6000 : Return 1.125
                                        End Select
                                    Case 3
                                        Select Case _swiftWellProperties.ConnectionRating
                                            Case SwiftWellProperties.ConnectionRatings._3000 : Return 2.3125
                                        End Select
                                End Select
                        End Select
                End Select
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Sanitary_Capped uses the cap's own maximum root diameter; every other type is bounded by
        ''' the connection outside diameter.
        ''' </summary>
        Public ReadOnly Property MaxRootDiameter As Double
            Get
                'Capped thermowell max root change with fast styles
                If _thermowellType = ThermowellTypes.Sanitary_Capped Then
                    Return _sanitaryProperties.CapMaxRootDiameter
                Else
                    Return ProcessConnectionOuterDiameter()
                End If
            End Get
        End Property

        Public Property RootFillet As Double
        ''' <summary>
        ''' Only Flanged has a positive standard fillet, 0.1875; for other types any positive fillet
        ''' is non-standard and adds a root fillet detail to the shank code.
        ''' </summary>
        Public ReadOnly Property RootFilletIsStandard As Boolean
            Get
                Dim dCurrent As Double = RoundedInchesValue_Precise(RootFillet)
                Return Not (dCurrent > 0 And dCurrent <> RoundedInchesValue_Precise(StandardRootFillet))
            End Get
        End Property
        Public ReadOnly Property StandardRootFillet As Double
            Get
                Select Case _thermowellType
                    Case ThermowellTypes.Flanged : Return 0.1875
                End Select
                Return 0.0
            End Get
        End Property

        ''' <summary>
        ''' Half the radial gap left after subtracting the root diameter and 1/32, never below 3/32.
        ''' Example: thread root diameter 1.0 and root 0.75 give (1.0 − 0.75 − 0.03125) / 2 = 0.109.
        ''' Socket welds measure from the nominal connection size, Flanged and SwiftWell use a fixed
        ''' 0.1875, and other types give 0.
        ''' </summary>
        Public ReadOnly Property ActualRootFillet As Double
            Get
                Dim dVal As Double = 0
                Select Case _thermowellType
                    Case ThermowellTypes.Flanged, ThermowellTypes.SwiftWell
                        dVal = 0.1875
                    Case ThermowellTypes.Threaded, ThermowellTypes.LimitedSpace, ThermowellTypes.CoalPulverizing
                        Dim dThreadRootDiameter As Double = ThreadProperties.GetThreadRootDiameter(_threadProperties)
                        dVal = ((dThreadRootDiameter - Me.RootDiameter) - (1 / 32)) / 2
                        If dVal < (3 / 32) Then dVal = (3 / 32)
                    Case ThermowellTypes.Socket_Weld
                        dVal = ((Me._processConnectionSize - Me.RootDiameter) - (1 / 32)) / 2
                        If dVal < (3 / 32) Then dVal = (3 / 32)
                End Select
                Return dVal
            End Get
        End Property

        ''' <summary>
        ''' One fixed limit of 0.75 for every type.
        ''' </summary>
        Public ReadOnly Property MaxRootFillet As Double
            Get
                Return 0.75
            End Get
        End Property

        Public Property TipDiameter As Double
        Public ReadOnly Property TipDiameterIsStandard As Boolean
            Get
                Dim dCurrent As Double = RoundedInchesValue_Precise(TipDiameter)
                Return Not (dCurrent > 0 And dCurrent <> RoundedInchesValue_Precise(StandardTipDiameter))
            End Get
        End Property
        ''' <summary>
        ''' A straight shank has the same tip as root, so the root table answers before the type is
        ''' examined; other styles use the tables below, and unmatched combinations return 0.
        ''' </summary>
        Public ReadOnly Property StandardTipDiameter As Double
            Get
                If _shankStyle = ShankStyles.Straight Then Return StandardRootDiameter

                Select Case _thermowellType
                    Case ThermowellTypes.Socket_Weld
                        Select Case _shankStyle
                            Case ShankStyles.Tapered
                                Select Case _processConnectionSize
                                    Case 1.25
                                        If BoreSize = 0.26 Then Return 0.766
                                        Return 0.875
                                    Case 1.5 : Return 0.875
                                    Case 2 : Return 0.875
                                    Case 0.75 : Return 0.625
                                    Case Else
                                        If BoreSize = 0.26 Then Return 0.625
                                        Return 0.766
                                End Select
                            Case ShankStyles._Step
                                Select Case _processConnectionSize
                                    Case 0.75 : Return 0.5
                                    Case 1 : Return 0.5
                                    Case 1.25 : Return 0.5
                                    Case 1.5 : Return 0.5
                                    Case 2 : Return 0.875
                                End Select
                        End Select
                    ' Threaded tips: MT tapered is 1.0 and MT step follows its size keys; SAE
                    ' depends only on style; NPT tapered depends on bore and size, and NPT step is
                    ' always 0.5.
                    Case ThermowellTypes.Threaded, ThermowellTypes.LimitedSpace, ThermowellTypes.CoalPulverizing
                        Select Case _threadProperties.ThreadType
                            Case ThreadProperties.ThreadTypes.MT
                                Select Case _shankStyle
                                    Case ShankStyles.Tapered : Return 1.0
                                    Case ShankStyles._Step
                                        Select Case _processConnectionSize
                                            Case 1.5 : Return 0.5
                                            Case 1.51 : Return 0.5
                                            Case 1.52 : Return 0.5
                                            Case 1.6875 : Return 0.875
                                            Case 1.75 : Return 0.875
                                        End Select
                                End Select
                            Case ThreadProperties.ThreadTypes.SAE
                                Select Case _shankStyle
                                    Case ShankStyles.Tapered : Return 0.625
                                    Case ShankStyles._Step : Return 0.5
                                End Select
                            Case Else
                                Select Case _shankStyle
                                    Case ShankStyles.Tapered
                                        Select Case BoreSize
                                            Case 0.26
                                                Select Case _processConnectionSize
                                                    Case 0.5 : Return 0.625
                                                    Case 0.75 : Return 0.625
                                                    Case 1 : Return 0.625
                                                    Case 1.25 : Return 0.875
                                                    Case 1.5 : Return 1.125
                                                    Case 2 : Return 1.125
                                                    Case 2.5 : Return 1.25
                                                End Select
                                            Case Else
                                                Select Case _processConnectionSize
                                                    Case 0.5 : Return 0.625
                                                    Case 0.75 : Return 0.766
                                                    Case 1 : Return 0.766
                                                    Case 1.25 : Return 1.0
                                                    Case 1.5 : Return 1.25
                                                    Case 2 : Return 1.25
                                                    Case 2.5 : Return 1.25
                                                End Select
                                        End Select
                                    Case ShankStyles._Step
                                        Return 0.5
                                End Select
                        End Select
                    Case ThermowellTypes.Weld_In
                        ' Weld-in tips step down with connection size: above 1 gives 0.875,
                        ' exactly 1 gives 0.625, 0.75 gives 0.5 or 0.625 by bore, other sizes
                        ' above 0.5 give 0.5, and 0.5 or less gives 0.375.
                        If Me._processConnectionSize > 1 Then Return 0.875
                        If Me._processConnectionSize = 1 Then Return 0.625
                        If Me._processConnectionSize = 0.75 Then
                            If BoreSize = 0.26 Then Return 0.5
                            Return 0.625
                        End If
                        If Me._processConnectionSize > 0.5 Then Return 0.5
                        Return 0.375
                    ' Flanged straight shanks were answered by the root table, so only Step and
                    ' Tapered appear here, again split by facing and flange size.
                    Case ThermowellTypes.Flanged
                        Select Case _shankStyle
                            Case ShankStyles._Step
                                Select Case _flangeProperties.Facing
                                    Case FlangeProperties.FlangeFacing.Raised, FlangeProperties.FlangeFacing.Flat
                                        Select Case _flangeProperties.Size
                                            Case 1.5 : Return 0.5
                                            Case 2 : Return 0.875
                                            Case 2.5 : Return 0.875
                                            Case Else : Return 0.5
                                        End Select
                                    Case Else : Return 0.5
                                End Select
                            Case ShankStyles.Tapered
                                Select Case _flangeProperties.Facing
                                    Case FlangeProperties.FlangeFacing.Raised, FlangeProperties.FlangeFacing.Flat
                                        Select Case _flangeProperties.Size
                                            Case 0.75 : Return 0.625
                                            Case 1
                                                If BoreSize = 0.26 Then Return 0.625
                                                Return 0.766
                                            Case 1.5
                                                If BoreSize = 0.26 Then Return 0.625
                                                Return 0.766
                                            Case 1.75 : Return 0.625
                                            Case 2
                                                If BoreSize = 0.26 Then Return 0.875
                                                Return 1.0
                                            Case 2.5
                                                If BoreSize = 0.26 Then Return 0.875
                                                Return 1.0
                                            Case Else
                                                If BoreSize = 0.26 Then Return 0.875
                                                Return 1.0
                                        End Select
                                    Case Else
                                        Select Case _flangeProperties.Size
                                            Case 0.75 : Return 0.625
                                            Case 1.75 : Return 0.625
                                            Case Else
                                                If BoreSize = 0.26 Then Return 0.625
                                                Return 0.766
                                        End Select
                                End Select
                        End Select
                    ' Capped wells: Step gives 0.5 and Tapered gives 0.5 with the 0.26 bore or
                    ' 0.625 otherwise; straight was already answered by the root table.
                    Case ThermowellTypes.Sanitary_Capped
                        Select Case _shankStyle
                            Case ShankStyles._Step
                                Return 0.5
                            Case ShankStyles.Tapered
                                If BoreSize = 0.26 Then Return 0.5
                                Return 0.625
                        End Select
                    Case ThermowellTypes.Sanitary_Weld_In
                        If Me._processConnectionSize > 1 Then Return 0.875
                        If Me._processConnectionSize = 1 Then Return 0.625
                        If Me._processConnectionSize = 0.75 Then
                            If BoreSize = 0.26 Then Return 0.5
                            Return 0.625
                        End If
                        If Me._processConnectionSize > 0.5 Then Return 0.5
                        Return 0.375
                    Case ThermowellTypes.SwiftWell
                        ' SwiftWell step tips are always 0.5; tapered tips follow flange size and
                        ' rating, with unlisted pairs falling to 0.
                        Select Case ShankStyle
                            Case ShankStyles._Step
                                Return 0.5
                            Case ShankStyles.Tapered
                                Select Case _flangeProperties.Size
                                    Case 1
                                        Select Case _swiftWellProperties.ConnectionRating
                                            Case SwiftWellProperties.ConnectionRatings._3000 : Return 0.475
                                        End Select
                                    Case 1.5
                                        Select Case _swiftWellProperties.ConnectionRating
                                            Case SwiftWellProperties.ConnectionRatings._3000 : Return 0.625
                                            Case SwiftWellProperties.ConnectionRatings._6000 : Return 0.625
                                        End Select
                                    Case 2
                                        Select Case _swiftWellProperties.ConnectionRating
                                            Case SwiftWellProperties.ConnectionRatings._3000 : Return 0.875
                                            Case SwiftWellProperties.ConnectionRatings._6000 : Return 0.625
                                        End Select
                                    Case 3
                                        Select Case _swiftWellProperties.ConnectionRating
                                            Case SwiftWellProperties.ConnectionRatings._3000 : Return 0.875
                                        End Select
                                End Select
                        End Select
                End Select
                Return 0
            End Get
        End Property
        ''' <summary>
        ''' The same two tips for every well, 0.5 (marked standard) and 7/8; the list depends on
        ''' neither type nor shank.
        ''' </summary>
        Shared Function GetStandardTipDiametersList(ByVal unitStandard As EngineeringUtil.UnitStandards) As Dictionary(Of Double, Shenker.Library.GenericObject)
            Dim oList As New List(Of Double)
            Dim oDict As New Dictionary(Of Double, Shenker.Library.GenericObject)

            oList.Add(0.5)
            oList.Add(7 / 8)

            For Each dSize As Double In oList
                Dim sStd As String = If(dSize = 0.5, " (Std)", String.Empty)
                oDict.Add(dSize, New Shenker.Library.GenericObject With {.Id = dSize, .Name = EngineeringUtil.GetDimensionString_Precise(unitStandard, dSize) & sStd})
            Next

            Return oDict
        End Function

        Public Property TipThickness As Double
        Public ReadOnly Property TipThicknessIsStandard As Boolean
            Get
                Dim dCurrent As Double = RoundedInchesValue_Precise(TipThickness)
                Return Not (dCurrent > 0 And dCurrent <> RoundedInchesValue_Precise(StandardTipThickness))
            End Get
        End Property
        ''' <summary>
        ''' CoalPulverizing 0.5, LimitedSpace 3/16, every other type 0.25.
        ''' </summary>
        Public ReadOnly Property StandardTipThickness As Double
            Get
                Select Case ThermowellType
                    Case ThermowellTypes.CoalPulverizing : Return 0.5
                    Case ThermowellTypes.LimitedSpace : Return 3 / 16
                    Case Else : Return 0.25
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Half the difference of tip diameter and bore: tip 0.5 with bore 0.26 gives 0.12; if
        ''' either is unset the result is 0.
        ''' </summary>
        Public ReadOnly Property WallThicknessAtTip As Double
            Get
                If Me.TipDiameter > 0 And Me.BoreSize > 0 Then
                    Return (Me.TipDiameter - Me.BoreSize) / 2
                Else
                    Return 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Compared against one fixed standard of 2.5 for every type; GetShankStyleCatalogSymbol
        ''' checks it only for Step shanks.
        ''' </summary>
        Public Property StepLength As Double
        Public ReadOnly Property StepLengthIsStandard As Boolean
            Get
                Dim dCurrent As Double = RoundedInchesValue_Precise(StepLength)
                Return Not (dCurrent > 0 And dCurrent <> RoundedInchesValue_Precise(StandardStepLength))
            End Get
        End Property
        Public ReadOnly Property StandardStepLength As Double
            Get
                Return GetStandardStepLength()
            End Get
        End Property

        Public Shared Function GetStandardStepLength() As Double
            Return 2.5
        End Function

        ''' <summary>
        ''' For Step shanks: half the root-to-tip difference less 1/32, raised to 3/32 when positive
        ''' but smaller. Example: root 0.875 and tip 0.5 give (0.375 − 0.03125) / 2 = 0.171875.
        ''' </summary>
        Public ReadOnly Property StepFillet As Double
            Get
                Dim dFillet As Double = 0
                If _shankStyle = ShankStyles._Step And Me.RootDiameter > 0 And Me.TipDiameter > 0 And Me.RootDiameter >= Me.TipDiameter Then dFillet = ((Me.RootDiameter - Me.TipDiameter) - (1 / 32)) / 2

                'Minumum fillet can be 3/32"
                If dFillet > 0 And dFillet < (3 / 32) Then dFillet = (3 / 32)

                Return dFillet
            End Get
        End Property

        Public Property Thread As ThreadProperties
            Get
                Return _threadProperties
            End Get
            Set(value As ThreadProperties)
                _threadProperties = value
            End Set
        End Property

        ''' <summary>
        ''' Setting the flange also hands the same object to the SwiftWell sub-object, so both read
        ''' one flange; the SwiftWell sub-object must exist.
        ''' </summary>
        Public Property Flange As FlangeProperties
            Set(value As FlangeProperties)
                _flangeProperties = value
                _swiftWellProperties.Flange = value
            End Set
            Get
                Return _flangeProperties
            End Get
        End Property

        Public Property Sanitary As SanitaryProperties
            Get
                Return _sanitaryProperties
            End Get
            Set(value As SanitaryProperties)
                _sanitaryProperties = value
            End Set
        End Property

        Public Property SwiftWell As SwiftWellProperties
            Get
                Return _swiftWellProperties
            End Get
            Set(value As SwiftWellProperties)
                _swiftWellProperties = value
            End Set
        End Property

        ''' <summary>
        ''' Items are added in order: the tag item when withTagging is set, then the user's selected
        ''' options, then a custom options item. When the tag symbol is "X" and custom options text
        ''' exists, that text is appended to the tag description instead, and the separate custom
        ''' item is skipped so it is not listed twice.
        ''' </summary>
        Shared Function GetThermowellOptionsCatalogOption(ByVal optionId As String, ByVal well As Thermowell, ByVal withTagging As Boolean) As CatalogOption
            Dim oOption As New CatalogOption(optionId)
            Dim sCustomOpts As String = Trim(well.CustomOptions)
            Dim bCustomOptsCovered As Boolean = False

            'Catalog tagging
            If withTagging Then
                Dim oTagItem As CatalogOptionItem = AssemblyItemTaggingProperties.GetTagTypeCatalogOptionItem(well.TaggingProperties.TagType, well.TaggingProperties.OtherTagType)
                If oTagItem.CatalogSymbol = "X" And Not String.IsNullOrEmpty(sCustomOpts) Then
                    oTagItem.Description &= ", Custom Options=" & sCustomOpts
                    bCustomOptsCovered = True
                End If
                oOption.Items.Add(oTagItem)
            End If


            For Each oItem As CatalogOptionItem In well.SelectedOptions
                oOption.Items.Add(oItem)
            Next

            'Custom options catalog option
            If Not bCustomOptsCovered Then
                Dim oCustOptCOItem As CatalogOptionItem = AssemblyItem.GetCustomOptionsCatalogOptionItem(well)
                If oCustOptCOItem IsNot Nothing Then oOption.Items.Add(oCustOptCOItem)
            End If

            Return oOption
        End Function

        ''' <summary>
        ''' MTR and the PTC19.3 calculation go to every type but CoalPulverizing and
        ''' Sanitary_SlimWell, with PTC19.3 also withheld from LimitedSpace. Capped and weld-in
        ''' sanitary wells add six certificates and tests, and SlimWell adds its own nine. Within
        ''' each type's list the codes and symbols are unique, so a lookup by code finds one item.
        ''' </summary>
        Shared Function GetThermowellOptions(ByVal thermowellType As ThermowellTypes, ByVal sorted As Boolean) As List(Of CatalogOptionItem)
            Dim oOptions As New List(Of CatalogOptionItem)

            'Creating a subset of options that are specific to the type of thermowell
            If (thermowellType <> ThermowellTypes.CoalPulverizing And thermowellType <> ThermowellTypes.Sanitary_SlimWell) Then
                oOptions.Add(New CatalogOptionItem With {.SortIndex = 1, .SelectionGroup = 1, .GroupName = "Documentation/Certifications", .CatalogSymbol = "M", .Code = "MTR", .Name = "Material Test Report (MTR)"})
                ' The equality result is compared with False, so this holds for every type except
                ' LimitedSpace.
                If thermowellType = ThermowellTypes.LimitedSpace = False Then 'Limited space does not include PTC 19.3 calculation
                    oOptions.Add(New CatalogOptionItem With {.SortIndex = 2, .SelectionGroup = 2, .GroupName = "Documentation/Certifications", .CatalogSymbol = "W", .Code = "PTC19.3", .Name = "Premium SwiftyCalc ASME 19.3TW Calculation"})
                End If
            End If


            If thermowellType = ThermowellTypes.Sanitary_Capped Or thermowellType = ThermowellTypes.Sanitary_Weld_In Then
                'Sanitary Capped/WeldIn Thermowell specific options: Electro Polish, No animal derivative
                '----------------------------------------------------------------------------------------
                oOptions.Add(New CatalogOptionItem With {.SortIndex = 100, .SelectionGroup = 100, .GroupName = "Documentation/Certifications", .CatalogSymbol = "P", .Code = "HSTEST_INT", .Name = "Internal Hydrostatic Pressure Test"})
                oOptions.Add(New CatalogOptionItem With {.SortIndex = 102, .SelectionGroup = 102, .GroupName = "Documentation/Certifications", .CatalogSymbol = "S", .Code = "CERT_SF", .Name = "Surface Finish Certificate"})

                oOptions.Add(New CatalogOptionItem With {.SortIndex = 103, .SelectionGroup = 103, .GroupName = "Documentation/Certifications", .CatalogSymbol = "E", .Code = "CERT_EP", .Name = "Certificate of Electropolish"})
                oOptions.Add(New CatalogOptionItem With {.SortIndex = 104, .SelectionGroup = 104, .GroupName = "Documentation/Certifications", .CatalogSymbol = "A", .Code = "CERT_NADM", .Name = "Certificate of No Animal Derived Material (ADM)"})
                oOptions.Add(New CatalogOptionItem With {.SortIndex = 105, .SelectionGroup = 105, .GroupName = "Documentation/Certifications", .CatalogSymbol = "N", .Code = "CERT_NPC", .Name = "Certificate of No Polishing Compounds"})
                oOptions.Add(New CatalogOptionItem With {.SortIndex = 106, .SelectionGroup = 106, .GroupName = "Documentation/Certifications", .CatalogSymbol = "O", .Code = "CERT_O2", .Name = "Certificate of Cleaned for Oxygen Service"})

            ElseIf thermowellType = ThermowellTypes.Sanitary_SlimWell Then
                'Sanitary Slim-Well (jacket) Thermowell
                '----------------------------------------------------------------------------------------
                oOptions.Add(New CatalogOptionItem With {.SortIndex = 100, .SelectionGroup = 100, .GroupName = "Documentation/Certifications", .CatalogSymbol = "M", .Code = "MTR", .Name = "Material Test Report (MTR) for Wetted Parts"})
                oOptions.Add(New CatalogOptionItem With {.SortIndex = 101, .SelectionGroup = 101, .GroupName = "Documentation/Certifications", .CatalogSymbol = "D", .Code = "DPE", .Name = "Dye Penetrant Testing"})
                oOptions.Add(New CatalogOptionItem With {.SortIndex = 102, .SelectionGroup = 102, .GroupName = "Documentation/Certifications", .CatalogSymbol = "P", .Code = "HSTEST_INT", .Name = "Internal hydrostatic Pressure Test"})
                oOptions.Add(New CatalogOptionItem With {.SortIndex = 103, .SelectionGroup = 103, .GroupName = "Documentation/Certifications", .CatalogSymbol = "U", .Code = "XRAY", .Name = "X-Ray Examination"})
                oOptions.Add(New CatalogOptionItem With {.SortIndex = 104, .SelectionGroup = 104, .GroupName = "Documentation/Certifications", .CatalogSymbol = "S", .Code = "CERT_SURF", .Name = "Surface Finish Certificate"})
                oOptions.Add(New CatalogOptionItem With {.SortIndex = 105, .SelectionGroup = 105, .GroupName = "Documentation/Certifications", .CatalogSymbol = "E", .Code = "CERT_EP", .Name = "Certificate of Electropolish"})
                oOptions.Add(New CatalogOptionItem With {.SortIndex = 106, .SelectionGroup = 106, .GroupName = "Documentation/Certifications", .CatalogSymbol = "A", .Code = "CERT_NADM", .Name = "Certificate of No Animal Derived Material (ADM)"})
                oOptions.Add(New CatalogOptionItem With {.SortIndex = 107, .SelectionGroup = 107, .GroupName = "Documentation/Certifications", .CatalogSymbol = "N", .Code = "CERT_NPC", .Name = "Certificate of No Polishing Compounds"})
                oOptions.Add(New CatalogOptionItem With {.SortIndex = 108, .SelectionGroup = 108, .GroupName = "Documentation/Certifications", .CatalogSymbol = "O", .Code = "CERT_O2", .Name = "Certificate of Cleaned for Oxygen Service"})

            End If

            ' Sorting is optional; the insertion order already rises by SortIndex for each type.
            If sorted Then oOptions.Sort(Function(x, y) x.SortIndex.CompareTo(y.SortIndex))

            Return oOptions
        End Function

        ''' <summary>
        ''' Rebuilds the unsorted list on each call and finds the item by its Code, such as "MTR".
        ''' </summary>
        Shared Function GetThermowellOption(ByVal thermowellType As ThermowellTypes, ByVal optionItemCode As String) As CatalogOptionItem
            Return CatalogOption.GetCatalogOptionItemByCode(GetThermowellOptions(thermowellType, False), optionItemCode)
        End Function

        'Matching Sensor
        Public ReadOnly Property MatchingSensorLength(ByVal matchingSensor As StandardSensor) As Double
            Get
                ' The overall length less the tip thickness, plus 0.75 and the thread length for
                ' MT-threaded wells, plus the attaching device length; with no stem set only the
                ' device length counts, and the result is never negative. Example: Threaded NPT
                ' with a 4.5 stem, 3 lag and 0.25 tip gives 9.0 before the device.
                Dim dLen As Double = 0

                If _stemLength > 0 Then
                    'Base length should be well's overall length minus the tip length
                    dLen = Me.OverallLength - Me._tipThickness

                    If _thermowellType = ThermowellTypes.Threaded AndAlso _threadProperties.ThreadType = ThreadProperties.ThreadTypes.MT Then
                        dLen += (0.75 + _threadProperties.ThreadLength)
                    End If
                End If

                ' A bimetal sensor whose connection style is not adjustable has its attaching
                ' device switched to the standard spring-loaded type before its length is read, so
                ' this getter changes the sensor passed in.
                If matchingSensor.SensorType = ISensor.SensorTypes.Bimetal AndAlso matchingSensor.Bimetal.ConnectionStyleIsAdjustable = False Then matchingSensor.AttachingDevice.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Std
                dLen += AttachingDeviceProperties.GetAttachingDeviceLength(matchingSensor.AttachingDevice)

                Return If(dLen > 0D, dLen, 0D)
            End Get
        End Property
        ''' <summary>
        ''' The shorter overloads pass Unknown and False, which always gives the bore less 0.01.
        ''' </summary>
        Public ReadOnly Property MatchingSensorDiameter As Double
            Get
                Return MatchingSensorDiameter(ISensor.SensorTypes.Unknown)
            End Get
        End Property
        Public ReadOnly Property MatchingSensorDiameter(ByVal sensorType As ISensor.SensorTypes) As Double
            Get
                Return MatchingSensorDiameter(sensorType, False)
            End Get
        End Property
        ''' <summary>
        ''' A positive bore must be cleared by 0.01: 0.26 gives 0.25 and 0.385 gives 0.375. With
        ''' preferStandard and a known sensor type, the first standard diameter in the list's order
        ''' that parses and fits under that limit is returned instead. A bore of zero or less gives
        ''' 0.
        ''' </summary>
        Public ReadOnly Property MatchingSensorDiameter(ByVal sensorType As ISensor.SensorTypes, ByVal preferStandard As Boolean) As Double
            Get
                If _boreSize > 0 Then
                    If _boreSize = 0.393 Then Return 0.375

                    If preferStandard Then
                        If sensorType <> ISensor.SensorTypes.Unknown Then
                            For Each oItem As Shenker.Library.GenericObject In StandardSensor.GetStandardDiametersList(sensorType, EngineeringUtil.UnitStandards.Metric, 0, _boreSize - 0.01, Nothing, False)
                                Dim dSens As Double = Shenker.Library.Utilities.TextUtil.ParseDbl(oItem.Id, Double.NaN)
                                If Not Double.IsNaN(dSens) Then
                                    If dSens <= (_boreSize - 0.01) Then
                                        Return dSens
                                    End If
                                End If
                            Next
                        End If
                    End If

                    Return _boreSize - 0.01
                End If
                Return 0
            End Get
        End Property
#End Region

        ''' <summary>
        ''' One catalog identity for all thermowells; the type detail travels in the options.
        ''' </summary>
        Public Overrides Function GetCatalogInfo() As CatalogInfo
            Return New CatalogInfo("WL", "5", "Thermowell")
        End Function

        ''' <summary>
        ''' The type option always comes first as "1", and the rest are numbered in order per type.
        ''' One option per type gets the plug-and-chain "W": shank style for Flanged and
        ''' Sanitary_Capped, stem length for Sanitary_Weld_In and CoalPulverizing, connection size
        ''' for the threaded, socket and weld-in group, material for LimitedSpace. SlimWell,
        ''' SwiftWell and Unknown get only the type option.
        ''' </summary>
        Public Overrides Function GetCatalogOptions() As List(Of CatalogOption)
            Dim oWell As Thermowell = Me
            Dim oList As New List(Of CatalogOption)
            oList.Add(GetTypeCatalogOption("1", oWell))
            Select Case oWell.ThermowellType
                Case ThermowellTypes.Flanged
                    oList.Add(GetShankStyleCatalogOption("2", oWell, True))
                    oList.Add(GetBoreSizeCatalogOption("3", oWell))
                    oList.Add(GetStemLengthCatalogOption("4", oWell, False))
                    oList.Add(GetLagExtensionCatalogOption("5", oWell))
                    oList.Add(GetMaterialCatalogOption("6", oWell, False))
                    oList.Add(FlangeProperties.GetSizeCatalogOption("7", oWell.Flange))
                    oList.Add(FlangeProperties.GetPressureRatingCatalogOption("8", oWell.Flange))
                    oList.Add(FlangeProperties.GetFacingCatalogOption("9", oWell.Flange))
                    oList.Add(FlangeProperties.GetMaterialCatalogOption("10", oWell.Flange))
                    oList.Add(GetThermowellOptionsCatalogOption("11", oWell, True))
                Case ThermowellTypes.Sanitary_Capped
                    oList.Add(GetShankStyleCatalogOption("2", oWell, True))
                    oList.Add(GetBoreSizeCatalogOption("3", oWell))
                    oList.Add(GetStemLengthCatalogOption("4", oWell, False))
                    oList.Add(GetLagExtensionCatalogOption("5", oWell))
                    oList.Add(SanitaryProperties.GetCapSizeCatalogOption("6", oWell.Sanitary))
                    oList.Add(SanitaryProperties.GetCapStyleCatalogOption("7", oWell.Sanitary))
                    oList.Add(GetMaterialCatalogOption("8", oWell, False))
                    oList.Add(SanitaryProperties.GetPolishCatalogOption("9", oWell.Sanitary))
                    ' Sanitary types list the tag as its own option and pass withTagging False to
                    ' the options item, while Flanged and the threaded group fold the tag into
                    ' that item.
                    oList.Add(AssemblyItemTaggingProperties.GetTagTypeCatalogOption("10", oWell.TaggingProperties.TagType, oWell.TaggingProperties.OtherTagType))
                    oList.Add(GetThermowellOptionsCatalogOption("11", oWell, False))
                Case ThermowellTypes.Sanitary_Weld_In
                    oList.Add(GetStemLengthCatalogOption("2", oWell, True))
                    oList.Add(GetMaterialCatalogOption("3", oWell, False))
                    oList.Add(GetBoreSizeCatalogOption("4", oWell))
                    oList.Add(GetLagExtensionCatalogOption("5", oWell))
                    oList.Add(AssemblyItemTaggingProperties.GetTagTypeCatalogOption("6", oWell.TaggingProperties.TagType, oWell.TaggingProperties.OtherTagType))
                    oList.Add(GetThermowellOptionsCatalogOption("7", oWell, False))
                Case ThermowellTypes.Sanitary_SlimWell
                Case ThermowellTypes.Threaded, ThermowellTypes.Socket_Weld, ThermowellTypes.Weld_In
                    oList.Add(GetProcessConnectionSizeCatalogOption("2", oWell, True))
                    oList.Add(GetShankStyleCatalogOption("3", oWell, False))
                    oList.Add(GetProcessEngagementCatalogOption("4", oWell))
                    oList.Add(GetBoreSizeCatalogOption("5", oWell))
                    oList.Add(GetStemLengthCatalogOption("6", oWell, False))
                    oList.Add(GetLagExtensionCatalogOption("7", oWell))
                    oList.Add(GetMaterialCatalogOption("8", oWell, False))
                    oList.Add(GetThermowellOptionsCatalogOption("9", oWell, True))
                Case ThermowellTypes.LimitedSpace
                    oList.Add(GetMaterialCatalogOption("2", oWell, True))
                    oList.Add(GetThermowellOptionsCatalogOption("3", oWell, True))
                Case ThermowellTypes.CoalPulverizing
                    oList.Add(GetStemLengthCatalogOption("2", oWell, True))
                    oList.Add(GetProcessConnectionSizeCatalogOption("3", oWell, False))
                    oList.Add(GetLagExtensionCatalogOption("4", oWell))
            End Select
            Return oList
        End Function

        ''' <summary>
        ''' Joins parts with "; ": type with any plug-and-chain note, material and shank, stem
        ''' length in the display units, the thread, flange or sanitary description by type, and the
        ''' sensor connection as "IC=". An Unknown type gives an empty string.
        ''' </summary>
        Public Overrides ReadOnly Property Description(ByVal displaySettings As DisplaySettings) As String
            Get
                Dim oList As New List(Of String)
                If ThermowellType <> ThermowellTypes.Unknown Then
                    oList.Add(GetTypeString(ThermowellType) & " Thermowell" & If(IncludePlugAndChain, " w/ Plug & Chain", String.Empty))
                    If ShankStyle <> ShankStyles.Unknown Then oList.Add(Material.Name & " " & GetShankStyleString(ShankStyle) & If(ShankResponse = ShankResponseOptions.Fast, " (Fast)", String.Empty) & " Shank")
                    oList.Add("(U) Length=" & EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, StemLength))
                    Select Case ThermowellType
                        Case ThermowellTypes.Threaded, ThermowellTypes.LimitedSpace, ThermowellTypes.CoalPulverizing
                            oList.Add(Thread.Description)
                        Case ThermowellTypes.Flanged
                            oList.Add("Flange[" & Flange.Description & "]")
                        Case ThermowellTypes.Sanitary_Capped, ThermowellTypes.Sanitary_Weld_In
                            oList.Add(Sanitary.Description)
                    End Select
                    oList.Add("IC=" & GetSensorConnectionTypeString(Me))
                End If
                Dim sDesc As String = Shenker.Library.Utilities.TextUtil.JoinFromListOfString(oList, "; ")
                Return sDesc
            End Get
        End Property

        ''' <summary>
        ''' Every constructor ends in the three-argument one, which creates the material and the
        ''' sub-objects that the property setters write into.
        ''' </summary>
        Public Sub New()
            Me.New(0)
        End Sub
        Public Sub New(ByVal id As Integer)
            Me.New(id, String.Empty)
        End Sub
        Public Sub New(ByVal id As Integer, ByVal name As String)
            MyBase.New(id, name)

            _material = New Material
            _flangeProperties = New FlangeProperties
            _threadProperties = New ThreadProperties
            _sanitaryProperties = New SanitaryProperties
            _swiftWellProperties = New SwiftWellProperties
        End Sub

#Region "Serialization"
        ''' <summary>
        ''' XmlIgnore keeps the JSON graph out of XML serialization; the getter uses an empty key
        ''' prefix.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()> _
        Public Overrides ReadOnly Property ObjectGraph As Newtonsoft.Json.Linq.JObject
            Get
                Return Me.ObjectGraph(String.Empty)
            End Get
        End Property
        ''' <summary>
        ''' Extends the base graph with every key prefixed. ConfigurationType and ShankResponse are
        ''' written only when not at their defaults, which FillFromObjectGraph restores when they
        ''' are absent. The type's sub-object graph is stored under the prefix plus the sub-object's
        ''' class name.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As Newtonsoft.Json.Linq.JObject
            Get
                Dim jObj As Newtonsoft.Json.Linq.JObject = MyBase.ObjectGraph(keyPrefix)

                If Me.ConfigurationType <> ConfigurationTypes.Standard Then
                    jObj(keyPrefix & "ConfigurationType") = Me.ConfigurationType.ToString
                End If
                jObj(keyPrefix & "ThermowellType") = Me.ThermowellType.ToString
                'We need to serialize additional data based on the type of thermowell selected
                Select Case _thermowellType
                    Case ThermowellTypes.Threaded, ThermowellTypes.LimitedSpace, ThermowellTypes.CoalPulverizing : jObj(keyPrefix & Me.Thread.GetType.Name) = Me.Thread.ObjectGraph(keyPrefix)
                    Case ThermowellTypes.Flanged : jObj(keyPrefix & Me.Flange.GetType.Name) = Me.Flange.ObjectGraph(keyPrefix)
                    Case ThermowellTypes.Socket_Weld 'ok
                    Case ThermowellTypes.Sanitary_Capped : jObj(keyPrefix & Me.Sanitary.GetType.Name) = Me.Sanitary.ObjectGraph(keyPrefix)
                    Case ThermowellTypes.Sanitary_Weld_In : jObj(keyPrefix & Me.Sanitary.GetType.Name) = Me.Sanitary.ObjectGraph(keyPrefix)
                    Case ThermowellTypes.SwiftWell : jObj(keyPrefix & Me.SwiftWell.GetType.Name) = Me.SwiftWell.ObjectGraph(keyPrefix)
                End Select
                jObj(keyPrefix & "ShankStyle") = Me.ShankStyle.ToString
                If Me.ShankResponse <> Thermowell.ShankResponseOptions.Standard Then
                    jObj(keyPrefix & "ShankResponse") = Me.ShankResponse.ToString
                End If
                jObj(keyPrefix & "ShankStyle") = Me.ShankStyle.ToString
                jObj(keyPrefix & "WellMaterial") = Me.Material.ObjectGraph(False)
                jObj(keyPrefix & "SensorConnectionType") = Me.SensorConnectionType.ToString
                ' SlimWell stores WellDiameter in place of ProcessConnectionSize, so loading such
                ' a graph yields a connection size of 0.
                If _thermowellType = ThermowellTypes.Sanitary_SlimWell Then
                    jObj(keyPrefix & "WellDiameter") = WellDiameter
                Else
                    jObj(keyPrefix & "ProcessConnectionSize") = Me.ProcessConnectionSize
                End If
                jObj(keyPrefix & "BoreSize") = Me.BoreSize
                jObj(keyPrefix & "StemLength") = Me.StemLength
                jObj(keyPrefix & "LagExtension") = Me.LagExtension

                jObj(keyPrefix & "RootDiameter") = Me.RootDiameter
                jObj(keyPrefix & "RootFillet") = Me.RootFillet
                jObj(keyPrefix & "TipDiameter") = Me.TipDiameter
                jObj(keyPrefix & "TipThickness") = Me.TipThickness
                jObj(keyPrefix & "StepLength") = Me.StepLength
                jObj(keyPrefix & "PlugAndChain") = Me.IncludePlugAndChain
                jObj(keyPrefix & "SelectedOptions") = Me.SelectedOptionsObjectGraph
                Return jObj
            End Get
        End Property
        Public Overrides Sub FillFromObjectGraph(ByVal jObj As Newtonsoft.Json.Linq.JObject)
            Me.FillFromObjectGraph(jObj, String.Empty)
        End Sub
        ''' <summary>
        ''' ThermowellType is read before StemLength so the StemLength setter knows whether to
        ''' mirror the unsupported length, and before the options, whose allowed list depends on the
        ''' type. Missing keys fall back to Standard, Unknown, NPT or 0. UnsupportedLength is not
        ''' read, so after loading Socket_Weld and SwiftWell wells have it equal to the stem length.
        ''' </summary>
        Public Overrides Sub FillFromObjectGraph(ByVal jObj As Newtonsoft.Json.Linq.JObject, ByVal keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)

            Me.ConfigurationType = Shenker.Library.Utilities.Helper.ParseEnum(GetType(ConfigurationTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ConfigurationType"), ConfigurationTypes.Standard)
            Me.ThermowellType = Shenker.Library.Utilities.Helper.ParseEnum(GetType(ThermowellTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ThermowellType"), ThermowellTypes.Unknown)
            Me.ShankStyle = Shenker.Library.Utilities.Helper.ParseEnum(GetType(ShankStyles), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ShankStyle"), ShankStyles.Unknown)
            Me.ShankResponse = Shenker.Library.Utilities.Helper.ParseEnum(GetType(ShankResponseOptions), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ShankResponse"), ShankResponseOptions.Standard)
            Me.Material = LANDAVEL.Apps.Common.Core.Engineering.Materials.Material.GetMaterialFromObjectGraph(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "WellMaterial", String.Empty))
            Me.SensorConnectionType = Shenker.Library.Utilities.Helper.ParseEnum(GetType(ThreadProperties.ThreadTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "SensorConnectionType"), ThreadProperties.ThreadTypes.NPT)
            ' The setter writes this into the current thread object; it is applied again after the
            ' thread is refilled below.
            Me.ProcessConnectionSize = Shenker.Library.Utilities.TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ProcessConnectionSize", 0))
            Me.WellDiameter = Shenker.Library.Utilities.TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "WellDiameter", 0))
            Me.BoreSize = Shenker.Library.Utilities.TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "BoreSize", 0))
            Me.StemLength = Shenker.Library.Utilities.TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "StemLength", 0))
            Me.LagExtension = Shenker.Library.Utilities.TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "LagExtension", 0))
            Me.RootDiameter = Shenker.Library.Utilities.TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "RootDiameter", 0))
            Me.RootFillet = Shenker.Library.Utilities.TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "RootFillet", 0))
            Me.TipDiameter = Shenker.Library.Utilities.TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "TipDiameter", 0))
            Me.TipThickness = Shenker.Library.Utilities.TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "TipThickness", 0))
            Me.StepLength = Shenker.Library.Utilities.TextUtil.ParseDbl(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "StepLength", 0))
            Me.IncludePlugAndChain = Shenker.Library.Utilities.TextUtil.ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "PlugAndChain", False))

            Me.FillOptionsFromObjectGraph(jObj, keyPrefix, Thermowell.GetThermowellOptions(Me.ThermowellType, False))
            'Based on the thermowell type, we can find other specific properties like thread etc
            Select Case _thermowellType
                Case ThermowellTypes.Threaded, ThermowellTypes.LimitedSpace, ThermowellTypes.CoalPulverizing
                    ' The thread's Size follows the connection size, so it is set again once the
                    ' thread has been refilled.
                    Me.Thread.FillFromObjectGraph(Newtonsoft.Json.JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _threadProperties.GetType.Name, Nothing)), keyPrefix)
                    Me.Thread.Size = _processConnectionSize
                Case ThermowellTypes.Flanged : Me.Flange.FillFromObjectGraph(Newtonsoft.Json.JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _flangeProperties.GetType.Name, Nothing)), keyPrefix)
                Case ThermowellTypes.Socket_Weld 'ok
                Case ThermowellTypes.Sanitary_Capped : Me.Sanitary.FillFromObjectGraph(Newtonsoft.Json.JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _sanitaryProperties.GetType.Name, Nothing)), keyPrefix)
                Case ThermowellTypes.Sanitary_Weld_In : Me.Sanitary.FillFromObjectGraph(Newtonsoft.Json.JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _sanitaryProperties.GetType.Name, Nothing)), keyPrefix)
                Case ThermowellTypes.SwiftWell
                    ' The Flange setter then sends that object back into SwiftWell.Flange and
                    ' makes it the flange read by the SwiftWell branches of the standard diameter
                    ' tables.
                    Me.SwiftWell.FillFromObjectGraph(Newtonsoft.Json.JsonConvert.DeserializeObject(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & _swiftWellProperties.GetType.Name, Nothing)), keyPrefix)
                    ' The well's flange follows the restored SwiftWell flange.
                    If Me.SwiftWell.Flange IsNot Nothing Then Me.Flange = Me.SwiftWell.Flange
            End Select
        End Sub
#End Region

#Region "Types"
        ''' <summary>
        ''' Written by name through ToString in ObjectGraph, so renaming a member changes the stored
        ''' text.
        ''' </summary>
        Public Enum ConfigurationTypes
            Standard = 0
            Sanitary = 100
            'Future: other configuration types can be added here
        End Enum
        ''' <summary>
        ''' Member names serve as list Ids and as serialized values, so a rename changes both;
        ''' sanitary variants sit together from 500 to 550.
        ''' </summary>
        Public Enum ThermowellTypes
            Unknown = 0
            Flanged = 100
            Threaded = 200
            Socket_Weld = 300
            Weld_In = 400
            Sanitary_Capped = 500
            Sanitary_Weld_In = 510
            Sanitary_SlimWell = 550
            SwiftWell = 600
            LimitedSpace = 700
            CoalPulverizing = 800
        End Enum
        ''' <summary>
        ''' Unknown means not chosen: the shank list skips it, it yields no shank letter, and
        ''' Description omits the shank part.
        ''' </summary>
        Public Enum ShankStyles
            Unknown = 0
            _Step = 1
            Straight = 2
            Tapered = 3
        End Enum
        ''' <summary>
        ''' Standard is the default and is left out of the object graph; only Fast is written.
        ''' </summary>
        Public Enum ShankResponseOptions
            Standard = 0
            Fast = 1
        End Enum
#End Region
    End Class
End Namespace
