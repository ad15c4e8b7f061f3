' Wraps the standard folder, open and save dialogs behind one call. OpenDialog checks the start
' folder and file name, shows the dialog chosen by the enum and puts the picked path in
' FileFolderName. Callers read FileFolderName after the call, and it changes only when the user
' confirms.
Imports System.IO

Public Class IFiles
    Public Enum DialogFileTypes
        Folder
        OpenFile
        SaveFile
    End Enum


    Public IOpenFile As New OpenFileDialog
    Public ISaveFile As New SaveFileDialog
    Public IDirectory As New FolderBrowserDialog
    Public FileFolderName As String = ""
    Sub OpenDialog(ByVal IType As DialogFileTypes, ByVal InitialDirectory As String, Optional ByVal FileName As String = "", Optional ByVal Filter As String = "")
        ' A start folder that does not exist is replaced by an empty string, so the dialog falls
        ' back to its default location.
        If InitialDirectory.Trim <> "" Then
            If Directory.Exists(InitialDirectory) = False Then InitialDirectory = ""
        End If
        ' An existing file given with a path is split: C:\Data\a.txt gives start folder C:\Data
        ' and name a.txt, overriding InitialDirectory.
        If FileName.Trim <> "" Then
            If File.Exists(FileName) Then
                If InStr(FileName, "\") > 0 Then
                    Dim fi As New FileInfo(FileName)
                    InitialDirectory = fi.DirectoryName
                    FileName = fi.Name
                End If
            End If
        End If
        ' On cancel, FileFolderName keeps its earlier value, so a caller reusing this object may
        ' see a path from a previous call.
        Select Case IType
            Case DialogFileTypes.Folder
                IDirectory.SelectedPath = InitialDirectory
                If IDirectory.ShowDialog = Windows.Forms.DialogResult.OK Then
                    FileFolderName = IDirectory.SelectedPath
                    Exit Sub
                End If
            Case DialogFileTypes.OpenFile
                IOpenFile.Filter = Filter
                IOpenFile.CheckPathExists = True
                IOpenFile.InitialDirectory = InitialDirectory
                IOpenFile.FileName = FileName
                IOpenFile.Multiselect = False
                If IOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
                    FileFolderName = IOpenFile.FileName
                    Exit Sub
                End If
            Case DialogFileTypes.SaveFile
                ISaveFile.Filter = Filter
                ISaveFile.CheckPathExists = True
                ISaveFile.InitialDirectory = InitialDirectory
                ISaveFile.FileName = FileName
                If ISaveFile.ShowDialog = Windows.Forms.DialogResult.OK Then FileFolderName = ISaveFile.FileName
        End Select
    End Sub

End Class
