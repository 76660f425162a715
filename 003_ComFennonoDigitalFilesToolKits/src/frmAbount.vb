Imports System.Reflection
Imports System.IO

Public Class frmAbount

  Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
    Me.Close()
  End Sub

  Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
    ' The version file is looked up in the directory of the executing assembly.
    Dim 版本資訊於那個檔案中 As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & "\\電子封裝檔版本資訊.txt"


    If File.Exists(版本資訊於那個檔案中) Then
      ' Opens the text file with the program Windows associates with it.
      Entity.OpenDocument(版本資訊於那個檔案中)
    Else
      MessageBox.Show("目前無版本資訊檔可檢視")
    End If
  End Sub

    Private Sub frmAbount_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Under Mono the window keeps the size it had when ClientSize was set, before Text gave it a
        ' caption, so the caption was taken out of the client area: the designed height is given back.
        If Environment.OSVersion.Platform = PlatformID.Unix Then Me.ClientSize = New Size(Me.ClientSize.Width, Me.ClientSize.Height + SystemInformation.CaptionHeight)
    End Sub
End Class
