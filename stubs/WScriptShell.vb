' Stand-in for the Windows Script Host's WScript.Shell object (COM, not here), which CreateObject
' finds by its ProgId. Only ExpandEnvironmentStrings, which the form calls.
Imports System.Text.RegularExpressions

Namespace WScript
    <System.Runtime.InteropServices.ProgId("WScript.Shell")> _
    Public Class Shell
        ''' <summary>
        ''' Replaces each %NAME% with that environment variable, the name matched without case as on
        ''' Windows; an unknown name stays as written.
        ''' </summary>
        Public Function ExpandEnvironmentStrings(ByVal text As String) As String
            Dim variables As IDictionary = Environment.GetEnvironmentVariables()
            Return Regex.Replace(text, "%([^%]+)%", Function(m As Match)
                                                       For Each name As String In variables.Keys
                                                           If String.Equals(name, m.Groups(1).Value, StringComparison.OrdinalIgnoreCase) Then Return CStr(variables(name))
                                                       Next
                                                       Return m.Value
                                                   End Function)
        End Function
    End Class
End Namespace
