Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the DI-to-PDF converter (di2pdf\Di2Pdf.java beside the exe) with the java set as
    ''' javaPath in the exe config, without a window, and waits for it to finish. The converter
    ''' reads the DI with the DTD its DOCTYPE names, taken from the DTD folder: a DI without a
    ''' DOCTYPE throws here (the callers then show 文書本文檔缺少DTD宣告). Dates are written as the
    ''' example chosen in the date switch of the panel showing the PDF (CboDateSwitchDI on the
    ''' document check panel, otherwise CboDateSwitch); with none chosen they stay as written.
    ''' The callers judge the result by whether pdfPath exists afterwards; a java that cannot be
    ''' started throws.
    ''' </summary>
    Private Sub DI2PDF(ByVal diPath As String, ByVal pdfPath As String)
        Dim _configuration = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None)
        Dim javaPath As String = _configuration.AppSettings.Settings("javaPath").Value
        Dim converter As String = IO.Path.Combine(Application.StartupPath, "di2pdf", "Di2Pdf.java")

        Dim xd As New Xml.XmlDocument
        xd.XmlResolver = Nothing
        xd.Load(diPath)
        Dim dtd As String = Entity.AppSettings.DTDPath & "\" & IO.Path.GetFileName(xd.DocumentType.SystemId)
        Dim dateSwitch As ComboBox = If(pnlSubMenu1_2Content.Visible, CboDateSwitchDI, CboDateSwitch)

        Dim psi As New ProcessStartInfo(javaPath, """" & converter & """ """ & diPath & """ """ & pdfPath & """ """ & dtd & """ " & (dateSwitch.SelectedIndex + 1).ToString)
        psi.UseShellExecute = False
        psi.CreateNoWindow = True
        Using p As Process = Process.Start(psi)
            p.WaitForExit()
        End Using
    End Sub

End Class
