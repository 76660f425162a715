Imports Com.Fennono.DigitalFilesToolKits

''' <summary>
''' 主視窗：程式啟動時的選單與面板
''' </summary>
Public Class MainWindowTests
    <Fact>
    Public Sub StartsOnMenu1AndMenu2LabelSwitchesPanels()
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            Assert.True(Find(Of Panel)(form, "pnlSubMenu1").Visible)
            Assert.True(Find(Of Panel)(form, "pnlSubMenu1_1Content").Visible)
            Assert.False(Find(Of Panel)(form, "pnlSubMenu2").Visible)

            Click(Find(Of Label)(form, "lblMenu2"))

            Assert.False(Find(Of Panel)(form, "pnlSubMenu1").Visible)
            Assert.True(Find(Of Panel)(form, "pnlSubMenu2").Visible)
        End Using
    End Sub
End Class
