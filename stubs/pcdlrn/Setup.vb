' Stand-in for the measuring program's pcdlrn.exe and its setup: not the real program.
' "pcdlrn.exe /regserver" writes just the registry entries that PCDInfo reads.
Public Module Setup
    Public Const ClassGuid As String = "{6F1C2A90-3D5B-4E7A-9C21-5B8D0E4A7F13}"
    Public Const UninstallKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\"

    Sub Main(ByVal args As String())
        If args.Length > 0 AndAlso args(0).ToLowerInvariant = "/regserver" Then
            Dim sExe As String = Reflection.Assembly.GetExecutingAssembly().Location
            Register(sExe, "PC-DMIS 2012 MR1", ClassGuid)
            Console.WriteLine("Registered " & ToWindowsPath(sExe))
        End If
    End Sub

    ''' <summary>A path as Windows writes it, with backslashes; under Mono, MONO_IOMAP=all maps it back.</summary>
    Public Function ToWindowsPath(ByVal sPath As String) As String
        Return sPath.Replace("/"c, "\"c)
    End Function

    ''' <summary>
    ''' Writes the COM registration of sExecutable (under Wow6432Node\ on a 64-bit OS) and an
    ''' uninstall entry named sProductCode whose UninstallString names a setup.exe beside it.
    ''' </summary>
    Public Sub Register(ByVal sExecutable As String, ByVal sDisplayName As String, ByVal sProductCode As String)
        Dim sExe As String = ToWindowsPath(sExecutable)
        Dim sFolder As String = sExe.Substring(0, sExe.LastIndexOf("\"c) + 1)
        Dim sClsid As String = "CLSID\" & ClassGuid & "\LocalServer32"
        If Environment.Is64BitOperatingSystem Then sClsid = "Wow6432Node\" & sClsid
        Dim sEntry As String = UninstallKey & sProductCode
        Dim HKCR As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        Dim HKLM As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine

        SetValue(HKCR, "PCDLRN.Application\CLSID", "", ClassGuid)
        SetValue(HKCR, sClsid, "", """" & sExe & """")
        SetValue(HKLM, sEntry, "DisplayName", sDisplayName)
        SetValue(HKLM, sEntry, "DisplayVersion", Diagnostics.FileVersionInfo.GetVersionInfo(sExecutable).FileVersion)
        SetValue(HKLM, sEntry, "UninstallString", """" & sFolder & "setup.exe"" /x")
    End Sub

    ''' <summary>Each key is closed after writing, so that a key opened under another spelling sees the value.</summary>
    Public Sub SetValue(ByVal Root As Microsoft.Win32.RegistryKey, ByVal sSubKey As String, ByVal sName As String, ByVal Value As Object)
        Using rk As Microsoft.Win32.RegistryKey = Root.CreateSubKey(sSubKey)
            rk.SetValue(sName, Value)
        End Using
    End Sub
End Module
