'' Calls each job of CommonUtilities as a calling program does: Example.exe <folder to empty>
Module Example

    Sub Main(ByVal args() As String)
        Dim utilities As New CommonUtilities.CommonUtilities()
        Console.WriteLine(utilities.BrowseForZipFile())
        Console.WriteLine(utilities.BrowseForSourceFolder())
        Console.WriteLine(utilities.BrowseForExtractFolder())
        utilities.DeleteDirectoryContents(args(0))
        Console.WriteLine("Emptied " & args(0))
    End Sub

End Module
