' Stand-in for the Scripting Runtime's FileSystemObject (COM, scrrun.dll), done with System.IO.
Imports System.Runtime.InteropServices

Namespace Scripting

    Public Enum SpecialFolderConst
        WindowsFolder = 0
    End Enum

    ''' <summary>Declared by the program; nothing calls it.</summary>
    Public Class TextStream
    End Class

    ''' <summary>A folder; its default value is its Path.</summary>
    Public Class Folder
        Public ReadOnly Property Path As String
        Friend Sub New(p As String)
            Path = p
        End Sub
        Public Overrides Function ToString() As String
            Return Path
        End Function
        Public Shared Widening Operator CType(f As Folder) As String
            Return f?.Path
        End Operator
    End Class

    <ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject
        Public Function FileExists(FileSpec As String) As Boolean
            Return IO.File.Exists(FileSpec)
        End Function

        Public Function FolderExists(FolderSpec As String) As Boolean
            Return IO.Directory.Exists(FolderSpec)
        End Function

        ''' <summary>Makes one folder: fails when it exists or its parent doesn't, as the real one does.</summary>
        Public Function CreateFolder(Path As String) As Folder
            If IO.Directory.Exists(Path) Then Throw New IO.IOException("File already exists")
            Dim parent = Path.Substring(0, Math.Max(0, Path.TrimEnd("\"c, "/"c).LastIndexOfAny({"\"c, "/"c})))
            If parent <> "" AndAlso Not parent.EndsWith(":") AndAlso Not IO.Directory.Exists(parent) Then Throw New IO.DirectoryNotFoundException("Path not found")
            IO.Directory.CreateDirectory(Path)
            Return New Folder(Path)
        End Function

        ''' <summary>A Destination ending in a separator means "into that folder".</summary>
        Public Sub CopyFile(Source As String, Destination As String, Optional OverWriteFiles As Boolean = True)
            If Destination.EndsWith("\") OrElse Destination.EndsWith("/") Then Destination &= IO.Path.GetFileName(Source.Replace("\"c, "/"c))
            IO.File.Copy(Source, Destination, OverWriteFiles)
        End Sub

        ''' <summary>The program asks only for WindowsFolder.</summary>
        Public Function GetSpecialFolder(SpecialFolder As SpecialFolderConst) As Folder
            Return New Folder(Environment.GetFolderPath(Environment.SpecialFolder.Windows))
        End Function
    End Class
End Namespace
