Module Start
    ''' <summary>
    ''' Takes the executable path of the running CorelDRAW as the version string, or an empty one
    ''' when none runs, and hands on to OpenCorel.
    ''' </summary>
    Public Sub Main()
        sCorelVersion = ""
        For Each corel In Process.GetProcessesByName("CorelDRW")
            sCorelVersion = corel.MainModule.FileName
        Next
        OpenCorel()
    End Sub
End Module
