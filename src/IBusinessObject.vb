Imports Newtonsoft.Json.Linq
Imports Shenker.Library

''' <summary>
''' Represents an object stored in a business entity database.
''' </summary>
Public Interface IBusinessObject
  Inherits IIdentifiable

#Region " Public Properties "

  Property CreatedWhen As Nullable(Of DateTime)
  ReadOnly Property CreatedWhenEST As Nullable(Of DateTime)
  Property CreatedBy As GenericObject
  Property UpdatedWhen As Nullable(Of DateTime)
  ReadOnly Property UpdatedWhenEST As Nullable(Of DateTime)
  Property UpdatedBy As GenericObject

  ReadOnly Property ModifiedWhen As Nullable(Of DateTime) '  Depreciated, leaving just in case something is still referencing it.  Use the UpdatedWhen field.
  ReadOnly Property ModifiedWhenEST As Nullable(Of DateTime) '  Same as above

  Property IsDeleted As Boolean

  ''' <summary>
  ''' The object graph of this object, including any child elements.
  ''' </summary>
  ReadOnly Property ObjectGraph As JObject
  ''' <summary>
  ''' The object graph of this object, including any child elements.  The optional keyPrefix
  ''' can be passed one or more times to return a specific portion of the object graph. For
  ''' example, calling BOA["SIFItem"]["SensorAssembly"] will return just the sensor assembly(ies)
  ''' of the BOA.
  ''' </summary>
  ReadOnly Property ObjectGraph(keyPrefix As String) As JObject
  Sub FillFromObjectGraph(jObj As JObject)
  Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)

#End Region 'End Region

End Interface
