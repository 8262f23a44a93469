' Stand-in for Visual Basic's Shell where it is handed a .bat or .cmd file, which Mono's
' Interaction.Shell cannot run: such a file runs with /bin/sh in cmd's place. The form's Shell calls
' bind to this module, being in the global namespace; other command lines go on to Interaction.Shell.
Public Module ShellStandIn
    Public Function Shell(ByVal PathName As String, Optional ByVal Style As AppWinStyle = AppWinStyle.MinimizedFocus, Optional ByVal Wait As Boolean = False, Optional ByVal Timeout As Integer = -1) As Integer
        Dim file As String = PathName.Trim().Trim(""""c)
        If Not (file.EndsWith(".bat", StringComparison.OrdinalIgnoreCase) OrElse file.EndsWith(".cmd", StringComparison.OrdinalIgnoreCase)) Then
            Return Interaction.Shell(PathName, Style, Wait, Timeout)
        End If
        Dim info As New ProcessStartInfo("/bin/sh", """" & file & """")
        info.UseShellExecute = False
        Using process As Process = System.Diagnostics.Process.Start(info)
            If Not Wait Then Return process.Id
            If process.WaitForExit(Timeout) Then Return 0
            Return process.Id
        End Using
    End Function
End Module
