' Describes a flange by size, pressure rating, facing, material and two weld options, and turns
' those choices into numbers, display strings and catalog codes. Size and rating enum names encode
' their values as a leading underscore, digits, and P for a decimal point, so the number is read
' back from the name rather than from a table. Instance properties hold the selections and hand
' formatting to the shared methods, which also work on bare enum values; GetSizeFromValue goes the
' other way, from a measured size to the enum.
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities


Namespace Core.Engineering.Thermowells

Public Class FlangeProperties

    ''' <summary>
    ''' GetSizeValue parses these names, so renaming a member changes its numeric size; the integer
    ''' values are only ordinals.
    ''' </summary>
    Public Enum FlangeSize
        Other = 0
        _P75 = 1
        _1 = 2
        _1P5 = 3
        _1P75 = 4
        _2 = 5
        _2P5 = 6
        _3 = 7
        _4 = 8
        _6 = 9
        _8 = 10
        _10 = 11
        _12 = 12
    End Enum

    ''' <summary>
    ''' Same name encoding as FlangeSize without a decimal point; the digits after the underscore
    ''' are the rating.
    ''' </summary>
    Public Enum FlangeRating
        Other = 0
        _150 = 1
        _300 = 2
        _400 = 3
        _600 = 4
        _900 = 5
        _1500 = 6
        _2500 = 7
    End Enum

    ''' <summary>
    ''' Names are split on title case for display, so their spelling and underscores become the
    ''' visible text.
    ''' </summary>
    Public Enum FlangeFacing
        Other = 0
        Raised = 1
        Flat = 2
        RingJointType = 3
        VanStone = 4
        VanStone_Lapping = 5
        Stepped_1_4_Inch = 6
        Stepped_1_2_Inch = 7
    End Enum


#Region " Public Properties "

    Private _flangeSize As FlangeSize
    Public Property Size() As FlangeSize
        Get
            Return _flangeSize
        End Get
        Set(ByVal value As FlangeSize)
            _flangeSize = value
        End Set
    End Property
    Public ReadOnly Property SizeString() As String
        Get
            Return GetSizeString(_flangeSize)
        End Get
    End Property
    ''' <summary>
    ''' English size in inches, e.g. _1P5 gives 1.5; Other gives 0.
    ''' </summary>
    Public ReadOnly Property SizeValue() As Double
        Get
            Return GetSizeValue(_flangeSize)
        End Get
    End Property

    Private _flangeRating As FlangeRating
    Public Property Rating() As FlangeRating
        Get
            Return _flangeRating
        End Get
        Set(ByVal value As FlangeRating)
            _flangeRating = value
        End Set
    End Property
    Public ReadOnly Property RatingValue() As Double
        Get
            If _flangeRating <> FlangeRating.Other Then
                ' The digits after the underscore, e.g. "300" from _300, are converted implicitly
                ' to the Double 300.
                Return TextUtil.RightFrom(_flangeRating.ToString, "_")
            Else
                Return 0D
            End If
        End Get
    End Property

    Private _flangeFacing As FlangeFacing
    Public Property Facing() As FlangeFacing
        Get
            Return _flangeFacing
        End Get
        Set(ByVal value As FlangeFacing)
            _flangeFacing = value
        End Set
    End Property
    Public ReadOnly Property FacingString() As String
        Get
            Return GetFacingString(_flangeFacing)
        End Get
    End Property
    Public ReadOnly Property FacingStringShort() As String
        Get
            Return GetFacingStringShort(_flangeFacing)
        End Get
    End Property
    Public ReadOnly Property FacingAbbreviation() As String
        Get
            Return GetFacingAbbreviation(_flangeFacing)
        End Get
    End Property

    ''' <summary>
    ''' Starts as a new Material, so Material is non-null unless a caller assigns Nothing.
    ''' </summary>
    Private _flangeMaterial As Materials.Material = New Materials.Material()
    Public Property Material() As Materials.Material
        Get
            Return _flangeMaterial
        End Get
        Set(ByVal value As Materials.Material)
            _flangeMaterial = value
        End Set
    End Property

    Private _ndeWeldInspection As Boolean
    Public Property NDEWeldInspection() As Boolean
        Get
            Return _ndeWeldInspection
        End Get
        Set(ByVal value As Boolean)
            _ndeWeldInspection = value
        End Set
    End Property
    Public ReadOnly Property NDEWeldInspectionYesNo() As String
        Get
            Return TextUtil.BooleanToYesNo(_ndeWeldInspection)
        End Get
    End Property

    Private _fullPenetrationWeld As Boolean
    Public Property FullPenetrationWeld() As Boolean
        Get
            Return _fullPenetrationWeld
        End Get
        Set(ByVal value As Boolean)
            _fullPenetrationWeld = value
        End Set
    End Property
    Public ReadOnly Property FullPenetrationWeldYesNo() As String
        Get
            Return TextUtil.BooleanToYesNo(_fullPenetrationWeld)
        End Get
    End Property

