' Runs a one-shot install sequence when the form loads, writing progress into the shared Status
' text. It copies files from a folder beside the executable into a fixed install folder and writes
' two string values under HKLM. It then uses a version found through a CurVer registry value to
' locate the drawing application's programs folder, derives a GMS folder from it and copies the
' macro file there. Last, it copies a plug-in into each plug-in folder that exists. Each helper
' catches its own exceptions and reports failure by returning False or Nothing, so Load always
' continues to the next step.
Imports System.Data
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Microsoft.Win32.SafeHandles
Imports System.Windows.Forms
Imports System.IO
Imports System.Drawing.Drawing2D

Public Class Form1

    ''' <summary>
    ''' Declared without a type, so this field is an Object holding a String. Every step appends a
    ''' line to it with vbCrLf and then assigns the whole text to TextBox_Status, so the box always
    ''' shows the full log so far.
    ''' </summary>
    Dim Status = "Starte installation"
    ''' <summary>
    ''' The steps run in a fixed order: the macro copy reads its source file from the install folder
    ''' that CopyNewFiles fills first.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Aufruf der Methode zum Kopieren der Dateien
        If CopyNewFiles() = False Then
            ' CopyNewFiles returns False both when the NeueDateien folder is missing and when a
            ' copy throws, so this message appears in either case.
            MsgBox("Keine neuen Dateien gefunden !")
        End If

        ' Beispielaufruf der Methode zum Schreiben des Registry-Eintrags
        Dim keyPath As String = "SOFTWARE\Corel\AppLauncher"
        ' Each key becomes a value name and each value becomes that value's string data, all under
        ' one HKLM key.
        Dim valuePairs = New Dictionary(Of String, String) From
{
    {"CutWizard5 - Passermarken", "C:\Program Files (x86)\CutWizard5\CWCorelPassermarks.cmd"},
    {"CutWizard5 - Plotten / Schneiden", "C:\Program Files (x86)\CutWizard5\CWCorelCut.cmd"}
}
        For Each pair In valuePairs
            ' WriteRegistryValue never throws back here, so a failed write does not stop the loop
            ' or the success line below.
            WriteRegistryValue(keyPath, pair.Key, pair.Value)
        Next
        Console.WriteLine("Die Registry-Einträge wurden erfolgreich erstellt.")
        Status = Status & vbCrLf & "Die Registry-Einträge wurden erfolgreich erstellt."
        TextBox_Status.Text = Status

        ' This file only exists here if CopyNewFiles or an earlier install put it in this folder;
        ' otherwise CopyGmsFile catches the missing-file error and returns False.
        Dim sourceFile As String = "C:\Program Files (x86)\CutWizard5\CutWizard_64Bit.gms"

        ' Registry-Werte lesen, um die Corel-Version zu finden
        Dim corelVersion As String = ReadRegistryValue("HKEY_CLASSES_ROOT\CorelDRAW.Application\CurVer", "")
        ' ReadRegistryValue returns only the last dot-separated part of CurVer, for example
        ' "Name.Application.25" gives "25".
        If corelVersion IsNot Nothing Then
            Console.WriteLine("Die CorelDRAW-Version ist: " & corelVersion)
            Status = Status & vbCrLf & "Die CorelDRAW-Version ist: " & corelVersion
            TextBox_Status.Text = Status

            ' Liest den Wert aus dem neuen Schlüssel
            Dim valueFromCorelKey As String = ReadCorelRegistryKey(corelVersion)
            If valueFromCorelKey IsNot Nothing Then
                Console.WriteLine("Der Wert aus dem neuen Schlüssel ist: " & valueFromCorelKey)

                Status = Status & vbCrLf & "Der Wert aus dem neuen Schlüssel ist: " & valueFromCorelKey
                TextBox_Status.Text = Status
                ' Pfad anpassen und Datei kopieren
                Dim destinationFolder As String = ChangeDirectory(valueFromCorelKey)
                If CopyGmsFile(sourceFile, destinationFolder) Then
                    Console.WriteLine("Datei erfolgreich kopiert.")
                    Status = Status & vbCrLf & "Datei erfolgreich kopiert." & vbCrLf & "Installation erfolgreich beendet"
                    TextBox_Status.Text = Status
                    ' Close does not leave this method, so the plug-in copy below still runs after
                    ' a successful macro copy.
                    Me.Close()
                End If
            Else
                Console.WriteLine("Kein Wert im neuen Schlüssel gefunden.")
                Status = Status & vbCrLf & "Kein Wert im neuen Schlüssel gefunden."
                TextBox_Status.Text = Status
            End If
        Else
            Console.WriteLine("Keine Version gefunden.")
            Status = Status & vbCrLf & "Keine Version gefunden."
            TextBox_Status.Text = Status

        End If

        ' This runs whatever the outcome of the version lookup and the macro copy.
        If CopyAdobePlugin() = False Then
            MsgBox("Adobe Plugin konte nicht kopiert werden !")
        End If


        Console.WriteLine("Drücken Sie eine beliebige Taste, um das Programm zu beenden...")
        Status = Status & vbCrLf & "Drücken Sie eine beliebige Taste, um das Programm zu beenden..."
        TextBox_Status.Text = Status
    End Sub

    ''' <summary>
    ''' Creates the destination folder, including any missing parents, and copies the source under
    ''' the fixed name CutWizard_64Bit.gms, whatever the source file is called. Any exception is
    ''' logged to Status and turned into False.
    ''' </summary>
    Public Function CopyGmsFile(sourceFile As String, destinationFolder As String) As Boolean
        Try
            ' Überprüfen, ob der Zielordner existiert, andernfalls erstellen
            If Not System.IO.Directory.Exists(destinationFolder) Then
                System.IO.Directory.CreateDirectory(destinationFolder)
            End If

            ' Die Datei in den neuen Pfad kopieren
            Dim destinationFile As String = System.IO.Path.Combine(destinationFolder, "CutWizard_64Bit.gms")
            ' Overwriting lets a repeated run replace an existing copy instead of failing with an
            ' IOException.
            System.IO.File.Copy(sourceFile, destinationFile, True) ' True, um vorhandene Dateien zu überschreiben

            Return True
        Catch ex As Exception
            Console.WriteLine("Fehler beim Kopieren der Datei: " & ex.Message)
            Status = Status & vbCrLf & "Fehler beim Kopieren der Datei: " & ex.Message
            TextBox_Status.Text = Status
            Return False
        End Try
    End Function

    ' Methode zum Ändern des Verzeichnispfads
    Public Function ChangeDirectory(inputPath As String) As String
        ' The trailing backslash must be trimmed first, because GetParent of "C:\A\B\" returns
        ' "C:\A\B" itself. For example, "C:\A\B\" becomes "C:\A\B", its parent is "C:\A", and the
        ' result is "C:\A\Draw\GMS". Null or invalid input throws inside the Try and yields
        ' Nothing.
        Try
            ' Entfernen des letzten Backslash, falls vorhanden
            Return System.IO.Path.Combine(System.IO.Directory.GetParent(inputPath.TrimEnd("\"c)).FullName, "Draw\GMS")
        Catch ex As Exception
            Console.WriteLine("Fehler: " & ex.Message)
            Status = Status & vbCrLf & "Fehler: " & ex.Message
            TextBox_Status.Text = Status
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Registry.GetValue returns Nothing both when the key is missing and, given the Nothing
    ''' default, when ProgramsDir is absent. Either way the caller gets Nothing.
    ''' </summary>
    Public Function ReadCorelRegistryKey(version As String) As String
        Try
            ' Pfad zur Registrierung
            Dim keyPath As String = $"SOFTWARE\Corel\CorelDRAW\{version}.0"

            ' Wert aus der Registrierung lesen
            Dim value As Object = Registry.GetValue($"HKEY_LOCAL_MACHINE\{keyPath}", "ProgramsDir", Nothing)

            ' Rückgabe des Werts als String, falls vorhanden
            If value IsNot Nothing Then
                Return value.ToString()
            End If

            Return Nothing
        Catch ex As Exception
            Console.WriteLine("Fehler beim Lesen der Registrierung: " & ex.Message)
            Status = Status & vbCrLf & "Fehler beim Lesen der Registrierung: " & ex.Message
            TextBox_Status.Text = Status
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' An empty valueName reads the key's default value. A value without dots comes back whole. An
    ''' empty value splits into one empty part and is returned as an empty string rather than
    ''' Nothing.
    ''' </summary>
    Public Function ReadRegistryValue(keyPath As String, valueName As String) As String
        Try
            ' Hier verwende ich die Registry-Klasse, um den Wert aus der Registrierung zu lesen
            Dim value As Object = Registry.GetValue(keyPath, valueName, Nothing)

            ' Wenn der Wert vorhanden ist, gib ihn zurück
            If value IsNot Nothing Then
                ' Teile den String bei jedem Punkt und greife auf den letzten Teil zu
                Dim versionParts As String() = value.ToString().Split("."c)
                Return versionParts(versionParts.Length - 1)
            End If

            Return Nothing
        Catch ex As Exception
            Console.WriteLine("Fehler beim Lesen der Registrierung: " & ex.Message)
            Status = Status & vbCrLf & "Fehler beim Lesen der Registrierung: " & ex.Message
            TextBox_Status.Text = Status
            Return Nothing
        End Try
    End Function

    ' Methode zum Schreiben eines Registry-Eintrags
    Public Sub WriteRegistryValue(keyPath As String, valueName As String, valueData As String)
        Try
            ' CreateSubKey opens the key for writing or creates it. Writing under HKLM normally
            ' needs elevated rights; a denied access throws and is caught below. The Using block
            ' disposes the key handle.
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(keyPath)
                If key IsNot Nothing Then
                    ' SetValue replaces an existing value of the same name, so repeated runs leave
                    ' one entry per name.
                    key.SetValue(valueName, valueData, RegistryValueKind.String)
                    Console.WriteLine($"Wert '{valueName}' wurde mit Daten '{valueData}' hinzugefügt.")
                Else
                    Console.WriteLine($"Fehler: Der Schlüssel '{keyPath}' konnte nicht erstellt/geöffnet werden.")
                End If
            End Using
        Catch ex As Exception
            Console.WriteLine("Fehler beim Schreiben der Registry: " & ex.Message)
            Status = Status & vbCrLf & "Fehler beim Schreiben der Registry: " & ex.Message
            TextBox_Status.Text = Status
        End Try
    End Sub

    Private Sub Button_quit_Click(sender As Object, e As EventArgs) Handles Button_quit.Click
        ' Beenden des Programms
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies only the top-level files of NeueDateien into the install folder, overwriting existing
    ''' files. It returns False when the folder is missing and True when the folder exists but is
    ''' empty. If one copy throws, the loop stops, files already copied stay in place, and the
    ''' result is False.
    ''' </summary>
    Public Function CopyNewFiles() As Boolean
        Dim bln_copyStatus As Boolean = False
        Dim str_quellpfad As String = ""
        Dim str_zielpfad As String = ""
        Dim str_dateipfad As String = ""
        Dim int_position As Integer = 0

        Try
            ' The trailing separator is kept, so GetFiles receives the folder path with its
            ' backslash.
            str_quellpfad = Path.Combine(System.Windows.Forms.Application.StartupPath, "NeueDateien\")
            If Directory.Exists(str_quellpfad) = False Then
                ' Wenn kein Order NeueDateien vorhanden ist, dann abbrechen !
                Return bln_copyStatus
            End If
            ' File.Copy does not create folders, so if this folder is missing each copy throws and
            ' the method returns False.
            str_zielpfad = "C:\Program Files (x86)\CutWizard5\"
            For Each file In My.Computer.FileSystem.GetFiles(str_quellpfad)
                ' Keeps the file name after the last directory separator so it can be joined onto
                ' the target folder.
                int_position = InStrRev(file, Path.DirectorySeparatorChar)
                ' InStrRev is 1-based: for "D:\S\N\a.cmd" the last backslash is at position 7, so
                ' Mid from 8 gives "a.cmd".
                str_dateipfad = Mid(file, int_position + 1)
                str_dateipfad = Path.Combine(str_zielpfad, str_dateipfad)
                ' ### Kopie Starten ###
                System.IO.File.Copy(file, str_dateipfad, True)
            Next
            ' Reached only when every file in the folder was copied without an exception.
            bln_copyStatus = True
        Catch ex As Exception
            Console.WriteLine("Fehler beim Kopieren der neuen Dateien: " & ex.Message)
            Status = Status & vbCrLf & "Fehler beim Kopieren der neuen Dateien: " & ex.Message
            TextBox_Status.Text = Status
            bln_copyStatus = False
            Return bln_copyStatus
        End Try
        Return bln_copyStatus
    End Function
    ''' <summary>
    ''' Checks a fixed list of plug-in folders, newest release first, and copies the same source
    ''' file into each one that exists. If the source is missing or a copy is refused, the exception
    ''' skips all remaining folders and the result is False; nothing is written to Status here.
    ''' </summary>
    Public Function CopyAdobePlugin() As Boolean
        Dim str_quellpfad As String = "C:\Program Files (x86)\CutWizard5\CutWizardCC_64Bit.aip"
        Dim str_zielpfad As String = ""
        Dim bln_copyState As Boolean = False

        Try
            If Directory.Exists("C:\Program Files\Adobe\Adobe Illustrator 2029\Plug-ins") = True Then
                str_zielpfad = "C:\Program Files\Adobe\Adobe Illustrator 2029\Plug-ins\CutWizardCC_64Bit.aip"
                System.IO.File.Copy(str_quellpfad, str_zielpfad, True)
            End If
            If Directory.Exists("C:\Program Files\Adobe\Adobe Illustrator 2028\Plug-ins") = True Then
                str_zielpfad = "C:\Program Files\Adobe\Adobe Illustrator 2028\Plug-ins\CutWizardCC_64Bit.aip"
                System.IO.File.Copy(str_quellpfad, str_zielpfad, True)
            End If
            If Directory.Exists("C:\Program Files\Adobe\Adobe Illustrator 2027\Plug-ins") = True Then
                str_zielpfad = "C:\Program Files\Adobe\Adobe Illustrator 2027\Plug-ins\CutWizardCC_64Bit.aip"
                System.IO.File.Copy(str_quellpfad, str_zielpfad, True)
            End If
            If Directory.Exists("C:\Program Files\Adobe\Adobe Illustrator 2026\Plug-ins") = True Then
                str_zielpfad = "C:\Program Files\Adobe\Adobe Illustrator 2026\Plug-ins\CutWizardCC_64Bit.aip"
                System.IO.File.Copy(str_quellpfad, str_zielpfad, True)
            End If
            If Directory.Exists("C:\Program Files\Adobe\Adobe Illustrator 2025\Plug-ins") = True Then
                str_zielpfad = "C:\Program Files\Adobe\Adobe Illustrator 2025\Plug-ins\CutWizardCC_64Bit.aip"
                System.IO.File.Copy(str_quellpfad, str_zielpfad, True)
            End If
            If Directory.Exists("C:\Program Files\Adobe\Adobe Illustrator 2024\Plug-ins") = True Then
                str_zielpfad = "C:\Program Files\Adobe\Adobe Illustrator 2024\Plug-ins\CutWizardCC_64Bit.aip"
                System.IO.File.Copy(str_quellpfad, str_zielpfad, True)
            End If
            If Directory.Exists("C:\Program Files\Adobe\Adobe Illustrator 2023\Plug-ins") = True Then
                str_zielpfad = "C:\Program Files\Adobe\Adobe Illustrator 2023\Plug-ins\CutWizardCC_64Bit.aip"
                System.IO.File.Copy(str_quellpfad, str_zielpfad, True)
            End If
            If Directory.Exists("C:\Program Files\Adobe\Adobe Illustrator 2022\Plug-ins") = True Then
                str_zielpfad = "C:\Program Files\Adobe\Adobe Illustrator 2022\Plug-ins\CutWizardCC_64Bit.aip"
                System.IO.File.Copy(str_quellpfad, str_zielpfad, True)
            End If
            ' True only means no exception occurred, so it is also returned when none of the
            ' folders exist and nothing was copied.
            bln_copyState = True
        Catch ex As Exception
            bln_copyState = False
        End Try
        Return bln_copyState
    End Function
End Class
