Imports System
Imports System.Collections.Generic
Imports Shenker.Library.Utilities
Imports Shenker.Library.Business

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace Core
    ''' <summary>
    ''' Marking the class Serializable lets the whole address, including the auto-property backing
    ''' fields read by ObjectGraph, go through binary serialization.
    ''' </summary>
    <Serializable()> _
    Public Class AddressInfo
        Public Property Id As String
        Public Property Name As String
        Public Property CustomerNumber As String
        Public Property Address As String
        Public Property Address2 As String
        Public Property City As String
        Public Property StateProvince As String
        Public Property PostalCode As String
        Public Property Country As String

        ''' <summary>
        ''' Builds a printable address block joined with lineDelimiter, in the order name, street
        ''' lines, a locality line, then country. Empty parts are skipped, except the locality line,
        ''' which is added even when City, StateProvince and PostalCode are all empty.
        ''' </summary>
        Default Public ReadOnly Property AddressBlock(ByVal lineDelimiter As String) As Object
            Get
                Dim lst As List(Of String) = New List(Of String)
                If Not String.IsNullOrEmpty(Name) Then lst.Add(Name)

                If Not String.IsNullOrEmpty(Address) Then lst.Add(Address)
                If Not String.IsNullOrEmpty(Address2) Then lst.Add(Address2)

                ' Locality example: City "Springfield", StateProvince "IL" and PostalCode "62701"
                ' give "Springfield, IL 62701". Without StateProvince the result is "Springfield,
                ' 62701", because a comma is added only if none is there yet.
                Dim s As String = If(City, String.Empty)
                If Not String.IsNullOrEmpty(StateProvince) Then s += ", " & StateProvince
                If Not String.IsNullOrEmpty(PostalCode) Then s += If(s.Contains(","), String.Empty, ",") & " " & PostalCode
                lst.Add(s)

                If Not String.IsNullOrEmpty(Country) Then
                    ' Two-letter values are treated as country codes. US and CA are left out, and
                    ' other codes are printed by name only when AppHelper.GetCountry finds them.
                    ' Longer values are printed as given.
                    If Country.Length = 2 Then
                        If Country = "US" Or Country = "CA" Then
                            'do not include code
                        Else
                            Dim cnt As Country = AppHelper.GetCountry(Country)
                            If cnt IsNot Nothing Then lst.Add(cnt.Name)
                        End If
                    Else
                        lst.Add(Country)
                    End If
                End If

                Return TextUtil.JoinFromListOfString(lst, lineDelimiter)
            End Get
        End Property

        Public ReadOnly Property ObjectGraph() As JObject
            Get
                Return ObjectGraph(String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Each field is written under keyPrefix plus the property name. A prefix such as "Ship"
        ''' gives keys like "ShipCity", so several addresses can share one JObject.
        ''' </summary>
        Public ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As JObject
            Get
                Dim JObj As JObject = New JObject()
                JObj.Item(keyPrefix & "Id") = _id
                JObj.Item(keyPrefix & "Name") = _name
                JObj.Item(keyPrefix & "CustomerNumber") = _customerNumber
                JObj.Item(keyPrefix & "Address") = _address
                JObj.Item(keyPrefix & "Address2") = _address2
                JObj.Item(keyPrefix & "City") = _city
                JObj.Item(keyPrefix & "StateProvince") = _stateProvince
                JObj.Item(keyPrefix & "PostalCode") = _postalCode
                JObj.Item(keyPrefix & "Country") = _country
                Return JObj
            End Get
        End Property

        Public Sub FillFromObjectGraph(ByVal jObj As JObject)
            FillFromObjectGraph(jObj, String.Empty)
        End Sub
        ''' <summary>
        ''' Reads the same prefixed keys that ObjectGraph writes. A missing key gives an empty
        ''' string, and every value is trimmed, so a round trip drops leading and trailing spaces.
        ''' </summary>
        Public Sub FillFromObjectGraph(ByVal jObj As JObject, ByVal keyPrefix As String)
            _id = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Id", String.Empty))
            _name = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Name", String.Empty))
            _customerNumber = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "CustomerNumber", String.Empty))
            _address = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Address", String.Empty))
            _address2 = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Address2", String.Empty))
            _city = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "City", String.Empty))
            _stateProvince = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "StateProvince", String.Empty))
            _postalCode = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "PostalCode", String.Empty))
            _country = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Country", String.Empty))
        End Sub
    End Class
End Namespace
