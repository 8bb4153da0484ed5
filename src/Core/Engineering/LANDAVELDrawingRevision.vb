' Declares a serializable GenericObject subclass whose constructor only calls the base
' constructor.
Namespace Core.Engineering

    <Serializable> Public Class LANDAVELDrawingRevision : Inherits Shenker.Library.GenericObject

        Public Sub New()
            MyBase.New()
        End Sub

    End Class

End Namespace
