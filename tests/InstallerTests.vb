Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>App.exe run once, as a user starts it, in a folder prepared for every step.</summary>
Public Class InstallRun
    ''' <summary>
    ''' Field initializers run before the constructor body, so Work already exists when the
    ''' constructor writes into it. Each file in NeueDateien holds "new " plus its own name.
    ''' </summary>
    Public ReadOnly Work As String = InstallFolder("CutWizard_64Bit.gms", "CutWizardCC_64Bit.aip")
    Public ReadOnly EndedByItself As Boolean

    Public Sub New()
        ' This "old" content lets a later test show that the installer overwrote the file rather
        ' than only creating it.
        File.WriteAllText(InWork("C:\Program Files (x86)\CutWizard5\CutWizard_64Bit.gms"), "old")
        PluginsFolder(Work, 2029)
        PluginsFolder(Work, 2022)
        ' The tests expect version 27, the part after the last dot, to lead to the 27.0 key below,
        ' whose ProgramsDir decides where the GMS file lands.
        Using curVer = Registry.ClassesRoot.CreateSubKey("CorelDRAW.Application\CurVer")
            curVer.SetValue("", "CorelDRAW.Application.27")
            curVer.Flush()
        End Using
        Using corel = Registry.LocalMachine.CreateSubKey("SOFTWARE\Corel\CorelDRAW\27.0")
            corel.SetValue("ProgramsDir", "C:\Program Files\Corel\CorelDRAW Graphics Suite 2026\Programs64\")
            corel.Flush()
        End Using
        Dim running = StartInstaller(Work)
        ' Draining redirected output while Finish waits keeps the installer from blocking on a
        ' full pipe.
        running.StandardOutput.ReadToEndAsync()
        EndedByItself = Finish(running, 60)
    End Sub

    Public Function InWork(windowsPath As String) As String
        ' Backslashes become slashes, so "C:\Program Files (x86)\CutWizard5\x" maps to
        ' Work/C:/Program Files (x86)/CutWizard5/x. Under Mono "C:" is only a folder name.
        Return Path.Combine(Work, windowsPath.Replace("\", "/"))
    End Function
End Class

Public Class InstallerTests
    Implements IClassFixture(Of InstallRun)
    Private ReadOnly run As InstallRun

    Public Sub New(run As InstallRun)
        Me.run = run
    End Sub

    <Fact>
    Public Sub InstallationEndsByItself()
        Assert.True(run.EndedByItself)
    End Sub

    <Fact>
    Public Sub NewFilesLandInTheAddOnFolderOverOlderOnes()
        Assert.Equal("new CutWizard_64Bit.gms", File.ReadAllText(run.InWork("C:\Program Files (x86)\CutWizard5\CutWizard_64Bit.gms")))
        Assert.Equal("new CutWizardCC_64Bit.aip", File.ReadAllText(run.InWork("C:\Program Files (x86)\CutWizard5\CutWizardCC_64Bit.aip")))
    End Sub

    <Fact>
    Public Sub AppLauncherValuesAreWritten()
        Const key = "HKEY_LOCAL_MACHINE\SOFTWARE\Corel\AppLauncher"
        Assert.Equal("C:\Program Files (x86)\CutWizard5\CWCorelPassermarks.cmd", Registry.GetValue(key, "CutWizard5 - Passermarken", Nothing))
        Assert.Equal("C:\Program Files (x86)\CutWizard5\CWCorelCut.cmd", Registry.GetValue(key, "CutWizard5 - Plotten / Schneiden", Nothing))
    End Sub

    <Fact>
    Public Sub CorelMacroLandsInDrawGmsBesideProgramsDir()
        Assert.Equal("new CutWizard_64Bit.gms", File.ReadAllText(run.InWork("C:\Program Files\Corel\CorelDRAW Graphics Suite 2026\Draw\GMS\CutWizard_64Bit.gms")))
    End Sub

    <Fact>
    Public Sub IllustratorPluginLandsInEachPluginsFolder()
        For Each version In {2029, 2022}
            Assert.Equal("new CutWizardCC_64Bit.aip", File.ReadAllText(run.InWork("C:\Program Files\Adobe\Adobe Illustrator " & version & "\Plug-ins\CutWizardCC_64Bit.aip")))
        Next
    End Sub

    <Fact>
    Public Sub WithoutVersionTheWindowStaysOpenUntilItsButtonIsClicked()
        ' False keeps this from throwing when the key is already gone. The shared InstallRun has
        ' already used the key by the time any Fact runs.
        Registry.ClassesRoot.DeleteSubKeyTree("CorelDRAW.Application", False)
        Dim work = InstallFolder("CWCorelCut.cmd")
        Dim running = StartInstaller(work)
        Dim printed = running.StandardOutput.ReadToEndAsync()
        Try
            ' With --sync, xdotool blocks until a window with this title appears and then prints
            ' its id.
            Dim window = Output("xdotool", "search --sync --name ""Cutwizzard install""", work)
            Assert.False(running.HasExited)
            ' The installer must still be open before this click at a point inside the window, and
            ' must end within 20 seconds after it.
            Output("xdotool", "mousemove --window " & window & " 494 116 click 1", work)
            Assert.True(Finish(running, 20))
        Finally
            Finish(running, 0)
        End Try
        Assert.Contains("Keine Version gefunden.", printed.Result)
    End Sub
End Class

''' <summary>The rules and error paths under the installation steps, through Form1's own functions.</summary>
Public Class Form1RuleTests
    ''' <summary>
    ''' xUnit creates a fresh instance for each Fact, so each test gets its own Form1.
    ''' </summary>
    Private ReadOnly form As New Form1()

    <Fact>
    Public Sub VersionIsThePartAfterTheLastDotOfCurVer()
        ' A separate test key keeps this check away from the CorelDRAW.Application key that the
        ' installer tests use.
        Using curVer = Registry.ClassesRoot.CreateSubKey("CutWizardTest.Application\CurVer")
            curVer.SetValue("", "CorelDRAW.Application.25")
        End Using
        Assert.Equal("25", form.ReadRegistryValue("HKEY_CLASSES_ROOT\CutWizardTest.Application\CurVer", ""))
        Assert.Null(form.ReadRegistryValue("HKEY_CLASSES_ROOT\CutWizardTest.Missing\CurVer", ""))
    End Sub

    <Fact>
    Public Sub MissingProgramsDirGivesNothing()
        Assert.Null(form.ReadCorelRegistryKey("99"))
    End Sub

    <Fact>
    Public Sub GmsFolderIsDrawGmsInTheParentOfProgramsDir()
        ' Under Mono "C:/Corel" is relative, so the expected path is resolved against the current
        ' directory. A trailing backslash must not change the result.
        Dim expected = Path.Combine(Path.GetFullPath("C:/Corel"), "Draw\GMS")
        Assert.Equal(expected, form.ChangeDirectory("C:\Corel\Programs64\"))
        Assert.Equal(expected, form.ChangeDirectory("C:\Corel\Programs64"))
    End Sub

    <Fact>
    Public Sub CopyGmsFileCreatesTheMissingFolder()
        Dim work = ScratchFolder()
        Dim source = Path.Combine(work, "CutWizard_64Bit.gms")
        File.WriteAllText(source, "gms")
        Assert.True(form.CopyGmsFile(source, Path.Combine(work, "Draw", "GMS")))
        Assert.Equal("gms", File.ReadAllText(Path.Combine(work, "Draw", "GMS", "CutWizard_64Bit.gms")))
    End Sub

    <Fact>
    Public Sub CopyNewFilesIsFalseWithoutNeueDateien()
        Assert.False(Directory.Exists(Path.Combine(System.Windows.Forms.Application.StartupPath, "NeueDateien")))
        Assert.False(form.CopyNewFiles())
    End Sub

    <Fact>
    Public Sub CopyAdobePluginIsFalseWhenThePluginIsMissing()
        Dim work = ScratchFolder()
        ' The Plug-ins folder exists but no plugin file does. CurrentDirectory is process-wide, so
        ' the Finally block restores it.
        PluginsFolder(work, 2024)
        Dim before = Environment.CurrentDirectory
        Environment.CurrentDirectory = work
        Try
            Assert.False(form.CopyAdobePlugin())
        Finally
            Environment.CurrentDirectory = before
        End Try
    End Sub
End Class
