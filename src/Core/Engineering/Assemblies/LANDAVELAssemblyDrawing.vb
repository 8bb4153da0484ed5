' A drawing that links to an assembly through string id and name fields required by
' IAssemblyChildOld. It adds a ShowStandardPartNumber flag on top of the inherited LANDAVELDrawing
' behaviour.
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Assemblies
    <Serializable>
    Public Class LANDAVELAssemblyDrawing
        Inherits LANDAVELDrawing
        Implements IAssemblyChildOld

#Region "IAssemblyChildOld"

        ''' <summary>
        ''' The assembly id is kept as a String here, although Assembly itself is built from an
        ''' Integer id.
        ''' </summary>
        Private _assemblyId As String
        Private _assemblyName As String

        Public Property AssemblyId As String Implements IAssemblyChildOld.AssemblyId
            Get
                Return _assemblyId
            End Get
            Set(Value As String)
                _assemblyId = Value
            End Set
        End Property

        Public Property AssemblyName As String Implements IAssemblyChildOld.AssemblyName
            Get
                Return _assemblyName
            End Get
            Set(Value As String)
                _assemblyName = Value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' An auto-property that starts as False.
        ''' </summary>
        Public Property ShowStandardPartNumber As Boolean

#Region "Constructors"
        Sub New()
            Me.New(0)
        End Sub

        ''' <summary>
        ''' Passes only the id to the base class and leaves both assembly link fields as Nothing.
        ''' </summary>
        Sub New(ByVal id As Integer)
            MyBase.New(id)

        End Sub

#End Region

    End Class


End Namespace
