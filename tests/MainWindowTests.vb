Imports System.Reflection
Imports Com.Fennono.DigitalFilesToolKits

''' <summary>
''' 主視窗：程式啟動時的選單與面板
''' </summary>
Public Class MainWindowTests
    Friend Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return DirectCast(form.Controls.Find(name, True)(0), T)
    End Function

    Friend Shared Sub Click(c As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {EventArgs.Empty})
        Application.DoEvents()
    End Sub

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
