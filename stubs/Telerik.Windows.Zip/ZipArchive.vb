' Stand-in for Telerik.Windows.Zip (commercial, not available): ZipArchive and ZipArchiveMode,
' wrapping System.IO.Compression.ZipArchive.
Namespace Telerik.Windows.Zip

    Public Enum ZipArchiveMode
        Create
    End Enum

    ''' <summary>
    ''' A zip archive written to a stream. Disposing it finishes the archive; the stream stays open
    ''' when leaveOpen is True. A Nothing entryNameEncoding means the default (UTF-8 where needed).
    ''' </summary>
    Public Class ZipArchive
        Implements IDisposable

        Private ReadOnly _archive As System.IO.Compression.ZipArchive

        Public Sub New(stream As Stream, mode As ZipArchiveMode, leaveOpen As Boolean, entryNameEncoding As Encoding)
            _archive = New System.IO.Compression.ZipArchive(stream, ToSystemMode(mode), leaveOpen, entryNameEncoding)
        End Sub

        Friend ReadOnly Property Archive As System.IO.Compression.ZipArchive
            Get
                Return _archive
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            _archive.Dispose()
        End Sub

        Private Shared Function ToSystemMode(mode As ZipArchiveMode) As System.IO.Compression.ZipArchiveMode
            Select Case mode
                Case ZipArchiveMode.Create
                    Return System.IO.Compression.ZipArchiveMode.Create
                Case Else
                    Throw New ArgumentOutOfRangeException(NameOf(mode))
            End Select
        End Function

    End Class

End Namespace
