' Extends the shared CommonDB class with a two-argument thermowell design configuration update
' that forwards to the three-argument overload, fixing its middle flag to True.
Imports LANDAVEL.Apps.Common.CommonEnumerations
Imports LANDAVEL.Apps.Common.CommonStructures
Imports Shenker.DAL

Imports Shenker.Library
Imports Shenker.Library.Auditing

Imports Telerik.Web.UI

Partial Public Class CommonDB
    Inherits ObjectBase

#Region "Asset Certificate"

#Region "Thermowell Design"

    Public Function UpdateThermowellDesignConfiguration(ByVal config As Core.Engineering.Thermowells.ThermowellDesignConfiguration, ByVal actionBy As String) As ActionResult
        ' Callers needing that flag set to False must call the three-argument overload directly.
        Return UpdateThermowellDesignConfiguration(config, True, actionBy)
    End Function

#End Region

#End Region

End Class
