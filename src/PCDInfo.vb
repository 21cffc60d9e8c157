' Describes one installation of a target application, located through its pcdlrn.exe path, and can
' list every installation that the uninstall registry reveals. GetAllInfoAboutThisPCDVersion is
' the hub. Starting from PCDExecutable, it reads the file version, derives a registry subkey and a
' version label from the major and minor parts, and resolves shared, per-user and document
' folders. It then matches the uninstall entry for a display name and finally decodes search-order
' digits from the current user's options key. The executable comes from the COM registration, from
' a caller, or, during enumeration, from uninstall entries, where each hit is cloned from this
' instance and described again. Most methods catch their own errors and show a message box, so a
' failed step leaves fields at earlier values instead of propagating.
Imports System.Windows.Forms

Public Class PCDInfo
    Implements ICloneable

    ''' <summary>
    ''' Chooses what GetTheFolderName returns, but only in its fallback for versions older than 2010
    ''' with minor part 6. There, CUSTOMIZEFOLDER adds a user-name subfolder under the install
    ''' folder, and the other two give the install folder itself.
    ''' </summary>
    Public Enum EnumFolder
        CUSTOMIZEFOLDER = 0
        SETUPFILESFOLDER = 1
        DEFAULTFOLDERPROBESALIGNMENTPP = 2
    End Enum

    Declare Function SHGetSpecialFolderPath Lib "shell32.dll" Alias "SHGetSpecialFolderPathA" (ByVal hwndowner As IntPtr, ByVal lpszPath As String, ByVal nFolder As Long, ByVal fCreate As Long) As Long
    ''' <summary>
    ''' Shell folder identifiers passed to GetSpecialFolderLocation: 28 is local application data,
    ''' 35 is shared application data, 46 is shared documents.
    ''' </summary>
    Const CSIDL_LOCAL_APPDATA As Integer = 28
    Const CSIDL_COMMON_APPDATA = 35
    Const CSIDL_COMMON_DOCUMENTS As Integer = 46

    ''' <summary>
    ''' Backing fields for the properties below, hidden by the attribute from debugger variable
    ''' windows. GetAllInfoAboutThisPCDVersion fills most of them.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _PCDRegistrySubkey As String
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _PCDSetupFilesFolder As String
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _PCDUserFilesFolder As String
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _PCDDocumentFilesFolder As String
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _PCDInstallFolder As String
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _PCDExecutable As String
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _PCDDisplayName As String
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _PCDVersionString As String
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _PCDFileVersionInfo As System.Diagnostics.FileVersionInfo
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _PCDRunsOn64BitOS As Boolean
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _PCDSearchOptions As SearchOptions

    ''' <summary>
    ''' Base folders resolved by GetAllInfoAboutThisPCDVersion and fed to GetTheFolderName. On an
    ''' instance built with the collection constructor they stay Nothing until that method runs.
    ''' </summary>
    Private Folder_COMMON_APPDATA As String
    Private Folder_LOCAL_APPDATA As String
    Private Folder_COMMON_DOCUMENTS As String

    ''' <summary>
    ''' Result lists returned to callers as the same objects. Each listing call clears its list
    ''' before refilling it, so a list a caller kept changes on the next call.
    ''' </summary>
    Dim _AllInstalledValidPCDVersionsWithTKSupport As New List(Of String)
    Dim _AllInstalledValidPCDVersions As New List(Of String)

    ''' <summary>
    ''' Receives one described clone per installation found during enumeration. Constructor 3
    ''' replaces it with the caller's collection so the clones land there. No member clears it, so
    ''' each enumeration appends its clones again.
    ''' </summary>
    Dim i_PCDVersions As New System.Collections.ObjectModel.ObservableCollection(Of PCDInfo)

    Public Property PCDRegistrySubkey As String
        Get
            Return _PCDRegistrySubkey
        End Get
        Set(value As String)
            _PCDRegistrySubkey = value
        End Set
    End Property

    ''' <summary>
    ''' These folder properties are only set inside GetAllInfoAboutThisPCDVersion.
    ''' </summary>
    Public ReadOnly Property PCDSetupFilesFolder As String
        Get
            Return _PCDSetupFilesFolder
        End Get
    End Property

    Public ReadOnly Property PCDUserFilesFolder As String
        Get
            Return _PCDUserFilesFolder
        End Get
    End Property

    Public ReadOnly Property PCDDocumentFilesFolder As String
        Get
            Return _PCDDocumentFilesFolder
        End Get
    End Property

    Public Property PCDInstallFolder As String
        Get
            Return _PCDInstallFolder
        End Get
        Set(value As String)
            _PCDInstallFolder = value
        End Set
    End Property

    Public Property PCDExecutable As String
        Get
            Return _PCDExecutable
        End Get
        Set(value As String)
            _PCDExecutable = value
        End Set
    End Property

    Public Property PCDVersionString As String
        Get
            Return _PCDVersionString
        End Get
        Set(value As String)
            _PCDVersionString = value
        End Set
    End Property

    Public Property PCDDisplayName As String
        Get
            Return _PCDDisplayName
        End Get
        Set(value As String)
            _PCDDisplayName = value
        End Set
    End Property

    ''' <summary>
    ''' Auto property filled from the uninstall entry's DisplayVersion, either by
    ''' GetPCDDisplayNameFromRegistry on a match or by the enumeration before it describes a clone.
    ''' </summary>
    Public Property PCDDisplayVersion As String

    Public Property PCDFileVersionInfo As System.Diagnostics.FileVersionInfo
        Get
            Return _PCDFileVersionInfo
        End Get
        Set(value As System.Diagnostics.FileVersionInfo)
            _PCDFileVersionInfo = value
        End Set
    End Property

    Public ReadOnly Property PCDRunsOn64BitOS As Boolean
        Get
            Return _PCDRunsOn64BitOS
        End Get
    End Property

    Public ReadOnly Property PCDSearchOptions As SearchOptions
        Get
            Return _PCDSearchOptions
        End Get
    End Property

    'Constructor
    Public Sub New()
        Try
            Trace.WriteLine("New Entry - PCDInfo")
            ' Takes the executable from the COM registration. If none is found, the value is
            ' Nothing, FileInfo throws inside GetAllInfoAboutThisPCDVersion, and that method's own
            ' Catch shows the message, so the other fields stay empty.
            _PCDExecutable = GetPCDExecutableFromRegistry()
            Trace.WriteLine("Me.PCDExecutabe - " & PCDExecutable)
            GetAllInfoAboutThisPCDVersion()
            Trace.WriteLine("New Exit")
            Trace.Flush()
        Catch ex As Exception
            GenericExeptionMessage(ex, "Sub New()")
        End Try
    End Sub

    'Constructor 2
    Public Sub New(ByVal sExecutable As String)
        Try
            ' Uses the caller's path as given; GetAllInfoAboutThisPCDVersion reports a missing
            ' file and fills nothing.
            _PCDExecutable = sExecutable
            GetAllInfoAboutThisPCDVersion()
            Trace.WriteLine("New Exit sExecutable:" & sExecutable)
        Catch ex As Exception
            GenericExeptionMessage(ex, "Sub New(ByVal LocForm As Form, ByVal sExecutable As String)")
        End Try
    End Sub

    'Constructor 3
    Public Sub New(ByRef PCDVersions As System.Collections.ObjectModel.ObservableCollection(Of PCDInfo))
        Try
            ' Only stores the caller's collection; no file or registry is read. Every property
            ' stays empty, and AllInstalledValidPCDVersions then fills the collection with
            ' described clones.
            i_PCDVersions = PCDVersions
        Catch ex As Exception
            GenericExeptionMessage(ex, "PCDInfo - Sub New(ByRef PCDVersions As ObservableCollection(Of PCDInfo))")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the descriptive fields from PCDExecutable in dependency order: install folder, version
    ''' info, version strings, base folders, the folders built from them, the uninstall match, OS
    ''' bitness, then search options. A throw at any step skips all later steps and shows a message,
    ''' leaving those fields with their earlier values.
    ''' </summary>
    Public Sub GetAllInfoAboutThisPCDVersion()
        Try
            Dim finfo As System.IO.FileInfo

            Trace.WriteLine("GetAllInfoAboutThisPCDVersion Entry - PCDInfo")
            Trace.WriteLine("Me.PCDExecutable - " & PCDExecutable)

            ' A missing file throws here, before any other field is written.
            finfo = New System.IO.FileInfo(PCDExecutable)
            If finfo IsNot Nothing AndAlso finfo.Exists Then
                _PCDInstallFolder = finfo.DirectoryName
            Else
                Throw New Exception("GetAllInfoAboutThisPCDVersion - File doesn't exist -" & PCDExecutable)
            End If

            ' Reassigned on every call, not only when Nothing. A clone arrives carrying the
            ' original's version info, and the helpers below reload it only when it is Nothing, so
            ' without this they would describe the wrong file.
            PCDFileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(PCDExecutable)
            Trace.WriteLine("FileVersionInfo.GetVersionInfo(Me.PCDExecutabe) - " & PCDExecutable)

            ' Both strings read PCDFileVersionInfo, so they must follow the line above. Example:
            ' version 2011.1 with private part 200 gives subkey "2011 MR1" and version string
            ' "2011MR1_Build200".
            PCDRegistrySubkey = GetTheRegistryString()
            Trace.WriteLine("Me.PCDRegistrySubkey - " & PCDRegistrySubkey)

            PCDVersionString = GetThePCDVersionString()
            Trace.WriteLine("Me.PCDVersionString - " & PCDVersionString)

            ' All three base folders must be resolved before GetTheFolderName combines them below.
            Folder_COMMON_APPDATA = GetSpecialFolderLocation(PCDInfo.CSIDL_COMMON_APPDATA)
            Trace.WriteLine("Me.Folder_COMMON_APPDATA - " & Folder_COMMON_APPDATA)

            Folder_LOCAL_APPDATA = GetSpecialFolderLocation(PCDInfo.CSIDL_LOCAL_APPDATA)
            Trace.WriteLine("Me.Folder_LOCAL_APPDATA - " & Folder_LOCAL_APPDATA)

            Folder_COMMON_DOCUMENTS = GetSpecialFolderLocation(PCDInfo.CSIDL_COMMON_DOCUMENTS)
            Trace.WriteLine("Me.Folder_COMMON_DOCUMENTS - " & Folder_COMMON_DOCUMENTS)

            ' Shared data gets setup files, local data gets user files, and shared documents get
            ' document files. For versions before 2010 minor 6, all three fall back to the install
            ' folder.
            _PCDSetupFilesFolder = GetTheFolderName(Folder_COMMON_APPDATA, PCDExecutable, PCDInfo.EnumFolder.SETUPFILESFOLDER)
            Trace.WriteLine("Me.PCDSetupFilesFolder - " & PCDSetupFilesFolder)

            _PCDUserFilesFolder = GetTheFolderName(Folder_LOCAL_APPDATA, PCDExecutable, PCDInfo.EnumFolder.CUSTOMIZEFOLDER)
            Trace.WriteLine("Me.PCDUserFilesFolder - " & PCDUserFilesFolder)

            _PCDDocumentFilesFolder = GetTheFolderName(Folder_COMMON_DOCUMENTS, PCDExecutable, PCDInfo.EnumFolder.DEFAULTFOLDERPROBESALIGNMENTPP)
            Trace.WriteLine("Me.PCDDocumentFilesFolder - " & PCDDocumentFilesFolder)

            ' While scanning, this call writes PCDDisplayName, and PCDRegistrySubkey and
            ' PCDDisplayVersion from the entry that matches. The assignment then replaces the
            ' display name with the result, which is String.Empty when no entry matches.
            _PCDDisplayName = GetPCDDisplayNameFromRegistry()
            Trace.WriteLine("Me.PCDDisplayName - " & PCDDisplayName)

            _PCDRunsOn64BitOS = Is64BitOS()
            Trace.WriteLine("Me.PCDRunsOn64BitOS: " & PCDRunsOn64BitOS)

            ' This must stay after GetPCDDisplayNameFromRegistry. GetSearchOptions builds its
            ' registry path from PCDRegistrySubkey, which the matching entry's install source may
            ' have set in place of the value GetTheRegistryString set.
            _PCDSearchOptions = GetSearchOptions()

            Trace.WriteLine("GetAllInfoAboutThisPCDVersion Exit")
        Catch ex As Exception
            GenericExeptionMessage(ex, "GetAllInfoAboutThisPCDVersion")
        Finally
            Trace.Flush()
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the executable through COM registration. The ProgID's CLSID subkey gives the class
    ''' GUID, and that class's LocalServer32 default value gives the server path. Returns Nothing
    ''' when either key is missing or a read fails, for example when a default value is absent and
    ''' ToString throws.
    ''' </summary>
    Private Function GetPCDExecutableFromRegistry() As String
        GetPCDExecutableFromRegistry = Nothing
        Dim sGUID As String
        Dim rkCLSIDPCDLRNApplication As Microsoft.Win32.RegistryKey
        Dim sPCDExecutableFromRegistry As String = Nothing

        Try
            Trace.WriteLine("Function GetPCDExecutableFromRegistry() ---------------------------------------------------------")
            rkCLSIDPCDLRNApplication = My.Computer.Registry.ClassesRoot.OpenSubKey("PCDLRN.Application\CLSID\")
            If rkCLSIDPCDLRNApplication IsNot Nothing Then
                sGUID = rkCLSIDPCDLRNApplication.GetValue("").ToString
                Trace.WriteLine("sGUID - " & sGUID)
                'read the Executable from the Registry
                Dim sRegistrySubKey As String
                sRegistrySubKey = "CLSID\" & sGUID & "\LocalServer32"
                ' On a 64-bit OS the lookup uses the 32-bit registration view. Example: GUID {X}
                ' gives Wow6432Node\CLSID\{X}\LocalServer32 under HKEY_CLASSES_ROOT.
                If Is64BitOS() Then sRegistrySubKey = "Wow6432Node\" & sRegistrySubKey
                Trace.WriteLine("sRegistrySubKey - " & sRegistrySubKey)
                Dim rkLocalServer32 As Microsoft.Win32.RegistryKey = My.Computer.Registry.ClassesRoot.OpenSubKey(sRegistrySubKey)
                If rkLocalServer32 IsNot Nothing Then
                    sPCDExecutableFromRegistry = rkLocalServer32.GetValue("").ToString
                    ' Quotes are stripped so the path can go straight to FileInfo and be compared
                    ' with paths built from uninstall entries.
                    sPCDExecutableFromRegistry = sPCDExecutableFromRegistry.Replace("""", "")
                End If
                Trace.WriteLine("GetPCDExecutableFromRegistry - " & sPCDExecutableFromRegistry)
            End If 'CLSID
        Catch ex As Exception
            GenericExeptionMessage(ex, "GetPCDExecutableFromRegistry")
        Finally
            Trace.Flush()
        End Try
        Return sPCDExecutableFromRegistry

    End Function

    ''' <summary>
    ''' Builds a label with no spaces: the major part, then an MR suffix from the minor part, then
    ''' _Build and the private part when it is nonzero. For 2010, each suffix covers three minor
    ''' values (3–5 MR1, 6–8 MR2, 9–11 MR3). From 2011 on, minors 1, 2 and 3 map one to one, and
    ''' other minors add nothing.
    ''' </summary>
    Private Function GetThePCDVersionString() As String
        GetThePCDVersionString = String.Empty

        Try
            If PCDFileVersionInfo Is Nothing Then
                _PCDFileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(PCDExecutable)
            End If

            ' The Integer converts to Boolean, so any nonzero major counts as true, and a zero
            ' major leaves String.Empty. Example: 2010.7 with private part 0 gives "2010MR2";
            ' 2012.3 with private part 154 gives "2012MR3_Build154".
            If PCDFileVersionInfo.FileMajorPart Then
                GetThePCDVersionString = PCDFileVersionInfo.FileMajorPart.ToString

                If PCDFileVersionInfo.FileMajorPart = 2010 Then
                    Select Case PCDFileVersionInfo.FileMinorPart
                        Case 0, 1, 2
                        Case 3, 4, 5
                            GetThePCDVersionString &= "MR1"
                        Case 6, 7, 8
                            GetThePCDVersionString &= "MR2"
                        Case 9, 10, 11
                            GetThePCDVersionString &= "MR3"
                    End Select
                End If

                If PCDFileVersionInfo.FileMajorPart >= 2011 Then
                    Select Case PCDFileVersionInfo.FileMinorPart
                        Case 0
                        Case 1
                            GetThePCDVersionString &= "MR1"
                        Case 2
                            GetThePCDVersionString &= "MR2"
                        Case 3
                            GetThePCDVersionString &= "MR3"
                    End Select
                End If

                ' The same nonzero test applies, so a private part of 0 adds no build suffix.
                If PCDFileVersionInfo.FilePrivatePart Then
                    GetThePCDVersionString &= "_Build" & PCDFileVersionInfo.FilePrivatePart
                End If

            End If

        Catch ex As Exception
            GenericExeptionMessage(ex, "GetThePCDVersionString")
        End Try
    End Function

    ''' <summary>
    ''' Derives the subkey name, with a space before the suffix, that GetSearchOptions places under
    ''' the options key. For 2010, only minors 9–11 give a value ("2010 MR3"); other 2010 minors,
    ''' majors below 2010 and a zero major return String.Empty. From 2011 the major always appears:
    ''' 2013.2 gives "2013 MR2" and 2013.5 gives "2013". With no Try here, a failure propagates to
    ''' GetAllInfoAboutThisPCDVersion's Catch.
    ''' </summary>
    Private Function GetTheRegistryString() As String
        GetTheRegistryString = String.Empty

        If PCDFileVersionInfo Is Nothing Then
            _PCDFileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(PCDExecutable)
        End If

        If PCDFileVersionInfo.FileMajorPart Then
            Select Case PCDFileVersionInfo.FileMajorPart
                Case 2010
                    Select Case PCDFileVersionInfo.FileMinorPart
                        Case 9, 10, 11
                            GetTheRegistryString = PCDFileVersionInfo.FileMajorPart.ToString & " MR3"
                    End Select
                Case Is >= 2011
                    GetTheRegistryString = PCDFileVersionInfo.FileMajorPart.ToString
                    Select Case PCDFileVersionInfo.FileMinorPart
                        Case 0
                        Case 1
                            GetTheRegistryString &= " MR1"
                        Case 2
                            GetTheRegistryString &= " MR2"
                        Case 3
                            GetTheRegistryString &= " MR3"
                    End Select
            End Select

        End If
    End Function

    ''' <summary>
    ''' Delegates the lookup to clsSpecialFolder and traces the result. On failure it shows a
    ''' message and returns String.Empty, and for newer versions GetTheFolderName then builds a path
    ''' that starts with a backslash.
    ''' </summary>
    Private Function GetSpecialFolderLocation(ByRef CSIDL As Integer) As String
        GetSpecialFolderLocation = String.Empty

        Try
            Dim fl As New clsSpecialFolder
            GetSpecialFolderLocation = fl.GetSpecialFolderLocation(CSIDL)
            Trace.WriteLine("GetSpecialFolderLocation - CSIDL: " & CSIDL & " GetSpecialFolderLocation=" & GetSpecialFolderLocation)
        Catch ex As Exception
            GenericExeptionMessage(ex, "GetSpecialFolderLocation")
        End Try
    End Function

    ''' <summary>
    ''' The version decision reads PCDExecutable's file version; sPCDExecutable is only used for the
    ''' fallback folder. For 2010 from minor 6 on, and for 2011 onwards, the result is the base path
    ''' plus a fixed vendor subpath plus a label. A minor outside the listed cases leaves the label
    ''' empty, so the path ends in a backslash.
    ''' </summary>
    Private Function GetTheFolderName(ByVal sDefaultDataPath As String, ByVal sPCDExecutable As String, ByVal FolderType As PCDInfo.EnumFolder) As String

        GetTheFolderName = String.Empty

        If PCDFileVersionInfo Is Nothing Then
            _PCDFileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(PCDExecutable)
        End If
        Dim FolderSearchString As String = String.Empty

        ' Example: base <base> and version 2010.10 give <base>\...\2010 MR3, whatever FolderType
        ' is; 2012.1 gives the label "2012 MR1".
        If PCDFileVersionInfo.FileMajorPart = 2010 And PCDFileVersionInfo.FileMinorPart >= 6 Then
            Select Case PCDFileVersionInfo.FileMinorPart
                Case 6, 7, 8 : FolderSearchString = PCDFileVersionInfo.FileMajorPart & " MR2"
                Case 9, 10, 11 : FolderSearchString = PCDFileVersionInfo.FileMajorPart & " MR3"
            End Select
            GetTheFolderName = sDefaultDataPath & "\WAI\PC-DMIS\" & FolderSearchString
        Else
            If PCDFileVersionInfo.FileMajorPart >= 2011 Then
                Select Case PCDFileVersionInfo.FileMinorPart
                    Case 0 : FolderSearchString = PCDFileVersionInfo.FileMajorPart.ToString
                    Case 1 : FolderSearchString = PCDFileVersionInfo.FileMajorPart.ToString & " MR1"
                    Case 2 : FolderSearchString = PCDFileVersionInfo.FileMajorPart.ToString & " MR2"
                    Case 3 : FolderSearchString = PCDFileVersionInfo.FileMajorPart.ToString & " MR3"
                End Select
                GetTheFolderName = sDefaultDataPath & "\WAI\PC-DMIS\" & FolderSearchString
            Else
                'Make it backwards compatible to PC-DMIS 2010
                Dim finfo As New System.IO.FileInfo(sPCDExecutable)
                If finfo IsNot Nothing Then
                    Select Case FolderType
                        Case PCDInfo.EnumFolder.CUSTOMIZEFOLDER : GetTheFolderName = finfo.DirectoryName & "\" & Environment.UserName
                        Case PCDInfo.EnumFolder.SETUPFILESFOLDER, PCDInfo.EnumFolder.DEFAULTFOLDERPROBESALIGNMENTPP : GetTheFolderName = finfo.DirectoryName
                    End Select
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Reads SearchOrder from the current user's options key for PCDRegistrySubkey and sets
    ''' SearchOptions flags from the digits of the string TypeConversion.Dec2Bin returns. A missing
    ''' value falls back to 146. Any exception, including a digit string shorter than seven
    ''' characters, shows a message and returns Nothing. GetTheAlignmentFolderName then reports an
    ''' error from its Catch and returns String.Empty.
    ''' </summary>
    Private Function GetSearchOptions() As SearchOptions
        GetSearchOptions = Nothing
        Try
            Trace.WriteLine("GetSearchOptions Entry")

            ' An empty PCDRegistrySubkey would leave a doubled backslash before Option, and the
            ' Replace collapses it. Example: subkey "2011 MR1" reads HKEY_CURRENT_USER\...\2011
            ' MR1\Option.
            Dim sReadFrom As String = "HKEY_CURRENT_USER\Software\WAI\PC-DMIS\" & PCDRegistrySubkey & "\Option"
            sReadFrom = sReadFrom.Replace("\\", "\")
            Dim sSearchOption As String
            ' Registry.GetValue returns Nothing when the key or the value is missing, which
            ' triggers the fallback below.
            sSearchOption = My.Computer.Registry.GetValue(sReadFrom, "SearchOrder", Nothing)
            If sSearchOption Is Nothing Then
                sSearchOption = "146"
            End If
            Trace.WriteLine("sReadFrom: " & sReadFrom)
            Trace.WriteLine("sSearchOption: " & sSearchOption)
            ' CLng throws on non-numeric text, which ends in the Catch.
            Dim sBinaryNumber As String = TypeConversion.Dec2Bin(CLng(sSearchOption))
            Dim charArray As Char() = sBinaryNumber.ToCharArray
            Dim sNewArray() As Char = Nothing
            Dim iPos As Integer = 0

            'Change the Array, because it should start from the right
            For i = charArray.Length - 1 To 0 Step -1
                iPos += 1
                Array.Resize(sNewArray, iPos)
                sNewArray(sNewArray.Length - 1) = charArray(i)
            Next i
            Dim TheSearchOptions As New SearchOptions
            ' Digits 0–2 belong to alignment recall, 3–5 to probe loading and 6–8 to subroutines.
            ' Each group reads as current directory, user directory, then current directory first.
            ' Indexes 0–6 are read unchecked; 7 and 8 are read only when the string is long
            ' enough, otherwise those two flags are not assigned.
            If sNewArray(0) = "1" Then TheSearchOptions.RecallAlignment_SearchesInCurrentDirectory = True
            If sNewArray(1) = "1" Then TheSearchOptions.RecallAlignment_SearchesInUserDirectory = True
            If sNewArray(2) = "1" Then TheSearchOptions.RecallAlignment_SearchesInCurrentDirectoryFirst = True

            If sNewArray(3) = "1" Then TheSearchOptions.LoadProbe_SearchesInCurrentDirectory = True
            If sNewArray(4) = "1" Then TheSearchOptions.LoadProbe_SearchesInUserDirectory = True
            If sNewArray(5) = "1" Then TheSearchOptions.LoadProbe_SearchesInCurrentDirectoryFirst = True

            If sNewArray(6) = "1" Then TheSearchOptions.Subroutine_SearchesInCurrentDirectory = True
            If sNewArray.Length > 7 Then
                If sNewArray(7) = "1" Then TheSearchOptions.Subroutine_SearchesInUserDirectory = True
            End If
            If sNewArray.Length > 8 Then
                If sNewArray(8) = "1" Then TheSearchOptions.Subroutine_SearchesInCurrentDirectoryFirst = True
            End If

            With TheSearchOptions
                Trace.WriteLine("RecallAlignment_SearchesInCurrentDirectory: " & .RecallAlignment_SearchesInCurrentDirectory)
                Trace.WriteLine("RecallAlignment_SearchesInUserDirectory: " & .RecallAlignment_SearchesInUserDirectory)
                Trace.WriteLine("RecallAlignment_SearchesInCurrentDirectoryFirst: " & .RecallAlignment_SearchesInCurrentDirectoryFirst)

                Trace.WriteLine("LoadProbe_SearchesInCurrentDirectory: " & .LoadProbe_SearchesInCurrentDirectory)
                Trace.WriteLine("LoadProbe_SearchesInUserDirectory: " & .LoadProbe_SearchesInUserDirectory)
                Trace.WriteLine("LoadProbe_SearchesInCurrentDirectoryFirst: " & .LoadProbe_SearchesInCurrentDirectoryFirst)

                Trace.WriteLine("Subroutine_SearchesInCurrentDirectory: " & .Subroutine_SearchesInCurrentDirectory)
                Trace.WriteLine("Subroutine_SearchesInUserDirectory: " & .Subroutine_SearchesInUserDirectory)
                Trace.WriteLine("Subroutine_SearchesInCurrentDirectoryFirst: " & .Subroutine_SearchesInCurrentDirectoryFirst)
            End With


            Trace.WriteLine("GetSearchOptions Exit")

            Return TheSearchOptions
        Catch ex As Exception
            GenericExeptionMessage(ex, "GetSearchOptions")
        End Try

    End Function

    ''' <summary>
    ''' Picks the alignment folder. It returns the part program's path when current-directory search
    ''' is on and either comes first or user-directory search is off. Otherwise it returns
    ''' PCDDocumentFilesFolder when user-directory search is on, and String.Empty when neither
    ''' applies. Example: current on, user on, first off gives the document folder. When
    ''' PCDSearchOptions is Nothing, the access throws and the Catch shows a message.
    ''' </summary>
    Public Function GetTheAlignmentFolderName(ByVal PP As PCDLRN.PartProgram) As String
        GetTheAlignmentFolderName = String.Empty

        Try
            With PCDSearchOptions
                If .RecallAlignment_SearchesInCurrentDirectory AndAlso (.RecallAlignment_SearchesInCurrentDirectoryFirst OrElse Not .RecallAlignment_SearchesInUserDirectory) Then
                    GetTheAlignmentFolderName = PP.Path
                ElseIf .RecallAlignment_SearchesInUserDirectory Then
                    GetTheAlignmentFolderName = PCDDocumentFilesFolder
                End If
            End With
        Catch ex As Exception
            GenericExeptionMessage(ex, "GetTheAlignmentFolderName")
        End Try
    End Function


    ''' <summary>
    ''' Scans the HKLM uninstall entries for a PC-DMIS entry whose derived pcdlrn.exe path equals
    ''' PCDExecutable, and returns that entry's DisplayName. Returns String.Empty when none matches.
    ''' It overwrites PCDDisplayName for entries it examines, and PCDRegistrySubkey and
    ''' PCDDisplayVersion only with those of the entry that matches.
    ''' </summary>
    Private Function GetPCDDisplayNameFromRegistry() As String
        GetPCDDisplayNameFromRegistry = String.Empty

        Try
            Trace.WriteLine("Function GetPCDDisplayNameFromRegistry() ---------------------------------------------------------")

            Dim rkUninstallPCDMISVersion As Microsoft.Win32.RegistryKey
            Dim sArrayPCDMISVersions() As String
            Dim sSubKey As String
            Dim sSubKeyName As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
            rkUninstallPCDMISVersion = My.Computer.Registry.LocalMachine.OpenSubKey(sSubKeyName)
            ' Searches only the native uninstall view, unlike AllInstalledValidPCDVersions, which
            ' also scans Wow6432Node.
            sArrayPCDMISVersions = rkUninstallPCDMISVersion.GetSubKeyNames()

            For i = 0 To sArrayPCDMISVersions.Length - 1
                sSubKey = sArrayPCDMISVersions(i)
                '{76E7000-xxxx-1004-xxxx-xxxxxxxxxx}
                Dim rkPCDMISVersion As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(sSubKeyName & "\" & sSubKey)
                ' Entries with ParentKeyName are skipped, as are entries without DisplayName. Only
                ' names holding the product text and not "Language" are examined further.
                Dim objParentKeyName As Object = rkPCDMISVersion.GetValue("ParentKeyName")
                If objParentKeyName Is Nothing Then
                    Dim objDisplayName As Object = rkPCDMISVersion.GetValue("DisplayName")
                    If objDisplayName IsNot Nothing Then
                        Dim sDisplayName As String = CType(objDisplayName, String)

                        If sDisplayName.Contains("PC-DMIS") And Not sDisplayName.Contains("Language") Then
                            PCDDisplayName = String.Empty
                            Dim sPCDLRNExecutable As String = String.Empty
                            ' Each candidate starts from the current subkey and display version,
                            ' so a match found through the uninstall string keeps the
                            ' version-derived subkey. Only a match copies these back to the
                            ' properties.
                            Dim sPCDRegistrySubkey As String = PCDRegistrySubkey
                            Dim sPCDDisplayVersion As String = PCDDisplayVersion
                            Dim objDisplayVersion As Object = rkPCDMISVersion.GetValue("DisplayVersion")
                            If objDisplayVersion IsNot Nothing Then
                                sPCDDisplayVersion = objDisplayVersion.ToString
                            End If

                            Dim objInstallSource As Object = rkPCDMISVersion.GetValue("InstallSource")
                            If objInstallSource IsNot Nothing Then
                                Dim sKey As String = objInstallSource.ToString
                                Dim sArrayString() As String

                                ' InstallSource needs at least ten backslash segments so indexes
                                ' 6–9 exist. Segment 7 gives the subkey, with underscores turned
                                ' into spaces ("2011_MR1" becomes "2011 MR1"). Segment 8 names the
                                ' plugin key, and segment 9 picks the tree: "x86" uses Wow6432Node
                                ' with "32-bit", and "x64" uses the native tree with "64-bit". An
                                ' entry whose segment 6 differs from the expected folder name is
                                ' skipped.
                                sArrayString = sKey.Split("\"c)
                                If sArrayString.Length < 10 Then Continue For

                                Select Case sArrayString(6)
                                    Case "PC-DMIS-Versions"
                                        Trace.WriteLine(sArrayString(6))
                                        sPCDRegistrySubkey = sArrayString(7).Replace("_"c, " "c)
                                        Dim sRegistrySubkey As String = String.Empty

                                        Select Case sArrayString(9)
                                            Case "x86"
                                                sRegistrySubkey = "SOFTWARE\Wow6432Node\WAI\PC-DMIS\" & sPCDRegistrySubkey & "\PLUGINS\" & sArrayString(8) & "\" & "32-bit"
                                            Case "x64"
                                                sRegistrySubkey = "SOFTWARE\WAI\PC-DMIS\" & sPCDRegistrySubkey & "\PLUGINS\" & sArrayString(8) & "\" & "64-bit"
                                        End Select


                                        ' A missing plugin key leaves the path empty, so the entry
                                        ' cannot match. A key without PluginsLocation skips the
                                        ' entry. PluginsLocation is treated as a folder to which
                                        ' pcdlrn.exe is appended below.
                                        Dim rk As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(sRegistrySubkey)
                                        If rk IsNot Nothing Then
                                            Dim objPluginsLocation As Object = rk.GetValue("PluginsLocation")
                                            If objPluginsLocation Is Nothing Then
                                                Continue For
                                            Else
                                                sPCDLRNExecutable = objPluginsLocation.ToString
                                            End If
                                        End If

                                        objDisplayName = rkPCDMISVersion.GetValue("DisplayName")
                                        If objDisplayName IsNot Nothing Then
                                            PCDDisplayName = objDisplayName.ToString
                                        End If


                                    Case Else
                                        Continue For
                                End Select
                            Else
                                'Try to find the Installed Executable inside the Uninstall String because on some Computers PC-DMIS (Client Installations) this information is not available inside the Install Source Key.
                                objDisplayName = rkPCDMISVersion.GetValue("DisplayName")
                                If objDisplayName IsNot Nothing Then
                                    PCDDisplayName = objDisplayName.ToString
                                End If

                                ' Splitting on quotes isolates the quoted program path. The first
                                ' piece containing ".exe" loses its last segment, which keeps the
                                ' folder with a trailing backslash; for example, "<dir>\setup.exe"
                                ' /x yields <dir>\. If no piece contains ".exe", the whole string
                                ' stays. A missing UninstallString makes ToString throw, which
                                ' ends the scan in the Catch with String.Empty.
                                sPCDLRNExecutable = rkPCDMISVersion.GetValue("UninstallString").ToString
                                Dim sArrayUninstall As String() = sPCDLRNExecutable.Split(""""c)
                                For Each item As String In sArrayUninstall

                                    If item.Contains(".exe") Then

                                        sPCDLRNExecutable = ""
                                        Dim sArrayUninstallEXE() As String = item.Split("\"c)
                                        For k = 0 To sArrayUninstallEXE.Length - 2
                                            sPCDLRNExecutable &= sArrayUninstallEXE(k) & "\"
                                        Next


                                        Exit For

                                    End If
                                Next
                            End If


                            If String.IsNullOrEmpty(sPCDLRNExecutable) = False Then
                                sPCDLRNExecutable &= "pcdlrn.exe"
                                sPCDLRNExecutable = sPCDLRNExecutable.Replace("""", "")
                                sPCDLRNExecutable = sPCDLRNExecutable.Replace("\\", "\")

                                Dim finfo As System.IO.FileInfo
                                ' The comparison only runs when the built path exists on disk, so
                                ' entries pointing at removed folders never match.
                                finfo = New System.IO.FileInfo(sPCDLRNExecutable)
                                If finfo IsNot Nothing AndAlso finfo.Exists Then
                                    ' Windows paths ignore case, so the path built from the
                                    ' uninstall entry must match PCDExecutable in all but case,
                                    ' with no quotes and no doubled backslashes. The replaces above
                                    ' put it into that form.
                                    If String.Equals(sPCDLRNExecutable, PCDExecutable, StringComparison.OrdinalIgnoreCase) Then
                                        PCDRegistrySubkey = sPCDRegistrySubkey
                                        PCDDisplayVersion = sPCDDisplayVersion
                                        Return PCDDisplayName
                                    End If
                                End If
                            End If

                        End If 'sDisplayName.Contains("PC-DMIS") And Not sDisplayName.Contains("Language")
                    End If 'objDisplayName IsNot Nothing
                End If 'objParentKeyName Is Nothing
            Next
        Catch ex As Exception
            GenericExeptionMessage(ex, "GetPCDDisplayNameFromRegistry")
        Finally
            Trace.Flush()
        End Try

    End Function

    ''' <summary>
    ''' MemberwiseClone copies fields shallowly, so the clone shares the result lists, i_PCDVersions
    ''' and the FileVersionInfo object with this instance until it reassigns them.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Clone = MemberwiseClone()
    End Function

    ''' <summary>
    ''' Clears the shared list and fills it from both uninstall views, native first and then
    ''' Wow6432Node, adding a described clone per hit to i_PCDVersions. The same List object is
    ''' returned on every call. An installation listed in both views appears twice.
    ''' </summary>
    Public Function AllInstalledValidPCDVersions() As List(Of String)
        _AllInstalledValidPCDVersions.Clear()

        Try

            Get_AllInstalledValidPCDVersions_FromSukKeyName("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall")
            Get_AllInstalledValidPCDVersions_FromSukKeyName("SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "PCDInfo - AllInstalledValidPCDVersions", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return _AllInstalledValidPCDVersions
    End Function


    Public Function AllInstalledValidPCDVersions(ByRef PCDVersions As System.Collections.ObjectModel.ObservableCollection(Of PCDInfo)) As List(Of String)
        _AllInstalledValidPCDVersions.Clear()

        Try
            ' The parameterless overload clears the list again and returns this same object. The
            ' caller then receives i_PCDVersions, which is the collection given to constructor 3
            ' when this instance came from it.
            _AllInstalledValidPCDVersions = AllInstalledValidPCDVersions()
            PCDVersions = i_PCDVersions
        Catch ex As Exception
            MessageBox.Show(ex.Message, "PCDInfo - AllInstalledValidPCDVersions", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return _AllInstalledValidPCDVersions
    End Function

    ''' <summary>
    ''' Uses the same entry filters and path derivation as GetPCDDisplayNameFromRegistry, but for
    ''' any one view. A missing PluginsLocation here leaves the path empty, so the entry is dropped
    ''' later instead of at once. Hits also go to the shared list and i_PCDVersions. The returned
    ''' list holds only this view's paths, and it is Nothing after an exception.
    ''' </summary>
    Private Function Get_AllInstalledValidPCDVersions_FromSukKeyName(ByVal SubkeyName As String) As List(Of String)
        Get_AllInstalledValidPCDVersions_FromSukKeyName = Nothing
        Try
            Dim retval As New List(Of String)
            Dim sArrayPCDMISVersions() As String
            Dim sSubKey As String

            Dim rkUninstallPCDMISVersion As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(SubkeyName)
            ' A 32-bit Windows has no Wow6432Node view: nothing to list there.
            If rkUninstallPCDMISVersion Is Nothing Then Return retval
            sArrayPCDMISVersions = rkUninstallPCDMISVersion.GetSubKeyNames()

            For i = 0 To sArrayPCDMISVersions.Length - 1
                sSubKey = sArrayPCDMISVersions(i)
                '{76E7000-xxxx-1004-xxxx-xxxxxxxxxx}
                Dim rkPCDMISVersion As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(SubkeyName & "\" & sSubKey)
                Dim objParentKeyName As Object = rkPCDMISVersion.GetValue("ParentKeyName")
                If objParentKeyName Is Nothing Then
                    Dim objDisplayName As Object = rkPCDMISVersion.GetValue("DisplayName")
                    If objDisplayName IsNot Nothing Then

                        Dim sDisplayName As String = CType(objDisplayName, String)
                        If sDisplayName.Contains("PC-DMIS") And Not sDisplayName.Contains("Language") Then

                            Dim sPCDLRNExecutable As String = String.Empty
                            ' Stays Nothing for entries found through the uninstall string. The
                            ' clone's own registry match in GetAllInfoAboutThisPCDVersion may
                            ' still set a display version.
                            Dim sPCDDisplayVersion As String = Nothing
                            Dim objInstallSource As Object = rkPCDMISVersion.GetValue("InstallSource")
                            If objInstallSource IsNot Nothing Then

                                Dim sKey As String = objInstallSource.ToString
                                Dim sArrayString() As String

                                sArrayString = sKey.Split("\"c)
                                If sArrayString.Length < 10 Then Continue For

                                Select Case sArrayString(6)
                                    Case "PC-DMIS-Versions"
                                        Trace.WriteLine(sArrayString(6))
                                        Dim sPCDRegistrySubkey As String = sArrayString(7).Replace("_"c, " "c)
                                        Dim sRegistrySubkey As String = String.Empty

                                        Select Case sArrayString(9)
                                            Case "x86"
                                                sRegistrySubkey = "SOFTWARE\Wow6432Node\WAI\PC-DMIS\" & sPCDRegistrySubkey & "\PLUGINS\" & sArrayString(8) & "\" & "32-bit"
                                            Case "x64"
                                                sRegistrySubkey = "SOFTWARE\WAI\PC-DMIS\" & sPCDRegistrySubkey & "\PLUGINS\" & sArrayString(8) & "\" & "64-bit"
                                        End Select


                                        Dim rk As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(sRegistrySubkey)
                                        If rk IsNot Nothing Then
                                            Dim objPluginsLocation As Object = rk.GetValue("PluginsLocation")
                                            If objPluginsLocation IsNot Nothing Then
                                                sPCDLRNExecutable = objPluginsLocation.ToString
                                            End If
                                        End If

                                        Dim objDisplayVersion As Object = rkPCDMISVersion.GetValue("DisplayVersion")
                                        If objDisplayVersion IsNot Nothing Then
                                            sPCDDisplayVersion = objDisplayVersion.ToString
                                        End If

                                    Case Else
                                        Continue For
                                End Select
                            Else
                                sPCDLRNExecutable = rkPCDMISVersion.GetValue("UninstallString").ToString
                                Dim sArrayUninstall As String() = sPCDLRNExecutable.Split(""""c)
                                For Each item As String In sArrayUninstall

                                    If item.Contains(".exe") Then

                                        sPCDLRNExecutable = ""
                                        Dim sArrayUninstallEXE() As String = item.Split("\"c)
                                        For k = 0 To sArrayUninstallEXE.Length - 2
                                            sPCDLRNExecutable &= sArrayUninstallEXE(k) & "\"
                                        Next


                                        Exit For

                                    End If
                                Next
                            End If


                            If String.IsNullOrEmpty(sPCDLRNExecutable) = False Then
                                sPCDLRNExecutable &= "pcdlrn.exe"
                                sPCDLRNExecutable = sPCDLRNExecutable.Replace("""", "")
                                sPCDLRNExecutable = sPCDLRNExecutable.Replace("\\", "\")

                                Dim finfo As System.IO.FileInfo
                                finfo = New System.IO.FileInfo(sPCDLRNExecutable)
                                If finfo IsNot Nothing AndAlso finfo.Exists Then

                                    ' The clone is described from the executable just found, and
                                    ' keeps this entry's display name and, from an install source,
                                    ' its display version.
                                    Dim locPCDInfo As PCDInfo = CType(Clone(), PCDInfo)
                                    locPCDInfo.PCDExecutable = sPCDLRNExecutable
                                    locPCDInfo.PCDDisplayVersion = sPCDDisplayVersion
                                    ' Describing the clone runs GetPCDDisplayNameFromRegistry,
                                    ' which may blank or replace the display name; that is why the
                                    ' name is assigned afterwards.
                                    locPCDInfo.GetAllInfoAboutThisPCDVersion()
                                    locPCDInfo.PCDDisplayName = sDisplayName
                                    i_PCDVersions.Add(locPCDInfo)
                                    ' FullName gives the normalized absolute path that is stored
                                    ' in both lists.
                                    retval.Add(finfo.FullName)
                                    _AllInstalledValidPCDVersions.Add(finfo.FullName)
                                End If
                            End If 'String.IsNullOrEmpty(sPCDLRNExecutable) = False
                        End If 'sDisplayName.Contains("PC-DMIS") And Not sDisplayName.Contains("Language")
                    End If
                End If 'objParentKeyName Is Nothing
            Next 'For i = 0 To sArrayPCDMISVersions.Length - 1

            Return retval
        Catch ex As Exception
            MessageBox.Show(ex.Message, "PCDInfo - Get_AllInstalledValidPCDVersions_FromSukKeyName()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
        End Try

    End Function

    Private Function Get_AllInstalledValidPCDVersions_FromSukKeyName_new(ByVal SubkeyName As String) As List(Of String)
        Get_AllInstalledValidPCDVersions_FromSukKeyName_new = Nothing
        Try
            Dim retval As New List(Of String)
            Dim sArrayPCDMISVersions() As String

            Dim rkUninstallPCDMISVersion As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(SubkeyName)
            sArrayPCDMISVersions = rkUninstallPCDMISVersion.GetSubKeyNames()

            For i = 0 To sArrayPCDMISVersions.Length - 1
                Dim sSubKey As String = sArrayPCDMISVersions(i)
                '{76E7000-xxxx-1004-xxxx-xxxxxxxxxx}
                Dim rkPCDMISVersion As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(SubkeyName & "\" & sSubKey)
                Dim objDefaultValue As Object = rkPCDMISVersion.GetValue("")
                If objDefaultValue IsNot Nothing Then

                    If Not objDefaultValue.Equals("PCDLRN.Application") Then
                        Continue For
                    End If

                    Dim rkLocServer32 As Microsoft.Win32.RegistryKey = rkPCDMISVersion.OpenSubKey("LocalServer32")
                    If rkLocServer32 IsNot Nothing Then
                        Dim sPCDLRNExecutable As String = rkLocServer32.GetValue("").ToString()
                        If sPCDLRNExecutable.Contains("pcdlrn.exe") Then
                            Dim finfo As System.IO.FileInfo
                            finfo = New System.IO.FileInfo(sPCDLRNExecutable)
                            If finfo IsNot Nothing Then
                                If finfo.Exists Then
                                    retval.Add(finfo.FullName)
                                    _AllInstalledValidPCDVersions.Add(finfo.FullName)
                                End If
                            End If 'finfo IsNot Nothing
                        End If ' InStr(sPCDLRNExecutable, "pcdlrn.exe") > 0 Then
                    End If
                End If
            Next

            Return retval
        Catch ex As Exception
            MessageBox.Show(ex.Message, "PCDInfo - Get_AllInstalledValidPCDVersions_FromSukKeyName_new()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
        End Try

    End Function


    ''' <summary>
    ''' Keeps the paths whose file version is 2011 or later, or 2010 with minor part 3 or more:
    ''' 2010.2 is dropped, 2010.3 is kept. An unreadable path throws and ends the loop with a
    ''' message, and the method returns what it kept so far. The optional bar and label are reset in
    ''' Finally even after an error.
    ''' </summary>
    Public Function AllInstalledValidPCDVersionsWithTKSupport(ByVal sValidPCDInstallFolders As List(Of String), Optional ByVal PGB As ProgressBar = Nothing, Optional ByVal Lbl As ToolStripStatusLabel = Nothing) As List(Of String)

        _AllInstalledValidPCDVersionsWithTKSupport.Clear()
        Try
            If PGB IsNot Nothing Then
                With PGB
                    ' Example: four paths give a range of 1 to 3 starting at 1. PerformStep stops
                    ' at Maximum, so the bar is full after the second item.
                    .Maximum = sValidPCDInstallFolders.Count - 1
                    .Minimum = 1
                    .Value = 1
                    .Step = 1
                    .Visible = True
                    .Parent.Refresh()
                End With
            End If

            For Each item As String In sValidPCDInstallFolders
                If Lbl IsNot Nothing Then
                    Lbl.Text = "Analyzing " & item
                End If
                If PGB IsNot Nothing Then
                    PGB.PerformStep()
                    PGB.Parent.Refresh()
                End If

                Dim v As FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(item)

                If Lbl IsNot Nothing Then
                    Lbl.Text = "Analyzing " & item & ", " & v.FileMajorPart & ", " & v.FileMinorPart
                End If

                Select Case v.FileMajorPart
                    Case Is >= 2011
                        _AllInstalledValidPCDVersionsWithTKSupport.Add(item)
                    Case 2010
                        If v.FileMinorPart >= 3 Then
                            _AllInstalledValidPCDVersionsWithTKSupport.Add(item)
                        End If
                End Select
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Public Class PCDInfo - AllInstalledValidPCDVersionsWithTKSupport", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            If Lbl IsNot Nothing Then
                Lbl.Text = ""
            End If
            If PGB IsNot Nothing Then
                PGB.Visible = False
                PGB.Parent.Refresh()
            End If
        End Try

        Return _AllInstalledValidPCDVersionsWithTKSupport
    End Function

    Public Function GetTheFolderNameWithTheCustomizeFiles(ByVal sExecutable As String) As String
        GetTheFolderNameWithTheCustomizeFiles = Nothing

        Try
            ' The result depends on this instance's PCDExecutable and the local data folder stored
            ' by GetAllInfoAboutThisPCDVersion, not on the argument.
            GetTheFolderNameWithTheCustomizeFiles = GetTheFolderName(Folder_LOCAL_APPDATA, PCDExecutable, PCDInfo.EnumFolder.CUSTOMIZEFOLDER)
        Catch ex As Exception
            GenericExeptionMessage(ex, "GetTheFolderNameWithTheCustomizeFiles")
        End Try
    End Function

    ''' <summary>
    ''' Reads the FileVersion text of any given file, independent of this instance; returns Nothing
    ''' after a failure.
    ''' </summary>
    Public Function GetTheFileVersion(ByVal sExecutable As String) As String
        GetTheFileVersion = Nothing

        Try
            GetTheFileVersion = System.Diagnostics.FileVersionInfo.GetVersionInfo(sExecutable).FileVersion
        Catch ex As Exception
            GenericExeptionMessage(ex, "GetTheFileVersion")
        End Try

    End Function

    ''' <summary>
    ''' Shows the exception text and the method name under the application's product name. If
    ''' showing fails, a second box names this method instead.
    ''' </summary>
    Private Sub GenericExeptionMessage(ByVal locEx As Exception, ByVal sSubOrFunctionName As String)
        Try
            MessageBox.Show(locEx.Message & vbNewLine & vbNewLine & sSubOrFunctionName, My.Application.Info.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbNewLine & vbNewLine & "GenericExeptionMessage", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Shared so that GetPCDExecutableFromRegistry and callers need no instance. It reports the
    ''' bitness of the OS, not of the process. After a caught failure it falls through and returns
    ''' False, the Boolean default.
    ''' </summary>
    Public Shared Function Is64BitOS() As Boolean
        Try
            Trace.WriteLine("Is64BitOS Entry")
            Trace.Flush()
            Return Environment.Is64BitOperatingSystem
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Is64BitOS", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Function

End Class
