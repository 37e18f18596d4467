' Stand-in for the RARNET unpacking library, which can't be had here: only the members that the
' update centre calls, handing the work on to the SharpCompress package.
Imports System.IO
Imports SharpCompress.Archives
Imports SharpCompress.Archives.Rar
Imports SharpCompress.Common

Public Class Decompressor

    Public Class RAREntry
        Public FileName As String
    End Class

    Private ReadOnly archivePath As String

    Public Sub New(ByVal path As String)
        archivePath = path
    End Sub

    ''' <summary>The files of the archive (folders left out).</summary>
    Public ReadOnly Property RARFiles As List(Of RAREntry)
        Get
            Using archive = RarArchive.Open(archivePath)
                Return archive.Entries.Where(Function(e) Not e.IsDirectory).Select(Function(e) New RAREntry With {.FileName = e.Key}).ToList()
            End Using
        End Get
    End Property

    ''' <summary>Unpacks one file into folder, creating the folder when it is missing.</summary>
    Public Sub UnPack(ByVal fileName As String, ByVal folder As String)
        folder = folder.Replace("\"c, Path.DirectorySeparatorChar)
        Directory.CreateDirectory(folder)
        Using archive = RarArchive.Open(archivePath)
            archive.Entries.First(Function(e) e.Key = fileName).WriteToDirectory(folder, New ExtractionOptions With {.ExtractFullPath = True, .Overwrite = True})
        End Using
    End Sub
End Class
