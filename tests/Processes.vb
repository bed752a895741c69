Imports System.IO
Imports Xunit

' The tests share one Mono registry and start the CorelDRW stand-in, so none runs beside another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Processes
    Public ReadOnly Built As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(Built, "..", "..", "..", ".."))

    Public Function ScratchFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "cwtest-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public Function Start(fileName As String, arguments As String, workingFolder As String) As Process
        Dim info As New ProcessStartInfo(fileName, arguments) With {
            .WorkingDirectory = workingFolder, .UseShellExecute = False, .RedirectStandardOutput = True}
        Return Process.Start(info)
    End Function

    ''' <summary>Waits for the process up to the limit, ends it by its id when it runs on, and
    ''' returns whether it ended by itself.</summary>
    Public Function Finish(running As Process, seconds As Integer) As Boolean
        Dim ended = running.WaitForExit(seconds * 1000)
        If Not ended Then Process.GetProcessById(running.Id).Kill()
        Return ended
    End Function

    ''' <summary>Runs the program to its end and returns what it printed.</summary>
    Public Function Output(fileName As String, arguments As String, workingFolder As String) As String
        Dim running = Start(fileName, arguments, workingFolder)
        Dim printed = running.StandardOutput.ReadToEndAsync()
        Assert.True(Finish(running, 60), fileName & " " & arguments & " did not end")
        Return printed.Result.Trim()
    End Function

    ''' <summary>Makes an Illustrator Plug-ins folder under the working folder, and the link of its
    ''' literal backslash name that Directory.Exists looks for under Mono.</summary>
    Public Sub PluginsFolder(work As String, year As Integer)
        Dim name = "C:\Program Files\Adobe\Adobe Illustrator " & year & "\Plug-ins"
        Directory.CreateDirectory(Path.Combine(work, name.Replace("\", "/")))
        Output("ln", "-s """ & name.Replace("\", "/") & """ """ & name & """", work)
    End Sub

    ''' <summary>A working folder with App.exe under app/, the given files in NeueDateien beside it,
    ''' and the CutWizard5 folder.</summary>
    Public Function InstallFolder(ParamArray newFiles() As String) As String
        Dim work = ScratchFolder()
        Directory.CreateDirectory(Path.Combine(work, "app", "NeueDateien"))
        Directory.CreateDirectory(Path.Combine(work, "C:", "Program Files (x86)", "CutWizard5"))
        File.Copy(Path.Combine(Built, "App.exe"), Path.Combine(work, "app", "App.exe"))
        For Each name In newFiles
            File.WriteAllText(Path.Combine(work, "app", "NeueDateien", name), "new " & name)
        Next
        Return work
    End Function

    ''' <summary>Starts App.exe of such a folder as a user starts it, from the folder.</summary>
    Public Function StartInstaller(work As String) As Process
        Return Start("mono", """" & Path.Combine(work, "app", "App.exe") & """", work)
    End Function
End Module
