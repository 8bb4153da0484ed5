Namespace Core.Engineering.Substances
  Public Interface ISubstance
    Inherits IEngineeringObject


#Region " Public Properties "

    ''' <summary>
    ''' All four values are Nullable(Of Decimal), so each can be Nothing independently. Callers
    ''' should check HasValue before reading a value.
    ''' </summary>
    Property Density As Nullable(Of Decimal)
    Property SpecificVolume As Nullable(Of Decimal)
    Property AbsoluteTemperature As Nullable(Of Decimal)
    Property Temperature As Nullable(Of Decimal)

#End Region 'End Region


#Region " Read-Only Public Properties "


#End Region 'End Region


  End Interface

End Namespace
