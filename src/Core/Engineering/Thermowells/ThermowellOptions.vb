' Holds two boolean order options and turns them into a list of catalog symbols, which is rebuilt
' from the current flags each time it is read.
Namespace Core.Engineering.Thermowells
Public Class ThermowellOptions
#Region "Private Variables"
    Private _mtr As Boolean
    Private _premiumSwiftyCalc As Boolean
#End Region
#Region "Properties"
    Public Property MTR As Boolean
        Get
            Return Me._mtr
        End Get
        Set(value As Boolean)
            Me._mtr = value
        End Set
    End Property

    Public Property PremiumSwiftyCalc As Boolean
        Get
            Return Me._premiumSwiftyCalc
        End Get
        Set(value As Boolean)
            Me._premiumSwiftyCalc = value
        End Set
    End Property

    ''' <summary>
    ''' Each read returns a new list, so changing that list does not change the flags.
    ''' </summary>
    Public ReadOnly Property CatalogSymbols() As List(Of String)
        Get
            Return GetCatalogSymbols(Me._mtr, Me._premiumSwiftyCalc)
        End Get
    End Property

    ''' <summary>
    ''' Symbols are added in fixed order, M for mtr and then W for premiumSwiftyCalc: both True
    ''' gives M, W, and both False gives an empty list.
    ''' </summary>
    Public Shared Function GetCatalogSymbols(ByVal mtr As Boolean, ByVal premiumSwiftyCalc As Boolean) As List(Of String)
        Dim cats As New List(Of String)
        If mtr Then cats.Add("M")
        If premiumSwiftyCalc Then cats.Add("W")
        Return cats
    End Function
#End Region
#Region "Constructor"
    Sub New()

    End Sub
#End Region
End Class
End Namespace
