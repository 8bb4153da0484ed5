' Provides shared lookups for engineering data: it builds a steam state from a temperature and a
' gauge pressure in either unit standard, and it finds materials and pipes in lists retrieved from
' their resources. Each material or pipe lookup fetches a fresh list through GetMaterials or
' GetPipes and searches it. GetMaterial and GetPipe return a new default object instead of Nothing
' when no match is found.
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Resources
Imports Shenker.Library.Utilities

Namespace Core.Engineering
  Public NotInheritable Class EngineeringHelper

    ''' <summary>
    ''' Steam is built from a temperature in kelvin and an absolute pressure in MPa, and the gauge
    ''' reading is made absolute by adding one standard atmosphere, 14.6959 psi.
    ''' </summary>
    Public Shared Function GetSteam(ByVal temp As Double, ByVal gaugePressure As Double,
                                    ByVal unitStandard As EngineeringUtil.UnitStandards) As Steam
      Dim tempK As Double
      Dim pressureMPa As Double

      ' The metric branch takes the gauge pressure as already in MPa and converts only the
      ' atmosphere, about 0.1013 MPa; any other standard is treated as English, so 100 psig
      ' becomes 114.6959 psia, about 0.7908 MPa.
      If unitStandard = EngineeringUtil.UnitStandards.Metric Then
        tempK = EngineeringUtil.ConvertTemp(temp, EngineeringUtil.TemperatureUnits.DegC, EngineeringUtil.TemperatureUnits.Kelvin)
        pressureMPa = gaugePressure + EngineeringUtil.ConvertPressure(14.6959, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
      Else
        tempK = EngineeringUtil.ConvertTemp(temp, EngineeringUtil.TemperatureUnits.DegF, EngineeringUtil.TemperatureUnits.Kelvin)
        pressureMPa = EngineeringUtil.ConvertPressure(gaugePressure + 14.6959, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
      End If

      Return New Steam(tempK, pressureMPa)
    End Function

    Public Shared Function GetMaterials() As List(Of Material)
      Dim matListRes As MaterialListResource = New MaterialListResource
      Return DirectCast(matListRes.Retrieve, List(Of Material))
    End Function

    Public Shared Function GetFilteredMaterials(ByVal applicationCodesString As String) As List(Of Material)
      Return GetFilteredMaterials(applicationCodesString, Material.DataFlags.None)
    End Function
    ''' <summary>
    ''' Codes are split on the pipe character. An empty code list returns every material and ignores
    ''' dFlags; otherwise a material is kept only if it is in one of the applications and its
    ''' indexed value for dFlags is true.
    ''' </summary>
    Public Shared Function GetFilteredMaterials(ByVal applicationCodesString As String, ByVal dFlags As Material.DataFlags) As List(Of Material)
      Dim applicationCodes As List(Of String) = TextUtil.SplitIntoListOfString(applicationCodesString, "|")
      Dim materialList As List(Of Material) = GetMaterials()

      If applicationCodes.Count > 0 Then
        Dim filteredList As New List(Of Material)
        For Each materialItem In materialList
          If materialItem.IsInApplications(applicationCodes) And materialItem(dFlags) Then filteredList.Add(materialItem)
        Next

        Return filteredList
      Else
        Return materialList
      End If
    End Function

    ''' <summary>
    ''' Matches on the exact, case-sensitive name, and a null or empty name returns False.
    ''' </summary>
    Public Shared Function IsLANDAVELMaterial(ByVal name As String) As Boolean
      Dim materials As List(Of Material) = GetMaterials()
      If Not String.IsNullOrEmpty(name) Then
        Dim foundMaterial As Material = materials.Find(Function(mName) mName.Name = name)
        If foundMaterial IsNot Nothing Then Return True
      End If

      Return False
    End Function

    Public Shared Function GetMaterialByName(ByVal name As String) As Material
      ' Nothing passed for the ByRef flag goes to a temporary, so whether the material was found
      ' is not reported.
      Return GetMaterial(0, name, Nothing)
    End Function
    Public Shared Function GetMaterial(ByVal id As Integer) As Material
      Return GetMaterial(id, String.Empty, Nothing)
    End Function
    ''' <summary>
    ''' An id above zero is tried first, and the name only when that finds nothing. For example, id
    ''' 5 with no such id but a material named Steel returns Steel with the flag True. With no
    ''' match, the flag stays False and a new material carrying only the given name is returned, so
    ''' the result is never Nothing.
    ''' </summary>
    Public Shared Function GetMaterial(ByVal id As Integer, ByVal name As String, ByRef isLANDAVELMaterial As Boolean) As Material
      isLANDAVELMaterial = False
      Dim materials As List(Of Material) = GetMaterials()
      Dim foundMaterial As Material = Nothing
      If id > 0 Then foundMaterial = materials.Find(Function(m) m.Id = id)
      If foundMaterial Is Nothing And Not String.IsNullOrEmpty(name) Then foundMaterial = materials.Find(Function(m) m.Name = name)
      If foundMaterial IsNot Nothing Then
        isLANDAVELMaterial = True
        Return foundMaterial
      Else
        Return New Material(name)
      End If
    End Function


    Public Shared Function GetPipes() As List(Of Pipe)
      Dim plr As New PipeListResource
      Return DirectCast(plr.Retrieve, List(Of Pipe))
    End Function

    ''' <summary>
    ''' Sizes are compared with exact Double equality, and the first match is returned through
    ''' DeepCopy; a size of zero or less, or no match, yields a new default Pipe.
    ''' </summary>
    Public Shared Function GetPipe(ByVal size As Double) As Pipe
      Dim pipes As List(Of Pipe) = GetPipes()
      If size > 0 Then
        For Each pipeItem As Pipe In pipes
          If pipeItem.Size = size Then Return pipeItem.DeepCopy
        Next
      End If

      Return New Pipe
    End Function

  End Class
End Namespace
