Imports PCDInfoNS

''' <summary>
''' Each test registers executables in new temporary folders under new product codes, and the
''' assembly-wide CollectionBehavior runs tests one after another, so registry writes and the
''' message-box timer of one test never overlap another's.
''' </summary>
Public Class PCDInfoTests
    ''' <summary>
    ''' Expected folders are built from the running account's special folders, so the assertions
    ''' hold on any machine.
    ''' </summary>
    Private ReadOnly LocalAppData As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
    Private ReadOnly CommonDocuments As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments)

    <Fact>
    Public Sub DescribesOneInstallationFromItsExecutable()
        ' The file version 2012.1.0.512 drives every derived value below: minor 1 becomes MR1, and
        ' the nonzero last part becomes Build512.
        Dim sExe As String = Install("2012.1.0.512", "PC-DMIS 2012 MR1")
        Dim Info As PCDInfo = Nothing
        ' Boxes returns the captions of message boxes opened during construction, so an empty list
        ' means the executable was described without any warning.
        Assert.Empty(Boxes(Sub() Info = New PCDInfo(sExe)))

        Assert.Equal(New IO.FileInfo(sExe).DirectoryName, Info.PCDInstallFolder)
        Assert.Equal("2012.1.0.512", Info.PCDFileVersionInfo.FileVersion)
        Assert.Equal("2012 MR1", Info.PCDRegistrySubkey)
        Assert.Equal("2012MR1_Build512", Info.PCDVersionString)
        ' Setup files go under common application data, user files under local application data
        ' and document files under common documents, each ending in WAI\PC-DMIS\ plus the registry
        ' subkey.
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\WAI\PC-DMIS\2012 MR1", Info.PCDSetupFilesFolder)
        Assert.Equal(LocalAppData & "\WAI\PC-DMIS\2012 MR1", Info.PCDUserFilesFolder)
        Assert.Equal(CommonDocuments & "\WAI\PC-DMIS\2012 MR1", Info.PCDDocumentFilesFolder)
        Assert.Equal("PC-DMIS 2012 MR1", Info.PCDDisplayName)
        Assert.Equal("2012.1.0.512", Info.PCDDisplayVersion)
        Assert.Equal(Environment.Is64BitOperatingSystem, Info.PCDRunsOn64BitOS)
        ' SearchOrder is absent: 146 is 10010010, read from the right.
        With Info.PCDSearchOptions
            Assert.Equal({False, True, False, False, True, False, False, True, False},
                         {.RecallAlignment_SearchesInCurrentDirectory, .RecallAlignment_SearchesInUserDirectory, .RecallAlignment_SearchesInCurrentDirectoryFirst,
                          .LoadProbe_SearchesInCurrentDirectory, .LoadProbe_SearchesInUserDirectory, .LoadProbe_SearchesInCurrentDirectoryFirst,
                          .Subroutine_SearchesInCurrentDirectory, .Subroutine_SearchesInUserDirectory, .Subroutine_SearchesInCurrentDirectoryFirst})
        End With

        ' After PCDExecutable is set, GetAllInfoAboutThisPCDVersion is called, and the values must
        ' come from 2011.3.0.0; its zero last part leaves no Build suffix.
        Info.PCDExecutable = Install("2011.3.0.0")
        Assert.Empty(Boxes(AddressOf Info.GetAllInfoAboutThisPCDVersion))
        Assert.Equal("2011MR3", Info.PCDVersionString)
        Assert.Equal(LocalAppData & "\WAI\PC-DMIS\2011 MR3", Info.PCDUserFilesFolder)
    End Sub

    <Fact>
    Public Sub OtherVersionsEntriesLeaveThisOnesSubkeyAndDisplayVersion()
        ' The 2011 MR2 executable gets both its own uninstall entry and one found through
        ' InstallSource, giving the scan two unrelated entries to pass over.
        ListBySource(Install("2011.2.0.0"), "2011_MR2")
        ' This executable has no entry, so the scan passes over every other one.
        Dim Info As New PCDInfo(MakeExecutable("2012.1.0.512"))
        ' The subkey comes from the file version alone, while the display version stays Nothing
        ' because no entry names this executable.
        Assert.Equal("2012 MR1", Info.PCDRegistrySubkey)
        Assert.Null(Info.PCDDisplayVersion)
    End Sub

    <Fact>
    Public Sub DescribesTheDefaultInstallation()
        Dim sExe As String = Install("2012.1.0.512", "PC-DMIS 2012 MR1")
        Dim Info As PCDInfo = Nothing
        ' Register rewrote the PCDLRN.Application class registration, so the default installation
        ' is expected to be the executable registered just above.
        Assert.Empty(Boxes(Sub() Info = New PCDInfo()))
        Assert.Equal(sExe, Info.PCDExecutable)
        Assert.Equal("2012MR1_Build512", Info.PCDVersionString)
        Assert.Equal("PC-DMIS 2012 MR1", Info.PCDDisplayName)
    End Sub

    <Fact>
    Public Sub ListsTheInstalledVersions()
        Dim HKLM As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
        ' Four cases: this entry is found through its UninstallString, the next two must be
        ' skipped, and the last is found only through InstallSource and the plugin's
        ' PluginsLocation.
        Dim sByUninstallString As String = Install("2012.1.0.512")
        ' The same version registered under a display name ending in "Language" is expected to be
        ' left out.
        Dim sLanguage As String = Install("2012.1.0.512", "PC-DMIS 2012 MR1 Language")
        Dim sChild As String = MakeExecutable("2012.1.0.512")
        Dim sChildKey As String = Guid.NewGuid().ToString("B")
        PCDLRN.Setup.Register(sChild, "PC-DMIS 2012 MR1", sChildKey)
        ' ParentKeyName marks the entry as a child of another product, which also keeps it out of
        ' the list.
        PCDLRN.Setup.SetValue(HKLM, PCDLRN.Setup.UninstallKey & sChildKey, "ParentKeyName", "PC-DMIS")
        Dim sByInstallSource As String = ListBySource(MakeExecutable("2011.2.0.0"), "2011_MR2")

        Dim Found As List(Of String) = Nothing
        ' The registered paths are compared in their FullName form.
        Assert.Empty(Boxes(Sub() Found = New PCDInfo(New ObjectModel.ObservableCollection(Of PCDInfo)).AllInstalledValidPCDVersions()))
        Assert.Contains(FullName(sByUninstallString), Found)
        Assert.Contains(FullName(sByInstallSource), Found)
        Assert.DoesNotContain(FullName(sLanguage), Found)
        Assert.DoesNotContain(FullName(sChild), Found)
    End Sub

    <Fact>
    Public Sub FillsTheCallersCollection()
        Dim sExe As String = Install("2012.1.0.512", "PC-DMIS 2012 MR1")
        Dim Versions As New ObjectModel.ObservableCollection(Of PCDInfo)
        Dim Scan As New PCDInfo(Versions)
        Assert.Empty(Boxes(Sub() Scan.AllInstalledValidPCDVersions(Versions)))
        ' Exactly one collected entry must have this executable, and it is a separate instance
        ' from the scanning one.
        Dim Found As PCDInfo = Assert.Single(Versions, Function(v) v.PCDExecutable = sExe)
        Assert.NotSame(Scan, Found)
        Assert.Equal("PC-DMIS 2012 MR1", Found.PCDDisplayName)
        ' Each clone is described from its own executable, and the scanning instance keeps its own.
        Assert.Equal("2012MR1_Build512", Found.PCDVersionString)
        Assert.Equal(LocalAppData & "\WAI\PC-DMIS\2012 MR1", Found.PCDUserFilesFolder)
        Assert.Null(Scan.PCDExecutable)
    End Sub

    <Fact>
    Public Sub KeepsTheVersionsWithToolkitSupport()
        ' The versions ascend, and the first two are expected to be dropped, so 2010.3.0.0 is the
        ' oldest kept and 2010.2.0.0 the newest dropped.
        Dim Paths As List(Of String) = {"2009.0.0.0", "2010.2.0.0", "2010.3.0.0", "2011.0.0.0"}.Select(AddressOf MakeExecutable).ToList()
        Dim Bar As New ProgressBar With {.Parent = New Panel()}
        Dim Label As New ToolStripStatusLabel("Ready")
        Dim Kept As List(Of String) = Nothing
        Assert.Empty(Boxes(Sub() Kept = New PCDInfo(New ObjectModel.ObservableCollection(Of PCDInfo)).AllInstalledValidPCDVersionsWithTKSupport(Paths, Bar, Label)))
        Assert.Equal(Paths.Skip(2), Kept)
        ' When the filter finishes, the progress bar must be full and the status label cleared.
        Assert.Equal(Bar.Maximum, Bar.Value)
        Assert.Equal("", Label.Text)
    End Sub

    <Fact>
    Public Sub CustomizeFolderAndFileVersion()
        Dim sExe As String = Install("2012.1.0.512")
        Dim Info As New PCDInfo(sExe)
        ' The customize files folder for 2012 MR1 is expected to equal its user files folder; the
        ' file version is read straight from the executable.
        Assert.Equal(LocalAppData & "\WAI\PC-DMIS\2012 MR1", Info.GetTheFolderNameWithTheCustomizeFiles(sExe))
        Assert.Equal("2012.1.0.512", Info.GetTheFileVersion(sExe))
    End Sub

    <Fact>
    Public Sub AlignmentFolderFollowsTheSearchOrder()
        Dim PP As New PCDLRN.PartProgram With {.Path = "\parts"}
        Dim Info As New PCDInfo(Install("2012.1.0.512"))
        ' No SearchOrder is set for 2012 MR1 here, so recalled alignments are expected in the
        ' document files folder.
        Assert.Equal(Info.PCDDocumentFilesFolder, Info.GetTheAlignmentFolderName(PP))
        ' 151 is 10010111: the current directory is searched, and first.
        SetSearchOrder("2013 MR2", 151)
        ' A subkey that no other test uses keeps this SearchOrder from changing other results.
        Assert.Equal("\parts", New PCDInfo(Install("2013.2.0.0")).GetTheAlignmentFolderName(PP))
    End Sub

    <Fact>
    Public Sub AMissingExecutableIsShownAndLeavesTheInfoUnset()
        Dim Info As PCDInfo = Nothing
        ' A missing executable must open exactly one message box and leave the described
        ' properties Nothing.
        Assert.Single(Boxes(Sub() Info = New PCDInfo("\nowhere\pcdlrn.exe")))
        Assert.Null(Info.PCDInstallFolder)
        Assert.Null(Info.PCDVersionString)
        Assert.Null(Info.PCDSearchOptions)
    End Sub

    ''' <summary>
    ''' In 2010, minors 2, 4, 7 and 9 give no MR, MR1, MR2 and MR3; in later years the minor number
    ''' is the MR. A nonzero last part adds _Build, and the first three 2010 rows give an empty
    ''' subkey.
    ''' </summary>
    <Theory>
    <InlineData("2010.2.0.0", "2010", "")>
    <InlineData("2010.4.0.7", "2010MR1_Build7", "")>
    <InlineData("2010.7.0.0", "2010MR2", "")>
    <InlineData("2010.9.0.1", "2010MR3_Build1", "2010 MR3")>
    <InlineData("2011.0.0.0", "2011", "2011")>
    <InlineData("2014.2.0.3", "2014MR2_Build3", "2014 MR2")>
    Public Sub VersionLabelAndRegistrySubkey(ByVal sVersion As String, ByVal sLabel As String, ByVal sSubkey As String)
        Dim Info As New PCDInfo(Install(sVersion))
        Assert.Equal(sLabel, Info.PCDVersionString)
        Assert.Equal(sSubkey, Info.PCDRegistrySubkey)
    End Sub

    <Fact>
    Public Sub FoldersBeforeAndFrom2010Minor6()
        ' 2010.5.0.0 is below minor 6, so setup and document files stay in the install folder and
        ' user files go in a subfolder named after the Windows user.
        Dim sOld As String = Install("2010.5.0.0")
        Dim Old As New PCDInfo(sOld)
        Dim sFolder As String = New IO.FileInfo(sOld).DirectoryName
        Assert.Equal({sFolder, sFolder & "\" & Environment.UserName, sFolder}, {Old.PCDSetupFilesFolder, Old.PCDUserFilesFolder, Old.PCDDocumentFilesFolder})
        ' Like 2010.7.0.0, minor 6 maps to the subkey 2010 MR2, and from this version on folders
        ' use the WAI\PC-DMIS layout.
        Dim NewFolders As New PCDInfo(Install("2010.6.0.0"))
        Assert.Equal(LocalAppData & "\WAI\PC-DMIS\2010 MR2", NewFolders.PCDUserFilesFolder)
        Assert.Equal(CommonDocuments & "\WAI\PC-DMIS\2010 MR2", NewFolders.PCDDocumentFilesFolder)
    End Sub

    <Fact>
    Public Sub SearchOrderIsReadFromTheRight()
        ' 256 is 100000000: only the ninth option is set.
        SetSearchOrder("2013 MR3", 256)
        ' A subkey of its own keeps this SearchOrder value apart from the next case.
        With New PCDInfo(Install("2013.3.0.0")).PCDSearchOptions
            Assert.True(.Subroutine_SearchesInCurrentDirectoryFirst)
            Assert.False(.RecallAlignment_SearchesInUserDirectory Or .LoadProbe_SearchesInUserDirectory Or .Subroutine_SearchesInUserDirectory)
        End With
        ' 63 has six digits, too few for the seven options that are always read.
        SetSearchOrder("2013 MR1", 63)
        Dim Info As PCDInfo = Nothing
        ' The unusable value is reported in exactly one message box, and the search options stay
        ' Nothing rather than partly filled.
        Assert.Single(Boxes(Sub() Info = New PCDInfo(MakeExecutable("2013.1.0.0"))))
        Assert.Null(Info.PCDSearchOptions)
    End Sub
End Class
