' Stand-in for the PDFView viewer control, written for this project: the pages are rendered by
' poppler-utils (pdftoppm) and shown one under the other in a scrolling panel.
Imports System.ComponentModel

Namespace PDFView

    Public Class PDFViewer
        Inherits UserControl

        Private Const ViewDpi As Integer = 96

        Private ReadOnly _pagesPanel As Panel
        Private _fileName As String = ""
        Private _useXPDF As Boolean

        Public Sub New()
            _pagesPanel = New Panel()
            _pagesPanel.Dock = DockStyle.Fill
            _pagesPanel.AutoScroll = True
            _pagesPanel.BackColor = SystemColors.ControlDark
            Controls.Add(_pagesPanel)
        End Sub

        ''' <summary>
        ''' Setting it shows the pages of that PDF; an empty name clears the view.
        ''' </summary>
        <DefaultValue("")>
        Public Property FileName As String
            Get
                Return _fileName
            End Get
            Set(ByVal value As String)
                _fileName = If(value, "")
                ShowPages()
            End Set
        End Property

        ''' <summary>
        ''' Kept for the callers; the pages are always rendered with poppler here.
        ''' </summary>
        <DefaultValue(False)>
        Public Property UseXPDF As Boolean
            Get
                Return _useXPDF
            End Get
            Set(ByVal value As Boolean)
                _useXPDF = value
            End Set
        End Property

        Private Sub ShowPages()
            ClearPages()
            If _fileName = "" OrElse DesignMode Then Return

            Dim pages As List(Of Bitmap) = ImageUtil.GetAllPages(_fileName, ViewDpi)
            _pagesPanel.SuspendLayout()
            Dim y As Integer = 4
            For Each page As Bitmap In pages
                Dim pb As New PictureBox()
                pb.SizeMode = PictureBoxSizeMode.AutoSize
                pb.Image = page
                pb.Location = New Point(4, y)
                _pagesPanel.Controls.Add(pb)
                y += page.Height + 8
            Next
            _pagesPanel.ResumeLayout()
        End Sub

        Private Sub ClearPages()
            _pagesPanel.AutoScrollPosition = New Point(0, 0)
            While _pagesPanel.Controls.Count > 0
                Dim pb As PictureBox = DirectCast(_pagesPanel.Controls(0), PictureBox)
                _pagesPanel.Controls.RemoveAt(0)
                If pb.Image IsNot Nothing Then pb.Image.Dispose()
                pb.Dispose()
            End While
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then ClearPages()
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
