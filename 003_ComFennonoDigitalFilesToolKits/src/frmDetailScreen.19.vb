Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the DI-to-PDF converter (di2pdf\Di2Pdf.java beside the exe) with the java set as
    ''' javaPath in the exe config, without a window, and waits for it to finish. The callers judge
    ''' the result by whether pdfPath exists afterwards; a java that cannot be started throws.
    ''' </summary>
    Private Sub DI2PDF(ByVal diPath As String, ByVal pdfPath As String)
        Dim _configuration = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None)
        Dim javaPath As String = _configuration.AppSettings.Settings("javaPath").Value
        Dim converter As String = IO.Path.Combine(Application.StartupPath, "di2pdf", "Di2Pdf.java")

        Dim psi As New ProcessStartInfo(javaPath, """" & converter & """ """ & diPath & """ """ & pdfPath & """")
        psi.UseShellExecute = False
        psi.CreateNoWindow = True
        Using p As Process = Process.Start(psi)
            p.WaitForExit()
        End Using
    End Sub

End Class
