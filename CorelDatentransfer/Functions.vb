' Picks a CorelDRAW COM class name from the version text in sCorelVersion, checking that the class
' key exists under HKEY_CLASSES_ROOT, then starts or attaches to that application and runs a macro
' from the CutWizard GMS project. The first command line argument names the macro, and the
' remaining arguments are packed into an object array that is passed to RunMacro. sCorelVersion
' must be set before OpenCorel is called, because every check reads it with Contains. A missing
' class name or macro name ends the whole process, while connection and macro errors only show a
' message box.
Option Explicit On
Imports VGCore

Module Functions
    ''' <summary>
    ''' Version text matched only by substring. It must be assigned elsewhere before OpenCorel runs,
    ''' or the first Contains call throws.
    ''' </summary>
    Public sCorelVersion As String

    Public Sub OpenCorel()
        Dim VgCorel As VGCore.Application
        Dim vObjectToEdit() As Object
        Dim sMacroParameter As String
        Dim sMacroName As String
        Dim iParameterNumber As Integer
        Dim sCreateAppString As String = ""

        'Coeldraw Version ermitteln
        If sCorelVersion.Contains("CorelDRAW") And sCorelVersion.Contains("2026") Then
            ' The 2022 to 2026 checks form one If/ElseIf chain, so only the first matching branch
            ' is tried. For example, text containing both "PE" and "2023" takes the PE class and
            ' never reaches the plain 2023 branch.
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.27") IsNot Nothing Then
                sCreateAppString = "CorelDRAW.Application.27"
            End If
        ElseIf sCorelVersion.Contains("CorelDRAW") And sCorelVersion.Contains("2025") Then
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.26") IsNot Nothing Then
                sCreateAppString = "CorelDRAW.Application.26"
            End If
        ElseIf sCorelVersion.Contains("CorelDRAW") And sCorelVersion.Contains("2024") Then
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.25") IsNot Nothing Then
                sCreateAppString = "CorelDRAW.Application.25"
            End If
        ElseIf sCorelVersion.Contains("PE") And sCorelVersion.Contains("2023") Then
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAWPE.Application.24") IsNot Nothing Then
                sCreateAppString = "CorelDRAWPE.Application.24"
            End If
        ElseIf sCorelVersion.Contains("2022") Or sCorelVersion.Contains("2023") Or sCorelVersion.Contains("Testversion") Then
            ' Plain 2022, plain 2023 and any text containing "Testversion" all map to the same
            ' class version 24.
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.24") IsNot Nothing Then
                sCreateAppString = "CorelDRAW.Application.24"
            End If
        End If
        ' The checks from 2021 down to X8 are separate If blocks, so a later match overwrites an
        ' earlier one. Text containing both "2021" and "2019" ends with Application.21.
        If sCorelVersion.Contains("2021") Then
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.23") IsNot Nothing Then
                sCreateAppString = "CorelDRAW.Application.23"
            End If
        End If
        If sCorelVersion.Contains("2020") Then
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.22") IsNot Nothing Then
                sCreateAppString = "CorelDRAW.Application.22"
            End If
        End If
        If sCorelVersion.Contains("2019") Then
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.21") IsNot Nothing Then
                sCreateAppString = "CorelDRAW.Application.21"
            End If
        End If
        If sCorelVersion.Contains("2018") Then
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.20") IsNot Nothing Then
                sCreateAppString = "CorelDRAW.Application.20"
            End If
        End If
        If sCorelVersion.Contains("2017") Then
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.19") IsNot Nothing Then
                sCreateAppString = "CorelDRAW.Application.19"
            End If
        End If
        If sCorelVersion.Contains("X8") Then
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.18") IsNot Nothing Then
                sCreateAppString = "CorelDRAW.Application.18"
            End If
        End If
        ' X7 starts a second chain together with X6 to X3. It tries the minor versions newest
        ' first, and each later step runs only while sCreateAppString is still empty. If only 17.4
        ' is registered, 17.6 and 17.5 are skipped and 17.4 is kept. The empty checks also see a
        ' value set by an earlier year branch.
        If sCorelVersion.Contains("X7") Then
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.17.6") IsNot Nothing Then
                sCreateAppString = "CorelDRAW.Application.17.6"
            End If
            If String.IsNullOrEmpty(sCreateAppString) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.17.5") IsNot Nothing Then
                    sCreateAppString = "CorelDRAW.Application.17.5"
                End If
            End If
            If String.IsNullOrEmpty(sCreateAppString) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.17.4") IsNot Nothing Then
                    sCreateAppString = "CorelDRAW.Application.17.4"
                End If
            End If
            If String.IsNullOrEmpty(sCreateAppString) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.17.3") IsNot Nothing Then
                    sCreateAppString = "CorelDRAW.Application.17.3"
                End If
            End If
            If String.IsNullOrEmpty(sCreateAppString) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.17.2") IsNot Nothing Then
                    sCreateAppString = "CorelDRAW.Application.17.2"
                End If
            End If
            If String.IsNullOrEmpty(sCreateAppString) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.17.1") IsNot Nothing Then
                    sCreateAppString = "CorelDRAW.Application.17.1"
                End If
            End If
            If String.IsNullOrEmpty(sCreateAppString) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.17") IsNot Nothing Then
                    sCreateAppString = "CorelDRAW.Application.17"
                End If
            End If
        ElseIf sCorelVersion.Contains("X6") Then
            If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.16.6") IsNot Nothing Then
                sCreateAppString = "CorelDRAW.Application.16.6"
            End If
            If String.IsNullOrEmpty(sCreateAppString) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.16.5") IsNot Nothing Then
                    sCreateAppString = "CorelDRAW.Application.16.5"
                End If
            End If
            If String.IsNullOrEmpty(sCreateAppString) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.16.4") IsNot Nothing Then
                    sCreateAppString = "CorelDRAW.Application.16.4"
                End If
            End If
            If String.IsNullOrEmpty(sCreateAppString) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.16.3") IsNot Nothing Then
                    sCreateAppString = "CorelDRAW.Application.16.3"
                End If
            End If
            If String.IsNullOrEmpty(sCreateAppString) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.16.2") IsNot Nothing Then
                    sCreateAppString = "CorelDRAW.Application.16.2"
                End If
            End If
            If String.IsNullOrEmpty(sCreateAppString) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.16.1") IsNot Nothing Then
                    sCreateAppString = "CorelDRAW.Application.16.1"
                End If
            End If
            If String.IsNullOrEmpty(sCreateAppString) Then
                If My.Computer.Registry.ClassesRoot.OpenSubKey("CorelDRAW.Application.16") IsNot Nothing Then
                    sCreateAppString = "CorelDRAW.Application.16"
                End If
            End If
        ElseIf sCorelVersion.Contains("X5") Then
            ' X5, X4 and X3 are assigned without a registry check. If that class is not installed,
            ' the failure shows up in the CreateObject catch below.
            sCreateAppString = "CorelDRAW.Application.15"
        ElseIf sCorelVersion.Contains("X4") Then
            sCreateAppString = "CorelDRAW.Application.14"
        ElseIf sCorelVersion.Contains("X3") Then
            sCreateAppString = "CorelDRAW.Application.13"
        End If

        ' End stops the entire process without any message when no version text matched or no
        ' matching class key was registered.
        If String.IsNullOrEmpty(sCreateAppString) Then
            End
        End If
        Try
            ' An empty server name makes CreateObject use the local machine. On failure the sub
            ' reports the error and returns without running anything.
            VgCorel = CreateObject(sCreateAppString, "")
        Catch ex As Exception
            MsgBox("Fehler bei Verbindung zu Corel VGCore: " & ex.Message)
            Exit Sub
        End Try

        ' No startup action is requested, and the VBA environment is initialized before GMSManager
        ' is used to run the macro.
        VgCorel.StartupMode = cdrAppStartupMode.cdrStartupDoNothing
        VgCorel.InitializeVBA()
        sMacroName = ""
        iParameterNumber = 0

        ' The array starts with one empty slot. Slot 0 staying Nothing later signals that no
        ' parameters were given.
        ReDim vObjectToEdit(0)
        iParameterNumber = vObjectToEdit.Length
        sMacroParameter = ""
        ' The first argument always becomes the macro name, prefixed with the module name
        ' "CutWizardDT.". Each later argument that is not empty fills a parameter slot.
        For Each sCommand In My.Application.CommandLineArgs
            If String.IsNullOrEmpty(sMacroName) Then
                sMacroName = "CutWizardDT." & sCommand
            Else
                If Not String.IsNullOrEmpty(sCommand) Then
                    ' A new slot is appended only when slot 0 is already filled and no text has
                    ' been collected yet. Once any text argument appears, every later argument
                    ' overwrites the last slot. For example, "Cut 5 7 ab cd" gives slot 0 = 5,
                    ' slot 1 = 7 and slot 2 = "ab cd".
                    If vObjectToEdit(0) IsNot Nothing Then
                        If String.IsNullOrEmpty(sMacroParameter) Then
                            iParameterNumber = vObjectToEdit.Length
                            ReDim Preserve vObjectToEdit(iParameterNumber)
                        End If
                    End If
                    iParameterNumber = vObjectToEdit.Length
                    ' Numeric arguments are stored as Long. Text arguments are joined with single
                    ' spaces, and the growing string is written into the last slot.
                    If IsNumeric(sCommand) Then
                        vObjectToEdit(iParameterNumber - 1) = CLng(sCommand)
                    Else
                        If String.IsNullOrEmpty(sMacroParameter) Then
                            sMacroParameter = sCommand
                        Else
                            sMacroParameter = sMacroParameter & " " & sCommand
                        End If
                        vObjectToEdit(iParameterNumber - 1) = sMacroParameter
                    End If
                End If
            End If
        Next
        ' This is reached only when there are no command line arguments at all.
        If String.IsNullOrEmpty(sMacroName) Then
            MsgBox("Internal error - no macroname found !", MsgBoxStyle.Critical, "Coreldatentransfer")
            End
        End If

        Try
            ' When parameters exist, the array is passed as the macro's argument list. Otherwise
            ' the macro is called with no arguments.
            If vObjectToEdit(0) IsNot Nothing Then
                VgCorel.GMSManager.RunMacro("CutWizard", sMacroName, vObjectToEdit)
            Else
                VgCorel.GMSManager.RunMacro("CutWizard", sMacroName)
            End If
        Catch ex As Exception
            ' Errors raised while running the macro are shown and not rethrown, so OpenCorel
            ' returns normally.
            MsgBox("Fehler bei Makroaufruf: " & ex.Message)
        End Try

    End Sub

End Module
