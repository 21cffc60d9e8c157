Imports System.Reflection
Imports System.Reflection.Emit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Makes the installations that the tests describe, and catches the message boxes.</summary>
Module Installation
    ''' <summary>A new folder holding a pcdlrn.exe of this file version; its path as Windows writes it.</summary>
    Function MakeExecutable(ByVal sVersion As String) As String
        Dim sFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(sFolder)
        Dim ab As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("pcdlrn"), AssemblyBuilderAccess.Save, sFolder)
        ab.SetCustomAttribute(New CustomAttributeBuilder(GetType(AssemblyFileVersionAttribute).GetConstructor({GetType(String)}), {sVersion}))
        ab.DefineDynamicModule("pcdlrn", "pcdlrn.exe")
        ab.DefineVersionInfoResource()
        ab.Save("pcdlrn.exe")
        Return PCDLRN.Setup.ToWindowsPath(IO.Path.Combine(sFolder, "pcdlrn.exe"))
    End Function

    ''' <summary>A pcdlrn.exe of this version, registered as its setup would register it.</summary>
    Function Install(ByVal sVersion As String, Optional ByVal sDisplayName As String = "PC-DMIS") As String
        Dim sExe As String = MakeExecutable(sVersion)
        PCDLRN.Setup.Register(sExe, sDisplayName, Guid.NewGuid().ToString("B"))
        Return sExe
    End Function

    ''' <summary>An uninstall entry that names sExe through its InstallSource, version folder sVersionFolder, and the plugin's PluginsLocation; returns sExe.</summary>
    Function ListBySource(ByVal sExe As String, ByVal sVersionFolder As String) As String
        Dim HKLM As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
        Dim sKey As String = PCDLRN.Setup.UninstallKey & Guid.NewGuid().ToString("B")
        PCDLRN.Setup.SetValue(HKLM, sKey, "DisplayName", "PC-DMIS " & sVersionFolder)
        PCDLRN.Setup.SetValue(HKLM, sKey, "InstallSource", "C:\a\b\c\d\e\PC-DMIS-Versions\" & sVersionFolder & "\Plugin\x64")
        PCDLRN.Setup.SetValue(HKLM, "SOFTWARE\WAI\PC-DMIS\" & sVersionFolder.Replace("_", " ") & "\PLUGINS\Plugin\64-bit", "PluginsLocation", sExe.Replace("pcdlrn.exe", ""))
        Return sExe
    End Function

    Sub SetSearchOrder(ByVal sSubkey As String, ByVal Value As Integer)
        PCDLRN.Setup.SetValue(Microsoft.Win32.Registry.CurrentUser, "Software\WAI\PC-DMIS\" & sSubkey & "\Option", "SearchOrder", Value)
    End Sub

    Function FullName(ByVal sExe As String) As String
        Return New IO.FileInfo(sExe).FullName
    End Function

    ''' <summary>Runs the action; each message box it opens is closed, and its caption returned.</summary>
    Function Boxes(ByVal Action As Action) As List(Of String)
        Dim Captions As New List(Of String)
        Using Ticker As New Timer With {.Interval = 50}
            AddHandler Ticker.Tick, Sub()
                                        For Each Box As Form In Application.OpenForms.Cast(Of Form).ToList()
                                            Captions.Add(Box.Text)
                                            Box.Close()
                                        Next
                                    End Sub
            Ticker.Start()
            Action()
        End Using
        Return Captions
    End Function
End Module
