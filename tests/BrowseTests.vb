Imports System.IO
Imports System.Text
Imports Com.Fennono.DigitalFilesToolKits

''' <summary>
''' 瀏覽：檢測封裝檔後，在 treeViewSignSteps 選節點看頁面、翻頁、縮放、貼式物件、文書本文檔與簽核意見
''' </summary>
Public Class BrowseTests
    <Fact>
    Public Sub ImageNodeShowsItsPagesOneAfterTheOther()
        Using form As New frmDetailScreen()
            Dim viewer As Viewer = OpenImageNode(form)
            Assert.True(Find(Of Panel)(form, "panelViewer").Visible)
            ' Centre samples the middle pixel of the shown bitmap. WriteTiff fills whole pages
            ' with greys 40, 200 and 120, so a change of page shows up as a change of that colour.
            Dim page1 As Color = Centre(viewer)

            Click(Find(Of Button)(form, "buttonNextPage"))

            Assert.NotEqual(page1, Centre(viewer))
        End Using
    End Sub

    ''' <summary>
    ''' Paging must stop at both ends. On page 1, Prev keeps grey 40. Two Nexts reach page 3 (grey
    ''' 120), and a third Next stays there. The final Prev must then leave page 3, which shows the
    ''' end stop did not freeze paging.
    ''' </summary>
    <Fact>
    Public Sub PagingStaysOnTheFirstAndOnTheLastPage()
        Using form As New frmDetailScreen()
            Dim viewer As Viewer = OpenImageNode(form)
            Dim page1 As Color = Centre(viewer)
            Click(Find(Of Button)(form, "buttonPrevPage"))
            Assert.Equal(page1, Centre(viewer))

            Click(Find(Of Button)(form, "buttonNextPage"))
            Click(Find(Of Button)(form, "buttonNextPage"))
            Dim page3 As Color = Centre(viewer)
            Click(Find(Of Button)(form, "buttonNextPage"))
            Assert.Equal(page3, Centre(viewer))

            Click(Find(Of Button)(form, "buttonPrevPage"))
            Assert.NotEqual(page3, Centre(viewer))
        End Using
    End Sub

    <Fact>
    Public Sub ZoomChoicesSetTheShownSize()
        Using form As New frmDetailScreen()
            Dim viewer As Viewer = OpenImageNode(form)
            Dim ratio As ComboBox = Find(Of ComboBox)(form, "comboBoxRatio")

            ' The page is PageWidth = 200 pixels wide, so 50% must give a 100-pixel-wide image and
            ' 200% a 400-pixel-wide one.
            ratio.SelectedItem = "50%"
            Assert.Equal(PageWidth \ 2, viewer.Image.Width)
            ratio.SelectedItem = "200%"
            Assert.Equal(PageWidth * 2, viewer.Image.Width)

            Click(Find(Of Button)(form, "buttonFit"))
            ' Fit width must leave room for the vertical scroll bar plus a margin of 8 to 12
            ' pixels.
            Assert.InRange(viewer.Image.Width, viewer.Width - SystemInformation.VerticalScrollBarWidth - 12, viewer.Width - SystemInformation.VerticalScrollBarWidth - 8)
            Click(Find(Of Button)(form, "buttonPageFit"))
            ' Page fit scales by height and keeps the same 8 to 12 pixel margin.
            Assert.InRange(viewer.Image.Height, viewer.Height - 12, viewer.Height - 8)
            Click(Find(Of Button)(form, "buttonPageHalf"))
            ' buttonPageHalf makes the page about twice the viewer height, so the margin doubles
            ' too, to between 16 and 24 pixels.
            Assert.InRange(viewer.Image.Height, 2 * viewer.Height - 24, 2 * viewer.Height - 16)
        End Using
    End Sub

    ''' <summary>頁面檔讀不出來：告知該檔，畫面沒有頁面，縮放不做事</summary>
    <Fact>
    Public Sub UnreadablePageIsToldAndZoomLeavesTheEmptyViewer()
        Using form As New frmDetailScreen()
            Dim dir As String = NewTempDir()
            Dim steps As TreeView = CheckPackage(form, dir)
            ' The real TIFF is overwritten after CheckPackage has written it but before the node
            ' is selected. The package check has already passed, so only loading the page can
            ' fail.
            File.WriteAllText(Path.Combine(dir, "pages.tif"), "not an image")

            ' The selection runs inside Answering so that the error box is collected rather than
            ' left open. Exactly one message is expected, and it must name the file.
            Dim messages As List(Of String) = Answering(Sub() steps.SelectedNode = NodeNamed(steps, "簽核文稿"))
            Assert.Contains("pages.tif", messages.Single())
            ' Each zoom button is pressed with no page loaded. None may throw, and the viewer must
            ' keep a Nothing image.
            For Each button As String In {"buttonFit", "buttonPageFit", "buttonPageHalf"}
                Click(Find(Of Button)(form, button))
            Next
            Assert.Null(Find(Of Viewer)(form, "picViewer").Image)
        End Using
    End Sub

    ''' <summary>
    ''' The sticky note sits at (0,0) of page 1 and covers the 80 x 80 marker: at 200% the point
    ''' (150,150) on screen is (75,75) on the page, (170,170) is outside.
    ''' </summary>
    <Fact>
    Public Sub HoveringAStickyNoteAtTheChosenZoomShowsTheHandCursor()
        Using form As New frmDetailScreen()
            Dim viewer As Viewer = OpenImageNode(form)
            Find(Of ComboBox)(form, "comboBoxRatio").SelectedItem = "200%"
            ' The cursor is read from the control nested two levels inside the viewer, because
            ' that is the control MoveMouse drives.
            Dim picture As Control = viewer.Controls(0).Controls(0)

            MoveMouse(picture, 150, 150)
            Assert.Equal(Cursors.Hand, picture.Cursor)
            ' At 200%, (170,170) maps to (85,85) on the page, which is beyond the 80-pixel marker,
            ' so the cursor reverts to SizeAll.
            MoveMouse(picture, 170, 170)
            Assert.Equal(Cursors.SizeAll, picture.Cursor)
        End Using
    End Sub

    ''' <summary>Mono reads 0 dpi where a page carries no resolution; GDI+ reads 96</summary>
    <Fact>
    Public Sub PagesWithoutAResolutionAreShownAndPaged()
        Using form As New frmDetailScreen()
            ' Passing 0 makes WriteTiff store 0/1 in both resolution fields. Pages must still
            ' render and page with no resolution.
            Dim viewer As Viewer = OpenImageNode(form, 0)
            Dim page1 As Color = Centre(viewer)

            Click(Find(Of Button)(form, "buttonNextPage"))

            Assert.NotEqual(page1, Centre(viewer))
        End Using
    End Sub

    <Fact>
    Public Sub CommentAndDiNodesShowTheirPanels()
        Using form As New frmDetailScreen()
            Dim dir As String = NewTempDir()
            Dim steps As TreeView = CheckPackage(form, dir)

            ' The comments grid reads the first sign point's 異動資訊, so row 0 must carry its 簽核意見
            ' text 擬如擬.
            steps.SelectedNode = NodeNamed(steps, "簽核意見")
            Assert.True(Find(Of Panel)(form, "PanelComments").Visible)
            Dim grid As DataGridView = Find(Of DataGridView)(form, "DataGridView1")
            Assert.Equal("擬如擬", grid.Rows(0).Cells("簽核意見").Value)
            ' The 簽核文稿清單 entry appears as a 文稿 child of the first sign step.
            Assert.Contains(steps.Nodes(0).Nodes.Cast(Of TreeNode)(), Function(n) n.Text = "文稿")

            ' Selecting the DI node swaps PanelComments for PanelPDFView; the two panels are not
            ' visible together.
            steps.SelectedNode = NodeNamed(steps, "文書本文檔(DI)")
            Assert.True(Find(Of Panel)(form, "PanelPDFView").Visible)
            Assert.False(Find(Of Panel)(form, "PanelComments").Visible)
            Dim pdf As String = Find(Of PDFView.PDFViewer)(form, "PdfViewer1").FileName
            ' The PDF name is built from the temp folder's name, the same base CheckPackage gave
            ' the .di file, followed by _di.pdf. The file must also exist on disk.
            Assert.EndsWith(Path.GetFileName(dir) & "_di.pdf", pdf)
            Assert.True(File.Exists(pdf))

            ' The second sign point has no 異動資訊, yet it must still list its 簽核文稿.
            steps.SelectedNode = steps.Nodes(1)
            Assert.Contains(steps.Nodes(1).Nodes.Cast(Of TreeNode)(), Function(n) n.Text = "簽核文稿")
        End Using
    End Sub

    ''' <summary>
    ''' The page size is shared by WriteTiff and the zoom checks. At 8 bits per pixel, 200 x 300
    ''' gives 60000 pixel bytes per page.
    ''' </summary>
    Private Const PageWidth As Integer = 200
    Private Const PageHeight As Integer = 300

    ''' <summary>
    ''' Checks the package through the main window, selects its sign step and then the 簽核文稿
    ''' node, whose page file is a 3-page TIFF.
    ''' </summary>
    Private Function OpenImageNode(form As frmDetailScreen, Optional dpi As Integer = 150) As Viewer
        Dim steps As TreeView = CheckPackage(form, NewTempDir(), dpi)
        steps.SelectedNode = NodeNamed(steps, "簽核文稿")
        ' Queued window messages are handled before the viewer is returned, so its image reflects
        ' the selection just made.
        Application.DoEvents()
        Return Find(Of Viewer)(form, "picViewer")
    End Function

    Private Function CheckPackage(form As frmDetailScreen, dir As String, Optional dpi As Integer = 150) As TreeView
        ' The .di name comes from the temp folder's name, so the PDF name checked later can be
        ' predicted.
        Dim di As String = Path.GetFileName(dir) & ".di"
        ' Three pages with greys 40, 200 and 120 give three different centre colours for the
        ' paging tests.
        WriteTiff(Path.Combine(dir, "pages.tif"), dpi, 40, 200, 120)
        File.WriteAllText(Path.Combine(dir, di), "<?xml version=""1.0"" encoding=""UTF-8""?><!DOCTYPE 函 SYSTEM ""99_di_utf8.dtd""><函><發文機關>測試機關</發文機關><受文者>測試單位</受文者><發文日期>1100824</發文日期><發文字號>測字第1號</發文字號><主旨>瀏覽測試</主旨></函>", Encoding.UTF8)
        ' 文稿的文件夾識別碼等於簽核文稿的文稿序號；第二個簽核點同一文稿序號、沒有異動資訊
        Dim change As String = "<異動資訊><簽核人員><姓名>王小明</姓名><角色>承辦人</角色></簽核人員><簽核意見>擬如擬</簽核意見></異動資訊>"
        Dim point As String = "<簽核點定義><Object>" & change &
            "<簽核資訊><簽核文件夾>" &
            "<簽核文稿 文件夾識別碼=""F1"" 文稿序號=""1""><頁面清單><頁面 影像檔序號=""1"" 文件夾識別碼=""P1""/></頁面清單></簽核文稿>" &
            "<簽核文稿清單><文稿 原始檔序號=""2"" 文件夾識別碼=""1""><頁面清單><頁面 影像檔序號=""1"" 原始檔序號=""1""/></頁面清單></文稿></簽核文稿清單>" &
            "</簽核文件夾></簽核資訊>" &
            "<簽核物件 物件識別碼=""P1""><物件類型>貼式文字意見</物件類型><文字內容>請補充</文字內容><位置 X=""0"" Y=""0""/></簽核物件>" &
            "<檔案清單>" &
            "<電子檔案資訊 序號=""1"" 原始檔序號=""1""><檔案名稱>pages.tif</檔案名稱><檔案格式>TIF</檔案格式></電子檔案資訊>" &
            "<電子檔案資訊 序號=""2"" 原始檔序號=""2""><檔案名稱>" & di & "</檔案名稱><檔案格式>DI</檔案格式></電子檔案資訊>" &
            "</檔案清單></Object></簽核點定義>"
        Dim xml As String = Path.Combine(dir, "package.xml")
        ' The second sign point is the first with the change block removed by Replace, so it keeps
        ' the same drafts but has no 異動資訊.
        File.WriteAllText(xml,
            "<?xml version=""1.0"" encoding=""UTF-8""?>" &
            "<!DOCTYPE 電子封裝檔 SYSTEM ""104_erencaps_utf8.dtd"">" &
            "<電子封裝檔><封裝檔內容><封裝檔資訊>電子檔案</封裝檔資訊><電子檔案><線上簽核><線上簽核資訊>" & point & point.Replace(change, "") &
            "</線上簽核資訊></線上簽核></電子檔案></封裝檔內容></電子封裝檔>", Encoding.UTF8)

        ' The form must be shown and its messages handled before its controls are driven.
        form.Show()
        Application.DoEvents()
        Find(Of RadioButton)(form, "rbtOpenFile").Checked = True
        Find(Of TextBox)(form, "txtCheckXMLPath").Text = xml
        Click(Find(Of Button)(form, "btnCheckXML"))
        Dim steps As TreeView = Find(Of TreeView)(form, "treeViewSignSteps")
        ' The first sign step is selected before returning. Callers then pick its children with
        ' NodeNamed.
        steps.SelectedNode = steps.Nodes(0)
        Return steps
    End Function

    Private Shared Function NodeNamed(tv As TreeView, text As String) As TreeNode
        ' Only children of the first top-level node are searched. First throws
        ' InvalidOperationException when no child has the text.
        Return tv.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = text)
    End Function

    Private Shared Function Centre(viewer As Viewer) As Color
        ' Integer halves are used: a 200 x 300 image at 100% samples pixel (100,150). DirectCast
        ' throws if the image is not a Bitmap.
        Return DirectCast(viewer.Image, Bitmap).GetPixel(viewer.Image.Width \ 2, viewer.Image.Height \ 2)
    End Function

    Private Shared Sub MoveMouse(c As Control, x As Integer, y As Integer)
        ' OnMouseMove is protected, so reflection raises it directly. The control's mouse-move
        ' handling then runs for (x,y) without real mouse input.
        GetType(Control).GetMethod("OnMouseMove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, New Object() {New MouseEventArgs(MouseButtons.None, 0, x, y, 0)})
    End Sub

    ''' <summary>
    ''' A multi-page TIFF of flat grey pages (8-bit, uncompressed, dpi as given), one page per grey
    ''' level: Mono's System.Drawing cannot write multi-page TIFFs.
    ''' </summary>
    Private Shared Sub WriteTiff(path As String, dpi As Integer, ParamArray greys As Byte())
        ' Each image file directory holds 12 entries, and each entry is 12 bytes.
        Const entries As Integer = 12
        Using w As New BinaryWriter(File.Create(path))
            ' This is a little-endian TIFF header ("II" followed by 42), and the next four bytes
            ' give the offset of the first directory.
            w.Write(New Byte() {&H49, &H49, 42, 0})
            w.Write(8)
            For i As Integer = 0 To greys.Length - 1
                Dim ifd As Integer = CInt(w.BaseStream.Position)
                ' The first page traces as: directory at 8; rationals at 8+2+144+4 = 158; pixels
                ' at 158+16 = 174; next directory at 174+60000 = 60174. The last page writes 0 to
                ' end the chain.
                Dim rationals As Integer = ifd + 2 + entries * 12 + 4
                Dim pixels As Integer = rationals + 16
                Dim nextIfd As Integer = If(i = greys.Length - 1, 0, pixels + PageWidth * PageHeight)
                w.Write(CShort(entries))
                For Each e As Integer() In New Integer()() {
                        New Integer() {256, 4, PageWidth}, New Integer() {257, 4, PageHeight}, New Integer() {258, 3, 8},
                        New Integer() {259, 3, 1}, New Integer() {262, 3, 1}, New Integer() {273, 4, pixels},
                        New Integer() {277, 3, 1}, New Integer() {278, 4, PageHeight}, New Integer() {279, 4, PageWidth * PageHeight},
                        New Integer() {282, 5, rationals}, New Integer() {283, 5, rationals + 8}, New Integer() {296, 3, 2}}
                    w.Write(CShort(e(0)))
                    w.Write(CShort(e(1)))
                    ' Every entry has a count of 1. Its 4-byte value field holds either the value
                    ' itself or, for the two rational entries, the offset of their data.
                    w.Write(1)
                    w.Write(e(2))
                Next
                w.Write(nextIfd)
                ' These 16 bytes are the two rationals dpi/1, at rationals and rationals+8,
                ' matching the offsets in the entries above.
                w.Write(New Integer() {dpi, 1, dpi, 1}.SelectMany(AddressOf BitConverter.GetBytes).ToArray())
                ' One byte per pixel, every pixel set to this page's grey.
                w.Write(Enumerable.Repeat(greys(i), PageWidth * PageHeight).ToArray())
            Next
        End Using
    End Sub
End Class
