#Region " Imports "

Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil
Imports LANDAVEL.Apps.Common.Core.Member
Imports Shenker.Library
Imports Shenker.Library.Utilities

#End Region ' Imports

Namespace Core.Engineering.Assemblies

   ''' <summary>
   ''' This is the base LANDAVEL assembly class.
   ''' </summary>
   <Serializable()>
   Public Class LANDAVELAssembly
      Inherits LANDAVELMemberChild

#Region " Property Variables "

      Private _ownerUser As GenericObject
      ''' <summary>
      ''' Company and Group start as empty objects, so reading them on a new assembly never gives
      ''' Nothing unless a caller sets Nothing.
      ''' </summary>
      Private _company As GenericObject = New GenericObject()
      Private _group As GenericObject = New GenericObject()
      Private _assemblyType As AssemblyTypes
      Private _catalogVersion As String
      Private _revision As Integer
      Private _tagging As TaggingOptions
      Private _taggingOther As String
      Private _tagNumbers As List(Of TagNumber) = New List(Of TagNumber)()
      Private _shortDescription As String
      Private _note As String
      ''' <summary>
      ''' New assemblies display in English units until this is set.
      ''' </summary>
      Private _displayUnitStandard As UnitStandards = UnitStandards.English
      Private _landavelPartNumber As String

#End Region ' Property Variables

