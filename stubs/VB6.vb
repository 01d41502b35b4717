' Stand-in for Microsoft.VisualBasic.Compatibility (the VB6 compatibility library), which is not
' on these machines: GetPath returns the application's folder with no trailing separator, as
' VB6's App.Path does.
Namespace Global.Microsoft.VisualBasic.Compatibility.VB6
    Public NotInheritable Class Support
        Public Shared Function GetPath() As String
            Return System.Windows.Forms.Application.StartupPath.TrimEnd("\"c, "/"c)
        End Function
    End Class
End Namespace
