' Stand-in for Shenker.Library.Business (the in-house framework's address, name and e-mail value types).
Namespace Shenker.Library.Business

    <Serializable>
    Partial Public Class Country : Inherits GenericObject
        Public Property Abbreviation As String
        Public Property IsUSTerritory As Boolean
    End Class

    <Serializable>
    Partial Public Class StateProvince : Inherits GenericObject
        Public Enum Countries
            Unknown
            UnitedStates
            Canada
        End Enum
        Public Property Abbreviation As String
        Public Property Country As Countries
        Public Property IsUSTerritory As Boolean
    End Class

    <Serializable>
    Public Class City
        Public Property Name As String
    End Class

    Public Interface IAddress
        Property Country As Country
        Property Line1 As String
        Property Line2 As String
        Property Line3 As String
        Property Line4 As String
        Property City As City
        Property PostalCode As String
    End Interface

    <Serializable>
    Partial Public Class Address : Implements IAddress
        Public Property Country As Country = New Country Implements IAddress.Country
        Public Property Line1 As String Implements IAddress.Line1
        Public Property Line2 As String Implements IAddress.Line2
        Public Property Line3 As String Implements IAddress.Line3
        Public Property Line4 As String Implements IAddress.Line4
        Public Property City As City = New City Implements IAddress.City
        Public Property PostalCode As String Implements IAddress.PostalCode

        ''' <summary>The address on one line: street lines, then city and postal code, then the country.</summary>
        Public Overridable Overloads Function ToString(includeLines As Boolean, includeCity As Boolean, includeCountry As Boolean) As String
            Dim parts As New List(Of String)
            If includeLines Then parts.AddRange({Line1, Line2, Line3, Line4}.Where(Function(s) Not String.IsNullOrEmpty(s)))
            If includeCity Then parts.Add(Trim(City?.Name & " " & PostalCode))
            If includeCountry AndAlso Country IsNot Nothing Then parts.Add(Country.Name)
            Return String.Join(", ", parts.Where(Function(s) Not String.IsNullOrEmpty(s)))
        End Function

        Public Overrides Function ToString() As String
            Return ToString(True, True, True)
        End Function
    End Class

    <Serializable>
    Partial Public Class USAddress : Inherits Address
        Public Property State As StateProvince = New StateProvince
        Public Property ZipCode As USZipcode = New USZipcode(String.Empty)
    End Class

    <Serializable>
    Public Class USZipcode
        Public Sub New(zip As String)
            Me.Zip = zip
        End Sub
        Public Property Zip As String
        Public Overrides Function ToString() As String
            Return Zip
        End Function
    End Class

    <Serializable>
    Partial Public Class EmailAddress
        Public Sub New()
        End Sub
        Public Sub New(name As String, address As String)
            Me.Name = name : Value = address
        End Sub
        Public Property Name As String
        Public Property Value As String
        Public Overrides Function ToString() As String
            Return Value
        End Function
        Public Function ToLinkString() As String
            Return $"<a href=""mailto:{Value}"">{Value}</a>"
        End Function
    End Class

    <Serializable>
    Partial Public Class PersonName
        Public Property First As String
        Public Property Middle As String
        Public Property Last As String
        Public Property MiddleInitial As String
            Get
                Return If(String.IsNullOrEmpty(Middle), String.Empty, Middle.Substring(0, 1))
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(Middle) OrElse Not Middle.StartsWith(value) Then Middle = value
            End Set
        End Property
        Public ReadOnly Property LastNameFirst As String
            Get
                Return If(String.IsNullOrEmpty(First), Last, $"{Last}, {First}")
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return String.Join(" ", {First, Middle, Last}.Where(Function(s) Not String.IsNullOrEmpty(s)))
        End Function
    End Class

End Namespace