#Region " Properties Public "

      ''' <summary>
      ''' The assembly's display unit standard.
      ''' </summary>
      Public Property DisplayUnitStandard As UnitStandards
         Get
            Return _displayUnitStandard
         End Get
         Set(ByVal value As UnitStandards)
            _displayUnitStandard = value

         End Set
      End Property

      ''' <summary>
      ''' The LANDAVEL assembly part number.
      ''' </summary>
      Public Property LANDAVELPartNumber() As String
         Get
            ' VB Trim turns Nothing into an empty string, so this getter never returns Nothing.
            ' Only one trailing semicolon is removed: " 123-A;; " comes back as "123-A;".
            Dim result As String = Trim(_landavelPartNumber)
            If result.EndsWith(";") Then
               result = Left(result, result.Length - 1)
            End If
            Return result
         End Get
         Set(ByVal value As String)
            _landavelPartNumber = value
         End Set
      End Property

      ''' <summary>
      ''' A string that includes the part number. 
      ''' If the part number contains an "X", it is highlighted and suggests calling LANDAVEL.
      ''' </summary>
      Public ReadOnly Property LANDAVELPartNumberString() As String
         Get
            ' This works on the stored value as set, not the trimmed one, so a trailing semicolon
            ' or surrounding spaces still appear here.
            If Not String.IsNullOrEmpty(_landavelPartNumber) Then
               ' The match is case-sensitive: only an uppercase "X" adds the alert text.
               If _landavelPartNumber.Contains("X") Then
                  Return _landavelPartNumber & TextUtil.ApplyStyleClass(" - Call LANDAVEL", "Alert")
               End If
            End If
            Return _landavelPartNumber
         End Get
      End Property

      Public Function GetDimensionString(dimValue As Double) As String
         ' Without an explicit digit count, the display uses 2 digits when the unit standard is
         ' its zero value and 4 otherwise.
         Return EngineeringUtil.GetDimensionString(_displayUnitStandard, dimValue, If(_displayUnitStandard = 0, 2, 4), String.Empty, True)
      End Function

      Public Function GetDimensionString(dimValue As Double, unknown As String) As String
         Return EngineeringUtil.GetDimensionString(_displayUnitStandard, dimValue, If(_displayUnitStandard = 0, 2, 4), unknown, True)
      End Function

      Public Function GetDimensionString(dimValue As Double, digits As Integer) As String
         Return EngineeringUtil.GetDimensionString(_displayUnitStandard, dimValue, digits, String.Empty, True)
      End Function

      Public Function GetDimensionString(dimValue As Double, digits As Integer, unknown As String) As String
         Return EngineeringUtil.GetDimensionString(_displayUnitStandard, dimValue, digits, unknown, True)
      End Function

      ''' <summary>
      ''' The assembly's type.
      ''' </summary>
      Public Property AssemblyType() As AssemblyTypes
         Get
            Return _assemblyType
         End Get
         Set(ByVal value As AssemblyTypes)
            _assemblyType = value
         End Set
      End Property


      ''' <summary>
      ''' The assembly's tagging type.
      ''' </summary>
      Public Property Tagging() As TaggingOptions
         Get
            Return _tagging
         End Get
         Set(ByVal value As TaggingOptions)
            _tagging = value
         End Set
      End Property

      Public ReadOnly Property TaggingCatalogSymbol() As String
         Get
            Return GetTaggingCatalogSymbol(_tagging)
         End Get
      End Property


      ''' <summary>
      ''' The assembly other tagging type description.
      ''' </summary>
      Public Property TaggingOther() As String
         Get
            Return _taggingOther
         End Get
         Set(ByVal value As String)
            _taggingOther = value
         End Set
      End Property


      ''' <summary>
      ''' A short description that can be used to identify the item.
      ''' </summary>
      Public Property ShortDescription() As String
         Get
            Return _shortDescription
         End Get
         Set(ByVal value As String)
            _shortDescription = value
         End Set
      End Property


      ''' <summary>
      ''' Returns a catalog options delimited string.
      ''' </summary>
      Public ReadOnly Property CatalogOptionsDelimitedString(ByVal delimiter As String) As String
         Get
            Dim result As New List(Of String)
            ' CatalogOptions builds a new dictionary on each read, so this loop and the JSON
            ' property each see their own copy.
            For Each option_ As KeyValuePair(Of String, String) In CatalogOptions
               ' Each entry becomes "Option_" plus the key, "=", and the value's "*"-separated
               ' parts. For example, key "A" with value "12::Red*7" gives "Option_A=12[Red]*7".
               Dim element As String = "Option_"
               element &= option_.Key & "="
               Dim options As List(Of String) = TextUtil.SplitIntoListOfString(option_.Value, "*")
               Dim newOptions As New List(Of String)
               For Each subOption As String In options
                  ' Parts without "::" are passed through unchanged.
                  If subOption.Contains("::") Then
                     Dim subNumber As String = TextUtil.LeftTo(subOption, "::")
                     newOptions.Add(subNumber & "[" & TextUtil.RightFromLast(subOption, "::") & "]")
                  Else
                     newOptions.Add(subOption)
                  End If
               Next
               element &= TextUtil.JoinFromListOfString(newOptions, "*")
               result.Add(element)
            Next
            Return TextUtil.JoinFromListOfString(result, delimiter)
         End Get
      End Property

      Public ReadOnly Property CatalogOptionsJSON() As String
         Get
            Dim result As String
            ' Any serialization failure gives an empty string rather than an exception, so callers
            ' can't tell a failure from missing data.
            Try
               result = Newtonsoft.Json.JsonConvert.SerializeObject(CatalogOptions)
            Catch
               result = String.Empty
            End Try
            Return result
         End Get
      End Property


      ''' <summary>
      ''' Key/Value Dictionary holding the catalog options.
      ''' </summary>
      Public Overridable ReadOnly Property CatalogOptions() As Dictionary(Of String, String)
         Get
            ' The base class has no options. Derived classes supply them by overriding this
            ' property. Because a new dictionary is returned on every read, adding entries to the
            ' result has no effect on later reads.
            Return New Dictionary(Of String, String)
         End Get
      End Property


      ''' <summary>
      ''' The company.
      ''' </summary>
      Public Property Company() As GenericObject
         Get
            Return _company
         End Get
         Set(ByVal value As GenericObject)
            _company = value
         End Set
      End Property


      ''' <summary>
      ''' The catalog version.
      ''' </summary>
      Public Property CatalogVersion() As String
         Get
            Return _catalogVersion
         End Get
         Set(ByVal value As String)
            _catalogVersion = value
         End Set
      End Property


      ''' <summary>
      ''' The group.
      ''' </summary>
      Public Property Group() As GenericObject
         Get
            Return _group
         End Get
         Set(ByVal value As GenericObject)
            _group = value
         End Set
      End Property


      ''' <summary>
      ''' Returns the assembly revision 
      ''' </summary>
      Public Property Revision() As Integer
         Get
            Return _revision
         End Get
         Set(ByVal value As Integer)
            _revision = value
         End Set
      End Property


      ''' <summary>
      ''' The assembly's revision string. The short format is the plain number; otherwise Original, or a two-digit revision.
      ''' </summary>
      Public ReadOnly Property RevisionString(shortFormat As Boolean) As String
         Get
            If (shortFormat) Then
               Return CStr(_revision)
            Else
               ' In long format, 0 gives "Original", 3 gives "03" and 12 gives "12". In short
               ' format, 3 gives "3".
               If (_revision = 0) Then
                  Return "Original"
               ElseIf (_revision < 10) Then
                  Return "0" & _revision
               Else
                  Return CStr(_revision)
               End If
            End If
         End Get
      End Property


      ''' <summary>
      ''' The assembly's list of tag number(s).
      ''' </summary>
      Public Property TagNumbers() As List(Of TagNumber)
         Get
            ' The live list is returned, so callers that add or remove items change the assembly's
            ' tags directly.
            Return _tagNumbers
         End Get
         Set(ByVal value As List(Of TagNumber))
            _tagNumbers = value
         End Set
      End Property


      ''' <summary>
      ''' The assembly's string list of tag number(s).
      ''' </summary>
      Public ReadOnly Property TagNumberStringList() As List(Of String)
         Get
            Dim result As New List(Of String)
            ' TagNumbers must not be Nothing here, because the setter accepts Nothing and For Each
            ' would then throw. The names keep the list's order and duplicates.
            For Each tag As TagNumber In _tagNumbers
               ' Each tag contributes its Name, the name given to its constructor.
               result.Add(tag.Name)
            Next tag
            Return result
         End Get
      End Property


      ''' <summary>
      ''' A note.
      ''' </summary>
      Public Property Note() As String
         Get
            Return _note
         End Get
         Set(ByVal value As String)
            _note = value
         End Set
      End Property

