' Declares the two stress kinds, drag and lift, as an enumeration nested in the report class.
Namespace Core.Engineering.Thermowells
Partial Public Class ThermowellDesignReport
    Inherits LANDAVEL.Apps.Common.Core.Account.LANDAVELAccountChild
#Region "Enumerations"
    Public Enum StressTypes
        Drag
        Lift
    End Enum
#End Region
End Class
End Namespace
