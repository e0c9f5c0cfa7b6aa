Imports System.Reflection
Imports Microsoft.Win32
Imports WindowsApplication1

''' <summary>
''' Test helper: what the host program does before it starts this one. Install gives each run a
''' storage root of its own in the registry; Start loads the main window with the arguments given.
''' </summary>
Public Module Host
    Public Root As String

    Public Sub Install(Optional ByVal password As String = "logbook")
        Root = Path.Combine(Path.GetTempPath(), "efbtest-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(Efb())
        Directory.CreateDirectory(Root & "PocketFMS/FlightPlans")
        Registry.SetValue("HKEY_CURRENT_USER\Software\PocketFMS", "PocketFMSUserStorageRoot", Root)
        Registry.SetValue("HKEY_CURRENT_USER\Software\WAD\PocketFMS\AUSWXSettings", "ASAUsername", "pilot")
        Registry.SetValue("HKEY_CURRENT_USER\Software\WAD\PocketFMS\AUSWXSettings", "ASAPassword", password)
    End Sub

    Public Function Start(ByVal ParamArray args() As String) As Form1
        Dim app = WindowsApplication1.My.MyProject.Application
        GetType(ApplicationServices.ConsoleApplicationBase).GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .SetValue(app, New ObjectModel.ReadOnlyCollection(Of String)(args))
        MainWindow.Show()
        Return MainWindow
    End Function

    ''' <summary>The main window that the program's code reaches as Form1.</summary>
    Public Function MainWindow() As Form1
        Return WindowsApplication1.My.MyProject.Forms.Form1
    End Function

    ''' <summary>The folder of the downloaded indexes.</summary>
    Public Function Index() As String
        Return Root & "PocketFMS/ExternalAppStorage/EFBManager/"
    End Function

    ''' <summary>The EFB-Documents folder, or a path under it.</summary>
    Public Function Efb(Optional ByVal folder As String = "") As String
        Return Root & "PocketFMS/EFB-Documents/" & folder
    End Function
End Module
