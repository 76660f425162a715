''' <summary>
''' Shows one image in a scrolling panel. FullImage shows it at its own size, with scroll bars when
''' it is larger than the control; FitToWindow scales it to fit the control. The inner picture
''' box's mouse clicks and moves are passed on with coordinates relative to the shown image, and a
''' move also hands over the picture box, so the caller can set its cursor and tooltip.
''' </summary>
Public Class Viewer

    Public Enum SizeMode
        FullImage
        FitToWindow
    End Enum

    Public Event PicMouseClicked(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Event PicMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal control As Control)

    Private _imageSizeMode As SizeMode = SizeMode.FullImage

    Public Property Image As Image
        Get
            Return pictureBox1.Image
        End Get
        Set(ByVal value As Image)
            pictureBox1.Image = value
            LayoutPicture()
        End Set
    End Property

    Public Property ImageSizeMode As SizeMode
        Get
            Return _imageSizeMode
        End Get
        Set(ByVal value As SizeMode)
            _imageSizeMode = value
            LayoutPicture()
        End Set
    End Property

    Private Sub LayoutPicture()
        If _imageSizeMode = SizeMode.FullImage Then
            pictureBox1.Dock = DockStyle.None
            pictureBox1.SizeMode = PictureBoxSizeMode.AutoSize
            pictureBox1.Location = New Point(0, 0)
            panel1.AutoScroll = True
        Else
            panel1.AutoScroll = False
            pictureBox1.SizeMode = PictureBoxSizeMode.Zoom
            pictureBox1.Dock = DockStyle.Fill
        End If
    End Sub

    Private Sub pictureBox1_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pictureBox1.MouseClick
        RaiseEvent PicMouseClicked(Me, e)
    End Sub

    Private Sub pictureBox1_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pictureBox1.MouseMove
        RaiseEvent PicMouseMove(Me, e, pictureBox1)
    End Sub
End Class
