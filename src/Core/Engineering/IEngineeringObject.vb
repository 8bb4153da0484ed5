Imports System.ComponentModel
Imports Shenker.Library

Namespace Core.Engineering
  ''' <summary>
  ''' Adds an Integer Id and a Description that takes DisplaySettings, so each read can ask for text
  ''' shaped by the settings passed.
  ''' </summary>
  Public Interface IEngineeringObject
    Inherits IBusinessObject

#Region " Public Properties "

    Property Id As Integer

#End Region 'End Region


#Region " Read-Only Public Properties "

    ReadOnly Property Description(displaySettings As DisplaySettings) As String

#End Region 'End Region

  End Interface

End Namespace
