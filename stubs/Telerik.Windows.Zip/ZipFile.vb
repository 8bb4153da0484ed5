' Stand-in for Telerik.Windows.Zip (commercial, not available): Extensions.ZipFile, handing on to
' System.IO.Compression.ZipFileExtensions.
Namespace Telerik.Windows.Zip.Extensions

    Public NotInheritable Class ZipFile

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Adds the file at sourceFileName to the archive under entryName, compressed.
        ''' </summary>
        Public Shared Sub CreateEntryFromFile(archive As ZipArchive, sourceFileName As String, entryName As String)
            If archive Is Nothing Then Throw New ArgumentNullException(NameOf(archive))
            System.IO.Compression.ZipFileExtensions.CreateEntryFromFile(archive.Archive, sourceFileName, entryName)
        End Sub

    End Class

End Namespace