#End Region ' Properties Public


#Region " Constructor "

      ''' <summary>
      ''' Creates a new LANDAVEL Assembly object...
      ''' </summary>
      Public Sub New()
         ' All constructors pass empty strings down to the id-and-name constructor, so id and name
         ' are never Nothing from these overloads.
         Me.New(String.Empty)
      End Sub

      ''' <summary>
      ''' Creates a new LANDAVEL Assembly object using the specified ID...
      ''' </summary>
      Public Sub New(id As String)
         Me.New(id, String.Empty)
      End Sub

      ''' <summary>
      ''' Creates a new LANDAVEL Assembly object using the specified ID and Name...
      ''' </summary>
      Public Sub New(id As String, name As String)
         MyBase.New(id, name)
      End Sub

#End Region ' Constructor


#Region " METHODS "

      Public Shared Function GetAssemblyTypeCodeString(assemblyType As AssemblyTypes, includeUnkown As Boolean) As String
         ' Unknown is 0, so it yields an empty string unless includeUnkown is set. Any other type
         ' yields its enum member name, for example "WELL_SENSOR", so renaming a member changes
         ' its code string.
         If assemblyType <> 0 Or includeUnkown Then
            Return assemblyType.ToString()
         Else
            Return String.Empty
         End If
      End Function

      ''' <summary>
      ''' Returns the catalog symbol for a tagging option.
      ''' </summary>
      Public Shared Function GetTaggingCatalogSymbol(tagging As TaggingOptions) As String
         ' NA has no catalog symbol and returns an empty string, as does any value outside the
         ' enum.
         Select Case tagging
            Case TaggingOptions.Other
               Return "X"
            Case TaggingOptions.Stamped
               Return "1"
            Case Else
               Return String.Empty
         End Select
      End Function

      ''' <summary>
      ''' Returns the tagging menu string of the specified tagging option.
      ''' </summary>
      Public Shared Function GetTaggingString(tagging As TaggingOptions, taggingOther As String) As String
         Select Case tagging
            Case TaggingOptions.NA
               Return "N/A"
            Case TaggingOptions.Other
               ' A Nothing taggingOther gives just "Other: ".
               Return "Other: " & taggingOther
            Case TaggingOptions.Stamped
               Return "Laser-etched or Stamped"
            Case Else
               Return "Unknown"
         End Select
      End Function

      ''' <summary>
      ''' Returns the tagging short string of the specified tagging option.
      ''' </summary>
      Public Shared Function GetTaggingShortString(tagging As TaggingOptions) As String
         Select Case tagging
            Case TaggingOptions.NA
               Return "N/A"
            Case TaggingOptions.Other
               Return "Other"
            Case TaggingOptions.Stamped
               Return "SS Tag/Stamped (Std)"
            Case Else
               Return "Unknown"
         End Select
      End Function

