'' Each job through the real dialogs, answered by a timer that ticks inside ShowDialog.
Public Class CommonUtilitiesTests

    Private ReadOnly utilities As New CommonUtilities()

    '' Runs answer on the first open form once a dialog shows
    Private Shared Sub OnDialog(ByVal answer As Action(Of Form))
        ' The timer is set up before the browse call because ShowDialog blocks the caller. Its
        ' ticks still arrive during the dialog's modal loop. Ticks that find no open form return
        ' early and retry 300 ms later.
        Dim timer As New Timer With {.Interval = 300}
        AddHandler timer.Tick, Sub()
                                   If Application.OpenForms.Count = 0 Then Return
                                   ' Stopping before answering makes the handler act once, so
                                   ' later ticks cannot touch another form.
                                   timer.Stop()
                                   answer(Application.OpenForms(0))
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' Searches depth-first through nested controls. It returns the first control of type T whose
    ''' Text equals text, or any T when text is Nothing. It returns Nothing when nothing matches.
    ''' </summary>
    Private Shared Function FindControl(Of T As Control)(ByVal parent As Control, Optional ByVal text As String = Nothing) As T
        For Each child As Control In parent.Controls
            If TypeOf child Is T AndAlso (text Is Nothing OrElse child.Text = text) Then Return DirectCast(child, T)
            Dim found As T = FindControl(Of T)(child, text)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    '' Cancels the dialog that shows caption as its title or description
    Private Shared Sub CancelDialog(ByVal caption As String)
        OnDialog(Sub(dialog)
                     ' Passes if the form's title equals caption or any nested Label shows it.
                     Assert.True(dialog.Text = caption OrElse FindControl(Of Label)(dialog, caption) IsNot Nothing)
                     Click(dialog, "Cancel")
                 End Sub)
    End Sub

    Private Shared Sub Click(ByVal dialog As Form, ByVal button As String)
        FindControl(Of Button)(dialog, button).PerformClick()
    End Sub

    '' Picks Personal in the folder dialog that browse shows; returns whether it offered Make New Folder
    Private Shared Function PickPersonal(ByVal browse As Func(Of String)) As Boolean
        Dim newFolderShown As Boolean
        OnDialog(Sub(dialog)
                     ' The button's visibility is read before choosing a folder. The source-folder
                     ' test expects False and the extract-folder test expects True.
                     newFolderShown = FindControl(Of Button)(dialog, "Make New Folder").Visible
                     Dim tree As TreeView = FindControl(Of TreeView)(dialog)
                     ' Selects the child named "Personal" under the tree's first root node. First
                     ' throws if no such node exists.
                     tree.SelectedNode = tree.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Personal")
                     Click(dialog, "OK")
                 End Sub)
        ' browse runs after OnDialog has armed the timer, so the dialog is answered inside this
        ' call.
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Personal), browse())
        Return newFolderShown
    End Function

    <Fact>
    Public Sub BrowseForZipFileReturnsTheChosenFile()
        Dim zipFile As String = Path.Combine(Path.GetTempPath(), "CommonUtilitiesTest.zip")
        ' An empty but existing file lets the Open dialog accept the typed path.
        File.WriteAllText(zipFile, "")
        OnDialog(Sub(dialog)
                     ' Types the full path into the focused control before clicking Open.
                     dialog.ActiveControl.Text = zipFile
                     Click(dialog, "Open")
                 End Sub)
        Assert.Equal(zipFile, utilities.BrowseForZipFile())
    End Sub

    <Fact>
    Public Sub BrowseForSourceFolderReturnsTheChosenFolder()
        Assert.False(PickPersonal(AddressOf utilities.BrowseForSourceFolder))
    End Sub

    <Fact>
    Public Sub BrowseForExtractFolderReturnsTheChosenFolder()
        Assert.True(PickPersonal(AddressOf utilities.BrowseForExtractFolder))
    End Sub

    <Fact>
    Public Sub CancelReturnsEmpty()
        ' Each CancelDialog arms the timer just before its matching browse call.
        CancelDialog("Select Zip File")
        Assert.Equal("", utilities.BrowseForZipFile())
        CancelDialog("Browse for Zip Source Folder")
        Assert.Equal("", utilities.BrowseForSourceFolder())
        CancelDialog("Browse for Zip Extract Folder")
        Assert.Equal("", utilities.BrowseForExtractFolder())
    End Sub

    <Fact>
    Public Sub DeleteDirectoryContentsEmptiesTheFolderAndKeepsIt()
        ' The random name gives a fresh folder that no other run shares.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(folder, "sub", "nested"))
        File.WriteAllText(Path.Combine(folder, "top.txt"), "x")
        File.WriteAllText(Path.Combine(folder, "sub", "nested", "deep.txt"), "x")
        utilities.DeleteDirectoryContents(folder)
        ' Checks that the folder still exists and has no files or subfolders left.
        Assert.Empty(Directory.GetFileSystemEntries(folder))
        Directory.Delete(folder)
    End Sub

    <Fact>
    Public Sub DeleteDirectoryContentsOfAMissingFolderThrowsWithPrefix()
        ' Assert.Throws needs the thrown type to be exactly Exception, not a subclass. The random
        ' path is never created, so the folder is missing.
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() utilities.DeleteDirectoryContents(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())))
        Assert.StartsWith("CommonUtilities: DeleteDirectoryContents: Error: ", ex.Message)
        Assert.NotNull(ex.InnerException)
    End Sub

End Class
