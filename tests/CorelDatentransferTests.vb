Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>CorelDatentransfer.exe as a user starts it, beside the CorelDRAW stand-in of stubs/.</summary>
Public Class CorelDatentransferTests
    ''' <summary>
    ''' Program holds the quoted path of the built executable plus a trailing space, so test
    ''' arguments can be appended directly.
    ''' </summary>
    Private Shared ReadOnly Program As String = """" & Path.Combine(Built, "CorelDatentransfer.exe") & """ "

    ''' <summary>Runs the program while the CorelDRAW stand-in (2026, or the given "YEAR VERSION") is
    ''' up, and returns what it printed.</summary>
    Private Shared Function WithCorel(arguments As String, Optional registered As Boolean = True, Optional release As String = "") As String
        Dim work = ScratchFolder()
        Dim corel = Output("bash", """" & Path.Combine(Root, "stubs", "coreldraw.sh") & """ start """ & work & """ " & release, work)
        Try
            If Not registered Then Registry.ClassesRoot.DeleteSubKeyTree("CorelDRAW.Application.27")
            Return Output("mono", Program & arguments, work)
        Finally
            ' Finish with zero seconds kills the script's process at once unless it has already
            ' ended. Its id comes from the script's printed output, which CInt must be able to
            ' parse.
            Finish(Process.GetProcessById(CInt(corel)), 0)
        End Try
    End Function

    <Fact>
    Public Sub RunsTheNamedMacroWithItsParameters()
        Assert.Equal("RunMacro project=CutWizard macro=CutWizardDT.Cut [Long 12] [Long 34] [String ""foo bar""]", WithCorel("Cut 12 34 foo bar"))
    End Sub

    <Fact>
    Public Sub MacroNameAloneRunsWithoutParameters()
        ' A lone macro name leaves slot 0 empty, so RunMacro gets no parameters.
        Assert.Equal("RunMacro project=CutWizard macro=CutWizardDT.Cut", WithCorel("Cut"))
    End Sub

    <Fact>
    Public Sub ArgumentsAfterTextWriteIntoTheLastSlot()
        ' Traced: 2.5 rounds to Long 2 in slot 0, foo opens slot 1, 7 overwrites that slot, and
        ' bar joins foo into "foo bar" in the same slot.
        Assert.Equal("RunMacro project=CutWizard macro=CutWizardDT.Cut [Long 2] [String ""foo bar""]", WithCorel("Cut 2.5 foo 7 bar"))
    End Sub

    <Fact>
    Public Sub CorelDraw2024RunsThroughItsOwnProgId()
        Assert.Equal("RunMacro project=CutWizard macro=CutWizardDT.Cut", WithCorel("Cut", release:="2024 25"))
    End Sub

    <Fact>
    Public Sub EndsWithoutMacroWhenNoProgIdIsRegistered()
        ' With the 2026 key deleted, OpenCorel finds no ProgID to create and ends through End
        ' before anything is printed.
        Assert.Equal("", WithCorel("Cut", registered:=False))
    End Sub

    <Fact>
    Public Sub EndsWithoutMacroWhenNoCorelRuns()
        ' With no CorelDRW process, Main passes an empty version string, no branch matches, and
        ' End exits silently.
        Assert.Equal("", Output("mono", Program & "Cut", ScratchFolder()))
    End Sub
End Class
