' Stand-in for Adobe Reader's ActiveX control (AxAcroPDFLib.AxAcroPDF), which cannot run here.
' It shows the path of the file it was asked to load, with the members the form uses.
Namespace AxAcroPDFLib
    Public Class AxAcroPDF
        Inherits Label
        Implements System.ComponentModel.ISupportInitialize

        Public Property OcxState As AxHost.State

        Public Function LoadFile(ByVal fileName As String) As Boolean
            Text = fileName
            Return True
        End Function

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
