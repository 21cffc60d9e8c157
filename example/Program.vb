' A caller of the library: describes the default installation, or the pcdlrn.exe named as the
' argument, and lists the installed versions.
Module Program
    Sub Main(ByVal args As String())
        Dim Info As PCDInfo = If(args.Length > 0, New PCDInfo(args(0)), New PCDInfo())
        Console.WriteLine("Executable:       " & Info.PCDExecutable)
        Console.WriteLine("Install folder:   " & Info.PCDInstallFolder)
        Console.WriteLine("Version:          " & Info.PCDVersionString)
        Console.WriteLine("Registry subkey:  " & Info.PCDRegistrySubkey)
        Console.WriteLine("Display name:     " & Info.PCDDisplayName & " " & Info.PCDDisplayVersion)
        Console.WriteLine("Setup files:      " & Info.PCDSetupFilesFolder)
        Console.WriteLine("User files:       " & Info.PCDUserFilesFolder)
        Console.WriteLine("Document files:   " & Info.PCDDocumentFilesFolder)
        Console.WriteLine("64-bit OS:        " & Info.PCDRunsOn64BitOS)
        If Info.PCDSearchOptions IsNot Nothing Then
            For Each p As Reflection.PropertyInfo In GetType(SearchOptions).GetProperties()
                Console.WriteLine("  " & p.Name & ": " & p.GetValue(Info.PCDSearchOptions))
            Next
        End If

        Dim Versions As New System.Collections.ObjectModel.ObservableCollection(Of PCDInfo)
        Dim Scan As New PCDInfo(Versions)
        Dim Paths As List(Of String) = Scan.AllInstalledValidPCDVersions(Versions)
        Console.WriteLine("Installed versions:")
        For Each Version As PCDInfo In Versions
            Console.WriteLine("  " & Version.PCDExecutable & " (" & Version.PCDDisplayName & ")")
        Next
        Console.WriteLine("With toolkit support:")
        For Each sPath As String In Scan.AllInstalledValidPCDVersionsWithTKSupport(Paths)
            Console.WriteLine("  " & sPath)
        Next

        If Info.PCDExecutable Is Nothing Then Return
        Console.WriteLine("Customize files:  " & Info.GetTheFolderNameWithTheCustomizeFiles(Info.PCDExecutable))
        Console.WriteLine("File version:     " & Info.GetTheFileVersion(Info.PCDExecutable))
        ' The part program's Path is its folder; depending on the SearchOrder registry value, the
        ' alignment folder is either this folder or the document files folder.
        Dim PP As New PCDLRN.PartProgram With {.Path = Environment.CurrentDirectory}
        Console.WriteLine("Alignment folder: " & Info.GetTheAlignmentFolderName(PP))
    End Sub
End Module
