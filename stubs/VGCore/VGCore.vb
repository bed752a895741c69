' Stand-in for CorelDRAW's automation library VGCore. CorelDRAW is a host program and is not
' rebuilt here: this holds only the members that CorelDatentransfer calls, so that the program
' runs without it. RunMacro prints what CorelDRAW was asked to run.
Imports System.Runtime.InteropServices

Namespace VGCore

    Public Enum cdrAppStartupMode
        cdrStartupDoNothing = 0
    End Enum

    ' CorelDRAW 2026
    <ProgId("CorelDRAW.Application.27")>
    Public Class Application
        Public Property StartupMode As cdrAppStartupMode
        Public ReadOnly Property GMSManager As New GMSManager

        Public Sub InitializeVBA()
        End Sub
    End Class

    ' CorelDRAW 2024
    <ProgId("CorelDRAW.Application.25")>
    Public Class Application25
        Inherits Application
    End Class

    Public Class GMSManager
        Public Function RunMacro(Project As String, Macro As String, ParamArray Parameters() As Object) As Object
            Dim line As String = "RunMacro project=" & Project & " macro=" & Macro
            For Each parameter In Parameters
                line = line & " [" & TypeName(parameter) & " " & If(TypeOf parameter Is String, """" & parameter & """", CStr(parameter)) & "]"
            Next
            Console.WriteLine(line)
            Return Nothing
        End Function
    End Class

End Namespace
