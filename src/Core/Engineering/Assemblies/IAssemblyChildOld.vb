Namespace Core.Engineering.Assemblies
  ''' <summary>
  ''' Holds an assembly reference as a string identifier plus a name; IAssemblyItemOld inherits it,
  ''' while IAssemblyItem declares an Integer AssemblyId instead.
  ''' </summary>
  Public Interface IAssemblyChildOld

#Region " Public Properties "

    Property AssemblyId As String
    Property AssemblyName As String

#End Region 'End Region


#Region " Read-Only Public Properties "


#End Region 'End Region

  End Interface

End Namespace
