Imports System.IO
Imports Com.Fennono.DigitalFilesToolKits.Entity

Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The number of pages of the selected image or page node: the frames of a multi-page TIFF,
    ''' the pages of a PDF, otherwise the page entries. buttonNextPage stops at it.
    ''' </summary>
    Private _currPageCount As Integer

#Region "瀏覽"
    ''' <summary>
    ''' A sign step or scan page group fills its children; an image or page node shows its first
    ''' page in picViewer; a DI is shown as PDF; a file is opened; a comment node shows its table.
    ''' </summary>
    Private Sub treeViewSignSteps_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles treeViewSignSteps.AfterSelect
        If e.Node.GetType().Equals(GetType(FlowNodeTreeNode)) Then
            generateImageNodes(DirectCast(e.Node, FlowNodeTreeNode))
            e.Node.ExpandAll()
            Return
        End If
        If e.Node.GetType().Equals(GetType(ScanPageGroupTreeNode)) Then
            generateScanImageNodes(DirectCast(e.Node, ScanPageGroupTreeNode))
            e.Node.ExpandAll()
            Return
        End If
        If TypeOf e.Node Is BaseImageTreeNode Then
            _currPageNode = Nothing
            _currImageNode = DirectCast(e.Node, BaseImageTreeNode)
            _currPage = 1
            If _currImageNode.isOneFileOnePage Then
                _currPageCount = _currImageNode.pageCount
            Else
                _currPageCount = _currImageNode.oneFileMutiPageCount
            End If
            _currImage = _currImageNode.xmlFile.makeImage(_currImageNode, _currPage)
            showViewPanel(panelViewer)
            showThumbnailImage()
            If _currImageNode.ErrFileCollection.Count > 0 Then
                Dim sb As New System.Text.StringBuilder("檔案:" & vbLf)
                For index As Integer = 0 To _currImageNode.ErrFileCollection.Count - 1
                    sb.Append(_currImageNode.ErrFileCollection(index) & vbLf)
                Next
                sb.Append("無法讀取,可能的原因為檔案錯誤或金鑰信封解密失敗")
                MessageBox.Show(sb.ToString, "檔案錯誤", MessageBoxButtons.OK)
            End If
            Return
        End If
        If e.Node.GetType().Equals(GetType(PageTreeNode)) Then
            _currImageNode = Nothing
            _currPageNode = DirectCast(e.Node, PageTreeNode)
            _currPage = 1
            Try
                Using new_img As Image = Image.FromFile(_currPageNode.imagePath.Replace("\"c, Path.DirectorySeparatorChar))
                    _currPageCount = new_img.GetFrameCount(New Imaging.FrameDimension(new_img.FrameDimensionsList(0)))
                    _currImage = TryCast(GetSpecificPage(new_img, _currPage - 1), Bitmap)
                End Using
            Catch
                _currPageCount = 0
                _currImage = Nothing
            End Try
            showViewPanel(panelViewer)
            showThumbnailImage()
            Return
        End If
        If e.Node.GetType().Equals(GetType(DiTreeNode)) Then
            showViewPanel(PanelPDFView)
            showDi(DirectCast(e.Node, DiTreeNode))
            Return
        End If
        If e.Node.GetType().Equals(GetType(FileTreeNode)) Then
            openExtFile(DirectCast(e.Node, FileTreeNode).filePath)
            Return
        End If
        If e.Node.GetType().Equals(GetType(CommentTreeNode)) Then
            DataGridView1.DataSource = DirectCast(e.Node, CommentTreeNode).table
            showViewPanel(PanelComments)
        End If
    End Sub

    ''' <summary>
    ''' Shows one of the right-hand panels (validation result, page viewer, DI as PDF, comments)
    ''' and hides the others.
    ''' </summary>
    Private Sub showViewPanel(ByVal p As Panel)
        panelValidateResult.Visible = p Is panelValidateResult
        panelViewer.Visible = p Is panelViewer
        PanelPDFView.Visible = p Is PanelPDFView
        PanelComments.Visible = p Is PanelComments
    End Sub

    ''' <summary>
    ''' 符合寬度: the zoom fits the image width to the viewer, less a vertical scroll bar and 10
    ''' pixels, so the page scrolls only up and down. Without a current image nothing changes.
    ''' </summary>
    Private Sub buttonFit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonFit.Click
        If _currImage Is Nothing Then Return
        _currRatio = CInt((picViewer.Width - SystemInformation.VerticalScrollBarWidth - 10) * 100 / _currImage.Width)
        showThumbnailImage()
    End Sub

    ''' <summary>
    ''' The items read "10%" to "200%": the number becomes the zoom in percent.
    ''' </summary>
    Private Sub comboBoxRatio_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboBoxRatio.SelectedIndexChanged
        _currRatio = CInt(comboBoxRatio.SelectedItem.ToString.Replace("%", ""))
        showThumbnailImage()
    End Sub
#End Region

End Class