#End Region

#Region " Public Static Methods for Flange Size, Rating and Facing "

    Public Overloads Shared Function GetFacingString(ByVal facing As FlangeFacing) As String
        Return GetFacingString(facing, False)
    End Function
    Public Overloads Shared Function GetFacingString(ByVal facing As FlangeFacing, extended As Boolean) As String
        ' Without extended, the name is split on title case and the underscore-space left by the
        ' split becomes a hyphen. With extended, the three-argument form is called with both weld
        ' flags False, which takes its plain branch, so the text is the same.
        Return If(extended, GetFacingString(facing, False, False), TextUtil.SeparateOnTitleCase(facing.ToString).Replace("_ ", "-"))
    End Function
    Public Overloads Shared Function GetFacingString(ByVal facing As FlangeFacing, ByVal ndewi As Boolean, ByVal fpw As Boolean) As String
        ' Weld notes are added only when a flag is set and the facing is neither Van Stone kind;
        ' e.g. Raised with both flags gives the split name followed by "; NDE, FPW".
        If facing <> FlangeFacing.VanStone AndAlso facing <> FlangeFacing.VanStone_Lapping AndAlso (ndewi OrElse fpw) Then
            Dim fs As String = TextUtil.SeparateOnTitleCase(facing.ToString)

            Dim specs As New List(Of String)
            If ndewi Then specs.Add("NDE")
            If fpw Then specs.Add("FPW")

            If specs.Count > 0 Then
                fs &= "; " & TextUtil.JoinFromListOfString(specs, ", ")
            End If

            Return fs
        Else
            Return TextUtil.SeparateOnTitleCase(facing.ToString).Replace("_ ", "-")
        End If
    End Function
    Public Shared Function GetFacingStringShort(ByVal facing As FlangeFacing) As String
        ' Removing Type before the split shortens RingJointType to two words.
        Return TextUtil.SeparateOnTitleCase(facing.ToString.Replace("Type", "")).Replace("_ ", "-")
    End Function
    Public Shared Function GetFacingAbbreviation(ByVal facing As FlangeFacing) As String
        ' The two stepped facings and Other all share OTH.
        Select Case facing
            Case FlangeFacing.Flat : Return "FF"
            Case FlangeFacing.Raised : Return "RF"
            Case FlangeFacing.RingJointType : Return "RJT"
            Case FlangeFacing.VanStone : Return "VS"
            Case FlangeFacing.VanStone_Lapping : Return "VSL"
            Case Else : Return "OTH"
        End Select
    End Function
    Public Shared Function GetFacingCatalogSymbol(ByVal facing As FlangeFacing) As String
        ' Stepped facings and Other have no catalog code and return an empty string.
        Select Case facing
            Case FlangeFacing.Flat : Return "2"
            Case FlangeFacing.Raised : Return "1"
            Case FlangeFacing.RingJointType : Return "3"
            Case FlangeFacing.VanStone : Return "4"
            Case FlangeFacing.VanStone_Lapping : Return "5"
            Case Else : Return String.Empty
        End Select
    End Function

    Public Shared Function GetRatingString(ByVal rating As FlangeRating) As String
        ' Other comes back as its name rather than a number.
        If rating <> FlangeRating.Other Then
            Return TextUtil.RightFrom(rating.ToString, "_")
        Else
            Return FlangeRating.Other.ToString
        End If
    End Function
    Public Shared Function GetRatingCatalogSymbol(ByVal rating As FlangeRating) As String
        ' Letters A to G follow the ratings in ascending order; Other gets an empty string.
        Select Case rating
            Case FlangeRating._150 : Return "A"
            Case FlangeRating._300 : Return "B"
            Case FlangeRating._400 : Return "C"
            Case FlangeRating._600 : Return "D"
            Case FlangeRating._900 : Return "E"
            Case FlangeRating._1500 : Return "F"
            Case FlangeRating._2500 : Return "G"
            Case Else : Return String.Empty
        End Select
    End Function

    Public Shared Function GetSizeValue(ByVal size As FlangeSize) As Double
        If size <> FlangeSize.Other Then
            ' Replacing P with a dot turns _1P5 into _1.5 and _P75 into _.75; the part after the
            ' underscore is then converted implicitly to Double, giving 1.5 and 0.75.
            Return TextUtil.RightFrom(size.ToString.Replace("P", "."), "_")
        Else
            Return 0D
        End If
    End Function
    Public Shared Function GetSizeString(ByVal size As FlangeSize) As String
        Return GetSizeString(EngineeringUtil.UnitStandards.English, size)
    End Function
    Public Shared Function GetSizeString(ByVal unitStandard As EngineeringUtil.UnitStandards, ByVal size As FlangeSize) As String
        ' A positive size is formatted by EngineeringUtil.GetDimensionString in the requested unit
        ' standard; Other, whose value is 0, comes back as its name.
        Dim sv As Double = GetSizeValue(size)

        If sv > 0 Then
            If Math.Round(sv, 4) = 2.1667 AndAlso unitStandard = EngineeringUtil.UnitStandards.English Then
                Return "2 2/12"""
            Else
                Return EngineeringUtil.GetDimensionString(unitStandard, sv)
            End If
        Else
            Return FlangeSize.Other.ToString
        End If
    End Function
    Public Shared Function GetSizeCatalogSymbol(ByVal size As FlangeSize) As String
        ' Only the 1, 1.5, 2 and 3 sizes have catalog codes; every other size, Other included,
        ' gets X.
        Select Case size
            Case FlangeSize._1 : Return "3"
            Case FlangeSize._1P5 : Return "4"
            Case FlangeSize._2 : Return "5"
            Case FlangeSize._3 : Return "6"
            Case Else : Return "X"
        End Select
    End Function

    Public Overloads Shared Function GetSizeFromValue(ByVal size As Double) As FlangeSize
        Return GetSizeFromValue(EngineeringUtil.UnitStandards.English, size)
    End Function
    Public Overloads Shared Function GetSizeFromValue(ByVal unitStandard As EngineeringUtil.UnitStandards, ByVal size As Double) As FlangeSize
        ' Metric sizes are read as millimetres: divided by 1000 to metres, converted to feet,
        ' multiplied by 12 to inches and rounded to two places. E.g. 25.4 becomes 1.0 and maps to
        ' _1, while 50 becomes about 1.97 and maps to Other.
        Dim fs As Double = size
        If unitStandard = EngineeringUtil.UnitStandards.Metric Then
            fs = Math.Round(EngineeringUtil.ConvertLength(fs / 1000, EngineeringUtil.LengthUnits.Meter, EngineeringUtil.LengthUnits.Foot) * 12, 2)
        End If

        ' Matching is exact Double equality, so English input must equal a listed size; 1.25 or
        ' 0.7501 give Other.
        Select Case fs
            Case 0.75 : Return FlangeSize._P75
            Case 1 : Return FlangeSize._1
            Case 1.5 : Return FlangeSize._1P5
            Case 1.75 : Return FlangeSize._1P75
            Case 2 : Return FlangeSize._2
            Case 2.5 : Return FlangeSize._2P5
            Case 3 : Return FlangeSize._3
            Case 4 : Return FlangeSize._4
            Case 6 : Return FlangeSize._6
            Case 8 : Return FlangeSize._8
            Case 10 : Return FlangeSize._10
            Case 12 : Return FlangeSize._12
            Case Else : Return FlangeSize.Other
        End Select
    End Function

#End Region

End Class

End Namespace