#End Region ' METHODS

      ''' <summary>
      ''' Unknown must stay 0: it is the default for new assemblies, and GetAssemblyTypeCodeString
      ''' compares against 0. The other members number upward from 1 in declaration order.
      ''' </summary>
      Public Enum AssemblyTypes
         Unknown = 0
         WELL
         SENSOR
         WELL_SENSOR
         TUBE
         TUBE_SENSOR
      End Enum


      ''' <summary>
      ''' NA is the implicit 0, so a new assembly's Tagging is NA. Reordering the members changes
      ''' their numeric values.
      ''' </summary>
      Public Enum TaggingOptions
         NA
         Stamped
         Other
      End Enum

   End Class

#Region " LANDAVEL Assembly"

#Region " LANDAVEL Assembly Member Children "

   ''' <summary>
   ''' This is the LANDAVEL assembly child object class.
   ''' </summary>
   <Serializable()>
   Public Class LANDAVELAssemblyChild
      Inherits LANDAVELMemberChild
      Implements IAssemblyChildOld


#Region " IAssemblyChildOld Interface Implementation "

      Private _assemblyId As String
      Property AssemblyId() As String Implements IAssemblyChildOld.AssemblyId
         Get
            Return _assemblyId
         End Get
         Set(ByVal Value As String)
            _assemblyId = Value
         End Set
      End Property

      Private _assemblyName As String
      Property AssemblyName() As String Implements IAssemblyChildOld.AssemblyName
         Get
            Return _assemblyName
         End Get
         Set(ByVal Value As String)
            _assemblyName = Value
         End Set
      End Property

#End Region ' IAssemblyChildOld Interface Implementation

      Private _displayUnitStandard As UnitStandards


#Region " Constructors "

      ''' <summary>
      ''' Creates a new LANDAVEL assembly child object...
      ''' </summary>
      Public Sub New()
         Me.New(String.Empty)
      End Sub

      ''' <summary>
      ''' Creates a new LANDAVEL assembly child object using the specified ID...
      ''' </summary>
      Public Sub New(id As String)
         Me.New(id, String.Empty)
      End Sub

      ''' <summary>
      ''' Creates a new LANDAVEL assembly child object using the specified ID and Name...
      ''' </summary>
      Public Sub New(id As String, name As String)
         MyBase.New(id, name)
      End Sub

#End Region ' Constructors

   End Class

   <Serializable()>
   Public Class TagNumber
      Inherits LANDAVELAssemblyChild


#Region " Property Variables "

      Private _pId As String

#End Region ' Property Variables


#Region " Properties "

      ''' <summary>
      ''' A TagNumber carries this P_ID in addition to the id and name it inherits.
      ''' </summary>
      Public Property P_ID() As String
         Get
            Return _pId
         End Get
         Set(ByVal value As String)
            _pId = value
         End Set
      End Property

#End Region ' Properties


#Region " Constructors "

      Public Sub New()
         Me.New(String.Empty)
      End Sub

      Public Sub New(ByVal id As String)
         Me.New(id, String.Empty)
      End Sub

      Public Sub New(ByVal id As String, ByVal name As String)
         MyBase.New(id, name)
      End Sub

#End Region ' Constructors

   End Class

#End Region ' LANDAVEL Assembly Member Children

#End Region ' LANDAVEL Assembly

End Namespace
