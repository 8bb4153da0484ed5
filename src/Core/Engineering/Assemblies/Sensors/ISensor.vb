Namespace Core.Engineering.Assemblies.Sensors
  Public Interface ISensor
    Inherits IAssemblyItem

#Region " Public Enums "

    ''' <summary>
    ''' Unknown is 0, so an unassigned SensorTypes value reads as Unknown.
    ''' </summary>
    Enum SensorTypes
      Unknown = 0
      Thermocouple = 100
      BeadedThermocouple = 110
      RTD = 200
      Bimetal = 300
    End Enum

    Enum SensorCategories
      StandardSensor = 100
      WireGasketLugThermocouple = 120
    End Enum

    Enum ElementTypes
      Unknown = 0
      ''' <summary>
      ''' The leading underscore keeps the member name from clashing with the Visual Basic Single
      ''' keyword.
      ''' </summary>
      _Single = 1
      Dual = 2
      Triple = 3
    End Enum

#End Region 'End Region


#Region " Public Properties "

    Property SensorType As SensorTypes
    Sub InitializeSensorType(sensorType As SensorTypes)
    Property SensorCategory As SensorCategories
    Property ColdEndTermination As ColdEndTermination
    Property AttachingDevice As AttachingDeviceProperties

#End Region 'End Region


#Region " Read-Only Public Properties "

    ''' <summary>
    ''' HasAttachingDevice, Diameter, WireCount and ElementType have no setter on this interface, so
    ''' callers can only read them.
    ''' </summary>
    ReadOnly Property HasAttachingDevice() As Boolean
    ReadOnly Property Diameter As Double
    ReadOnly Property WireCount As Integer
    ReadOnly Property ElementType As ElementTypes

#End Region 'End Region

  End Interface

End Namespace
