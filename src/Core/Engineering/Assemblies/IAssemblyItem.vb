Imports Newtonsoft.Json.Linq
Imports System.Collections.Generic
Imports Shenker.Library
Imports Shenker.Library.Specialized.Dimensions

Namespace Core.Engineering.Assemblies
  ''' <summary>
  ''' Takes its string AssemblyId and AssemblyName from IAssemblyChildOld together with
  ''' IIdentifiable, and exposes catalog options as a read-only string-to-string dictionary.
  ''' </summary>
  Public Interface IAssemblyItemOld
    Inherits IIdentifiable, IAssemblyChildOld

    Function GetItemDescription() As String

#Region " Public Properties "


    ReadOnly Property CatalogOptions As Dictionary(Of String, String)

#End Region 'End Region


#Region " Read-Only Public Properties "

    ''' <summary>
    ''' A parameterized read-only property, so callers pass the delimiter on every read instead of
    ''' setting it once.
    ''' </summary>
    ReadOnly Property CatalogOptionsDelimitedString(delimiter As String) As String
    ReadOnly Property CatalogOptionsJSON As String

#End Region 'End Region

  End Interface


  ''' <summary>
  ''' Declares AssemblyId as an Integer rather than the string of IAssemblyChildOld, adds a
  ''' Revision, and gets Id and a settings-dependent Description through IEngineeringObject.
  ''' </summary>
  Public Interface IAssemblyItem
    Inherits IEngineeringObject

#Region " Public Properties "

    Property AssemblyId As Integer
    Property AssemblyName As String
    Property Revision As Integer

#End Region 'End Region


#Region " Read-Only Public Properties "

    Function GetCatalogInfo() As CatalogInfo

    Function GetCatalogOptions() As List(Of CatalogOption)
    ''' <summary>
    ''' Takes both the delimiter and an export flag on each call, whereas the older interface's
    ''' delimited-string property took only a delimiter.
    ''' </summary>
    Function GetCatalogOptionsDelimitedString(delimiter As String, forExport As Boolean) As String
    Function GetCatalogOptionsJSON() As JArray

    ReadOnly Property LANDAVELPartNumber As String

    ReadOnly Property CanBeDrawn As Boolean

    ''' <summary>
    ''' Drawing rules are stored by string key with Object values. GetDrawingRule takes a
    ''' defaultValue, so callers supply a fallback alongside the key they read.
    ''' </summary>
    Sub SetDrawingRule(key As String, value As Object)
    Function GetDrawingRule(key As String, defaultValue As Object) As Object

    Property SelectedOptions As List(Of CatalogOptionItem)
    Property CustomOptions As String
    Property TaggingProperties As AssemblyItemTaggingProperties
    Property CustomerInfo As AssemblyItemCustomerInfo

    ReadOnly Property TypeName(shortForm As Boolean) As String

#End Region 'End Region

  End Interface

End Namespace
