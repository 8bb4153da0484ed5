' Carries a customer's part number for an assembly item and round-trips it through a JSON object
' graph. It strips the identity, type, name, user and display keys that the engineering base
' object would otherwise emit, so the part number is the only data this class adds.
Imports Shenker.Library.Utilities
Imports Newtonsoft.Json.Linq


Namespace Core.Engineering.Assemblies

  <Serializable()>
  Public Class AssemblyItemCustomerInfo : Inherits EngineeringObject

#Region " Class Members "

    Private _customerPartNumber As String

#End Region

#Region " Public Properties "

    Public Property CustomerPartNumber() As String
      Get
        Return _customerPartNumber
      End Get
      Set(ByVal value As String)
        _customerPartNumber = value
      End Set
    End Property

#End Region


#Region " Public Overrides "

    Public Overrides ReadOnly Property ObjectGraph() As JObject
      Get
        Return ObjectGraph(String.Empty)
      End Get
    End Property

    Public Overloads Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As JObject
      Get
        Dim jObj As JObject = MyBase.ObjectGraph(keyPrefix)

        ' remove properties from base object that do not apply
        jObj.Remove(keyPrefix & "Id")
        jObj.Remove(keyPrefix & "TypeClass")
        jObj.Remove(keyPrefix & "Name")
        jObj.Remove(keyPrefix & "UserId")
        jObj.Remove(keyPrefix & "DisplaySettings")

        If Not String.IsNullOrEmpty(CustomerPartNumber) Then
          ' This key is written without the prefix, which matches the unprefixed read in
          ' FillFromObjectGraph; an empty or null part number leaves the key out, and that reads
          ' back as an empty string.
          jObj("CustomerPartNumber") = CustomerPartNumber
        End If

        Return jObj
      End Get
    End Property


    Public Overloads Overrides Sub FillFromObjectGraph(ByVal jObj As JObject)
      FillFromObjectGraph(jObj, String.Empty)
    End Sub

    Public Overloads Overrides Sub FillFromObjectGraph(ByVal jObj As JObject, ByVal keyPrefix As String)
      ' EngineeringObject Class
      MyBase.FillFromObjectGraph(jObj, keyPrefix)

      ' AssemblyItemCustomerInfo Class
      CustomerPartNumber = Trim(AppHelper.ParseJSONObjectValue(jObj, "CustomerPartNumber", String.Empty))
    End Sub

#End Region

  End Class

End Namespace
