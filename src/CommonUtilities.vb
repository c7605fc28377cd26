Imports System
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Every failure is rethrown with a "CommonUtilities: &lt;method&gt;: Error:" prefix and the
''' original kept as the inner exception.
''' </summary>
Public Class CommonUtilities

    Public Function BrowseForZipFile() As String

        Try

            '' Make a dialog to select a zip file
            Dim zipFileDialog As New OpenFileDialog()
            '' Settings for the zip file dialog
            With zipFileDialog
                .AddExtension = True
                .CheckFileExists = True
                .DefaultExt = "zip"
                .Filter = "Zip Files (*.zip)|*.zip|All Files (*.*)|*.*"
                .FilterIndex = 0 ''Default to Zip Files
                .InitialDirectory = "C:\Temp\"
                .Multiselect = False ''Only do one file at a time
                .ReadOnlyChecked = False
                .RestoreDirectory = True ''Restore the leave-off directory
                .ShowReadOnly = False
                .Title = "Select Zip File"
                .ValidateNames = True
            End With '' Zip File Dialog

            '' Pop up the dialog
            zipFileDialog.ShowDialog()

            ' The dialog result is not checked, so after Cancel this returns the unset FileName,
            ' which is empty; callers treat empty as no choice.
            Return zipFileDialog.FileName ''Return the filename with fullpath

        Catch ex As Exception
            Throw New Exception("CommonUtilities: BrowseForZipFile: Error: " & ex.Message, ex)
        End Try
    End Function

    Public Function BrowseForSourceFolder() As String

        Try
            '' Make a dialog to select Folder
            Dim sourceFolderDialog As New FolderBrowserDialog()
            '' Settings for the source Folder
            With sourceFolderDialog
                .Description = "Browse for Zip Source Folder"
                .SelectedPath = "C:\Temp\" ''Initial Path
                .ShowNewFolderButton = False ''Don't create new Folders here
            End With '' Source Folder Dialog

            '' Pop up the dialog
            If sourceFolderDialog.ShowDialog() <> DialogResult.OK Then Return "" ''Cancel: no folder chosen

            '' Return the fullpath
            Return sourceFolderDialog.SelectedPath

        Catch ex As Exception
            Throw New Exception("CommonUtilities: BrowseForSourceFolder: Error: " & ex.Message, ex)
        End Try
    End Function

    Public Function BrowseForExtractFolder() As String

        Try
            '' Make a dialog to select Extract Folder
            Dim extractFolderDialog As New FolderBrowserDialog()
            '' Settings for the Extract Folder
            With extractFolderDialog
                .Description = "Browse for Zip Extract Folder"
                .SelectedPath = "C:\Temp\" ''Initial Path
                .ShowNewFolderButton = True ''Create new Folders here so I can pick it
            End With '' Extract Folder Dialog

            '' Pop up the dialog
            If extractFolderDialog.ShowDialog() <> DialogResult.OK Then Return "" ''Cancel: no folder chosen

            '' Return the fullpath
            Return extractFolderDialog.SelectedPath

        Catch ex As Exception
            Throw New Exception("CommonUtilities: BrowseForExtractFolder: Error: " & ex.Message, ex)
        End Try
    End Function


    Private Sub DeleteDirectoryFiles(ByVal FolderPath As String)

        Try
            '' First kill all of the files in this folder
            Dim folderInfo As New System.IO.DirectoryInfo(FolderPath)
            ' The file list is read once, so files created during the loop are not deleted. A
            ' read-only file makes File.Delete throw.
            Dim files() As System.IO.FileInfo = folderInfo.GetFiles()
            Dim fileInfo As System.IO.FileInfo
            For Each fileInfo In files
                '' Delete the file
                File.Delete(fileInfo.FullName)
            Next

        Catch ex As Exception
            Throw New Exception("CommonUtilities: DeleteDirectoryFiles: Error: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Empties FolderPath but keeps the folder itself. It stops at the first item that cannot be
    ''' deleted, and anything already removed stays gone.
    ''' </summary>
    Public Sub DeleteDirectoryContents(ByVal FolderPath As String)

        Try
            '' First kill all of the files in this folder, then the subfolders
            DeleteDirectoryFiles(FolderPath)

            '' Then do the subfolders - recursively
            Dim folderInfo As New System.IO.DirectoryInfo(FolderPath)
            Dim subfolders() As System.IO.DirectoryInfo = folderInfo.GetDirectories()
            Dim dirInfo As System.IO.DirectoryInfo
            For Each dirInfo In subfolders
                '' Delete the subfolder contents 
                DeleteDirectoryContents(dirInfo.FullName)

                '' Now kill the subfolder off
                Directory.Delete(dirInfo.FullName)
            Next


        Catch ex As Exception
            ' Each nesting level wraps the error again, so a file failing two subfolders below
            ' FolderPath gets this prefix three times, ahead of the DeleteDirectoryFiles one.
            Throw New Exception("CommonUtilities: DeleteDirectoryContents: Error: " & ex.Message, ex)
        End Try
    End Sub

End Class
