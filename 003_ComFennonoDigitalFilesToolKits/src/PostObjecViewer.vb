' Displays one 貼式物件: a 貼式文字 shows its 文字 in TextBox1, and anything else is treated as a 貼式影像 whose
' file, if it exists, is shown in viewer1. Ink files (.ISF) are loaded through Microsoft.Ink and
' converted to a bitmap. Other files are loaded directly, with white made transparent.
Imports System.Drawing.Bitmap
Imports System.IO
Imports Microsoft.Ink
Imports Com.Fennono.DigitalFilesToolKits.Entity
Public Class PostObjecViewer
    Sub New(ByVal o As Entity.貼式物件)
        ' 此為設計工具所需的呼叫。
        InitializeComponent()
        ' The type check is exact, so only objects whose runtime type is 貼式文字 take the text
        ' branch.
        If o.GetType.Equals(GetType(Entity.貼式文字)) Then
            TextBox1.Visible = True
            TextBox1.Text = TryCast(o, Entity.貼式文字).文字
        Else
            viewer1.Visible = True
            Dim os As Entity.貼式影像 = TryCast(o, Entity.貼式影像)
            If System.IO.File.Exists(os.imageFile) Then
                Dim BMP As Bitmap = Nothing
                If System.IO.Path.GetExtension(os.imageFile).ToUpper.Equals(".ISF") Then
                    Dim s As System.IO.Stream = os.getStream
                    Dim i As Ink = New Ink
                    Try
                        Dim b(CInt(s.Length - 1)) As Byte
                        s.Read(b, 0, CInt(s.Length))
                        i.Load(b)
                    Finally
                        s.Close()
                    End Try
                    Dim ms As MemoryStream = New MemoryStream
                    Dim bts() As Byte = i.Save(PersistenceFormat.Gif)
                    ms.Write(bts, 0, bts.Length)
                    ms.Position = 0
                    Dim bmpx As Bitmap = TryCast(System.Drawing.Bitmap.FromStream(ms), Bitmap)
                    ' Copying into a new 32bpp ARGB bitmap lets the GIF bitmap and its memory
                    ' stream be disposed, since a bitmap from FromStream needs its stream kept
                    ' open.
                    BMP = New Bitmap(bmpx.Width, bmpx.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Dim g As Graphics = Graphics.FromImage(BMP)
                    g.DrawImage(bmpx, 0, 0)
                    bmpx.Dispose()
                    g.Dispose()
                    ms.Close()
                    ms.Dispose()
                Else
                    BMP = TryCast(System.Drawing.Bitmap.FromFile(os.imageFile.Replace("\"c, System.IO.Path.DirectorySeparatorChar)), Bitmap)
                    BMP.MakeTransparent(Color.White)
                End If
                viewer1.Image = BMP
            End If
        End If
    End Sub


End Class
