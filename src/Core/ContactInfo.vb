' Holds a person's first name, last name, phone and email, and moves them to and from a Newtonsoft
' JObject. ObjectGraph builds a fresh JObject on each read. FillFromObjectGraph reads the same
' four keys back through AppHelper.ParseJSONObjectValue, with an empty-string default, and trims
' each value. An optional key prefix lets several contacts share one JObject; for example, prefix
' "Billing" gives the key "BillingFirstName". The constructors chain down to the three-argument
' form.
Imports Newtonsoft.Json.Linq

Namespace Core
    <Serializable>
    Public Class ContactInfo

#Region "Fields"

        Private _firstName As String
        Private _lastName As String
        Private _phone As String
        Private _email As String

#End Region

#Region "Properties"

        Public Property FirstName() As String
            Get
                Return _firstName
            End Get
            Set(value As String)
                _firstName = value
            End Set
        End Property

        Public Property LastName() As String
            Get
                Return _lastName
            End Get
            Set(value As String)
                _lastName = value
            End Set
        End Property

        Public ReadOnly Property FullName() As String
            Get
                ' The space is added only when the last name is non-empty, so "Ann" with no last
                ' name gives "Ann", and "Ann" with "Lee" gives "Ann Lee". An empty first name with
                ' "Lee" gives " Lee".
                Return _firstName & (If(Not String.IsNullOrEmpty(_lastName), " ", String.Empty)) & _lastName
            End Get
        End Property

        Public Property Phone() As String
            Get
                Return _phone
            End Get
            Set(value As String)
                _phone = value
            End Set
        End Property

        Public Property Email() As String
            Get
                Return _email
            End Get
            Set(value As String)
                _email = value
            End Set
        End Property

        Public ReadOnly Property ObjectGraph() As JObject
            Get
                ' An empty prefix makes the keys the bare field names.
                Return ObjectGraph(String.Empty)
            End Get
        End Property

        Public ReadOnly Property ObjectGraph(keyPrefix As String) As JObject
            Get
                Dim oObjectGraph As New JObject()
                ' These key names must match those read in FillFromObjectGraph, or a round trip
                ' loses values.
                oObjectGraph.Item(keyPrefix & "FirstName") = _firstName
                oObjectGraph.Item(keyPrefix & "LastName") = _lastName
                oObjectGraph.Item(keyPrefix & "Phone") = _phone
                oObjectGraph.Item(keyPrefix & "Email") = _email
                Return oObjectGraph
            End Get
        End Property

        Public Sub FillFromObjectGraph(jObj As JObject)
            ' An empty prefix pairs with the parameterless ObjectGraph.
            FillFromObjectGraph(jObj, String.Empty)
        End Sub

        ''' <summary>
        ''' Fills information from an object graph.
        ''' </summary>
        ''' <param name="jObj">The object graph.</param>
        ''' <param name="keyPrefix">The object graph key.</param>
        Public Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)
            _firstName = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "FirstName", String.Empty))
            _lastName = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "LastName", String.Empty))
            _phone = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Phone", String.Empty))
            _email = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Email", String.Empty))
        End Sub

#End Region

#Region "Constructors"

        Public Sub New()
            Me.New(String.Empty, String.Empty)
        End Sub

        Public Sub New(firstName As String, lastName As String)
            Me.New(firstName, lastName, String.Empty)
        End Sub

        ''' <summary>
        ''' Phone is not assigned here, so it stays Nothing until the Phone property is set.
        ''' </summary>
        Public Sub New(firstName As String, lastName As String, email As String)
            _firstName = firstName
            _lastName = lastName
            _email = email
        End Sub

#End Region

    End Class

End Namespace
