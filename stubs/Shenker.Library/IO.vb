' Stand-in for Shenker.Library.IO (the in-house framework's file object).
Namespace Shenker.Library.IO

    Public Class FileType
        Public Property Code As String
        Public Property MimeType As String
    End Class

    ''' <summary>A file known by id, name and path; its type comes from the extension.</summary>
    Partial Public Class GenericFile : Inherits GenericObject
        Public Sub New(id As String, name As String, path As String)
            MyBase.New(id, name)
            Me.Path = path
        End Sub
        Public Property Path As String
        Public Property BinaryContent As Byte()
        Public Property FileSize As Long
        ''' <summary>The file's name with its extension, without the folder (callers join it to one).</summary>
        Public ReadOnly Property FullName As String
            Get
                Return Name
            End Get
        End Property
        Public ReadOnly Property FileExtension As String
            Get
                Return System.IO.Path.GetExtension(If(Name, ""))
            End Get
        End Property
        Public ReadOnly Property FileType As FileType
            Get
                Return New FileType With {.Code = FileExtension.TrimStart("."c).ToUpperInvariant(), .MimeType = MimeMapping.GetMimeMapping(If(Name, ""))}
            End Get
        End Property
    End Class

End Namespace
