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
