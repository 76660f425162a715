Imports System.IO
Imports Com.Fennono.DigitalFilesToolKits

''' <summary>
''' 主視窗：程式啟動時的選單與面板
''' </summary>
Public Class MainWindowTests
    <Fact>
    Public Sub StartsOnMenu1AndMenu2LabelSwitchesPanels()
        ' Right after start-up the first menu and its first content panel are shown and the second
        ' menu's panel is hidden. Clicking lblMenu2 swaps the two.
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

    <Fact>
    Public Sub J20_ManualOpensAboutIsShownAndReturnHomeClosesTheWindow()
        Using form As New frmDetailScreen()
            form.Show()
            ' The manual label must hand the PDF in the program folder to Opened, and the About
            ' label must raise exactly one message, 關於本系統, answered with OK.
            Assert.Equal(Path.Combine(Application.StartupPath, "電子封裝檔工具箱安裝及操作手冊V4_8_9.pdf"), Opened(Sub() Click(Find(Of Label)(form, "lblManual"))))
            Assert.Equal({"關於本系統"}, Answering(Sub() Click(Find(Of Label)(form, "lblAbout")), DialogResult.OK))

            Click(Find(Of Label)(form, "lblReturnHome"))

            ' Returning home disposes the form itself, before the Using block would.
            Assert.True(form.IsDisposed)
        End Using
    End Sub
End Class
