Namespace Core.Engineering.Substances.Fluids
  Public Interface IFluid
    Inherits ISubstance

#Region " Public Enums "

    ''' <summary>
    ''' The thermodynamics region or regime in which the fluid's attributes exist.  Sources of regions
    ''' include the ASME steam tables and NIST REFPROP application (from NIST).
    ''' </summary>
    Enum ThermodynamicRegions
      Unknown
      Region1
      Region2
      Region3
      Region4
      Region5
    End Enum

#End Region 'End Region


#Region " Public Properties "

    Property AbsolutePressure As Nullable(Of Decimal)
    Property Viscosity As Nullable(Of Decimal)

#End Region 'End Region


#Region " Read-Only Public Properties "


#End Region 'End Region


  End Interface

End Namespace
