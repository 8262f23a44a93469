' Stand-in for the control that hosts Word (WinWordControl.WinWordControl), which cannot run here.
' It shows the path of the document it was asked to load.
Namespace WinWordControl
    Public Class WinWordControl
        Inherits Label

        Public Sub LoadDocument(ByVal fileName As String)
            Text = fileName
        End Sub

        Public Sub PreActivate()
        End Sub

        Public Sub CloseControl()
            Text = ""
        End Sub
    End Class
End Namespace
