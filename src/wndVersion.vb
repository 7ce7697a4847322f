Public Class wndVersion

    Private Sub wndVersion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Version data comes from this library's own assembly, not from the host executable.
        Dim fvi As System.Diagnostics.FileVersionInfo =
            System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)

        lblVersion.Text = fvi.ProductVersion
        lblSysName.Text = fvi.ProductName
        lblCopyright.Text = fvi.LegalCopyright

    End Sub
End Class
