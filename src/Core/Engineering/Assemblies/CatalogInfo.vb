' Holds a section code, product code and product description as plain strings, and converts them
' to and from a flat JObject. Each key carries an optional prefix so the fields can sit beside
' other data in one graph.
Imports Newtonsoft.Json.Linq
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Assemblies
    <Serializable>
    Public Class CatalogInfo

#Region " Properties "

        Private _sectionCode As String
        Public Property SectionCode As String
            Get
                Return _sectionCode
            End Get
            Set(value As String)
                _sectionCode = value
            End Set
        End Property

        Private _productCode As String
        Public Property ProductCode As String
            Get
                Return _productCode
            End Get
            Set(value As String)
                _productCode = value
            End Set
        End Property

        Private _productDescription As String
        Public Property ProductDescription As String
            Get
                Return _productDescription
            End Get
            Set(value As String)
                _productDescription = value
            End Set
        End Property

#End Region

#Region " Constructors "

        Public Sub New()
            Me.New(String.Empty)
        End Sub
        ''' <summary>
        ''' The constructors chain so that unspecified fields start as empty strings, not Nothing.
        ''' </summary>
        Public Sub New(sectionCode As String)
            Me.New(sectionCode, String.Empty, String.Empty)
        End Sub
        Public Sub New(sectionCode As String, productCode As String, productDescription As String)
            Me._sectionCode = sectionCode
            Me._productCode = productCode
            Me._productDescription = productDescription
        End Sub

#End Region

#Region " Methods "

#Region " OBJECTGRAPH "

        Public Overloads ReadOnly Property ObjectGraph As JObject
            Get
                Return Me.ObjectGraph(String.Empty)
            End Get
        End Property
        ''' <summary>
        ''' With keyPrefix "Cat_", this writes "Cat_SectionCode", "Cat_ProductCode" and
        ''' "Cat_ProductDescription"; the fields are written as they are.
        ''' </summary>
        Public Overloads ReadOnly Property ObjectGraph(keyPrefix As String) As JObject
            Get
                Dim j As JObject = New JObject
                j(keyPrefix & "SectionCode") = _sectionCode
                j(keyPrefix & "ProductCode") = _productCode
                j(keyPrefix & "ProductDescription") = _productDescription
                Return j
            End Get
        End Property
        Public Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject)
            Me.FillFromObjectGraph(jObj, String.Empty)
        End Sub
        ''' <summary>
        ''' Missing keys become empty strings and every value is trimmed, so leading and trailing
        ''' spaces are lost on a round trip through ObjectGraph.
        ''' </summary>
        Public Sub FillFromObjectGraph(jObj As Newtonsoft.Json.Linq.JObject, keyPrefix As String)
            Me._sectionCode = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "SectionCode", String.Empty))
            Me._productCode = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ProductCode", String.Empty))
            Me._productDescription = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "ProductDescription", String.Empty))
        End Sub

#End Region

#End Region

    End Class
End Namespace
