' Renders one page of a signed document's image data node as a bitmap and draws the sign-point
' annotations recorded in the XML on top of it. Scan nodes are loaded straight from their file;
' all other nodes resolve the page's physical file through the document's 電子檔案資訊 entries, load it
' as PDF, multi-page TIF or single image, and then overlay text, stamps, ink and images. Every
' file path is checked with isUnderFolder before it is opened. Load failures go into the node's
' ErrFileCollection, which is cleared on each call, and the placeholder overlays are recorded in
' 貼式物件集合 for later hit testing.
Imports System.Xml
Imports System.IO
Imports System.Drawing.Imaging
Imports System.ComponentModel
Imports Microsoft.Ink

Partial Public Class XMLFile

    ''' <summary>
    ''' pageNumber is 1-based. Returns Nothing when the page is past the end, the file is outside
    ''' the document folder, unsupported or fails to load, or is a WDL file handed to an external
    ''' program.
    ''' </summary>
    Public Function makeImage(ByVal imgDataNode As BaseImageDataNode, ByVal pageNumber As Integer) As System.Drawing.Image

        imgDataNode.ErrFileCollection.Clear()

        ' The check compares exact types, so only a node whose runtime type is ScanImageDataNode
        ' itself takes this branch. A subclass would fall through to the ImageDataNode path.
        If imgDataNode.GetType.Equals(GetType(ScanImageDataNode)) Then
            Dim resultImage As Image = Nothing
            Dim imgStream As Stream = Nothing
            Dim scanNode As ScanImageDataNode = TryCast(imgDataNode, ScanImageDataNode)
            ' The file must exist and must resolve inside _filePath. This stops a node text
            ' containing ".." from reaching files elsewhere.
            If File.Exists(_filePath & "\" & scanNode.Text) AndAlso isUnderFolder(_filePath, _filePath & "\" & scanNode.Text) Then
                Try
                    imgStream = _sp.getStream(_filePath & "\" & scanNode.Text)
                    ' imgStream is left open because GDI+ reads lazily from the source stream for
                    ' the lifetime of an Image built with FromStream. Closing it here would break
                    ' later drawing.
                    resultImage = Image.FromStream(imgStream)
                Catch ex As Exception
                    imgDataNode.ErrFileCollection.Add(_filePath & "\" & scanNode.Text)
                    Return Nothing
                Finally

                End Try
                Return resultImage
            Else
                Return Nothing
            End If
        Else
            Dim imgNode As ImageDataNode = TryCast(imgDataNode, ImageDataNode)

            ' Cleared before drawing so that placeholders registered below describe only the page
            ' being rendered now, not one left from an earlier call.
            imgNode.貼式物件集合.Clear()
            Dim result As Bitmap = Nothing

            Dim g_intermediate As System.Drawing.Graphics = Nothing

            ' Finds the element that owns this node by matching its 文件夾識別碼 attribute to fid. The
            ' element name then decides which descendants count as pages.
            Dim docNode As XmlNode = _xmlDocument.SelectSingleNode("//*[@文件夾識別碼=""" & imgNode.fid & """]")

            Dim pageList As System.Xml.XmlNodeList = Nothing
            Select Case docNode.Name
                Case "簽核文稿"
                    pageList = docNode.SelectNodes("頁面清單/頁面")
                Case "附件參照"
                    pageList = docNode.SelectNodes(".//頁面")
                Case "來文內容"
                    pageList = docNode.SelectNodes(".//頁面")
                Case "文稿"
                    pageList = docNode.SelectNodes(".//頁面")
                Case "附件"
                    ' For 附件, 電子檔格式附件 elements also count as pages. They are found but get no
                    ' overlays later, because the overlay step requires the element to be named
                    ' 頁面.
                    pageList = docNode.SelectNodes(".//頁面 | .//電子檔格式附件")
            End Select

            ' Each file layout uses its own page bound. A multi-page file uses
            ' oneFileMutiPageCount, a one-page-per-file PDF uses pageCount, and anything else uses
            ' the number of page elements.
            If imgDataNode.isOneFileOnePage = False Then
                If pageNumber > imgDataNode.oneFileMutiPageCount Then
                    Return Nothing
                End If
            Else
                If DirectCast(imgDataNode, ImageDataNode).getFileExtension = ".PDF" Then
                    If pageNumber > imgDataNode.pageCount Then
                        Return Nothing
                    End If
                Else
                    If pageNumber > pageList.Count Then
                        Return Nothing
                    End If
                End If


            End If

            Dim pageIndex As Integer = pageNumber - 1

            ' A PDF can span many pages while having a single 頁面 element. When pageNumber exceeds
            ' the element count, the first element is used to locate the file. For example, page 3
            ' of a 5-page PDF with one element gives pageIndex 0, but the PDF is still rendered at
            ' pageNumber - 1 = 2.
            If DirectCast(imgDataNode, ImageDataNode).getFileExtension = ".PDF" Then
                If pageNumber > pageList.Count Then
                    pageIndex = 0
                End If
            End If

            ' A multi-page TIF is described by one page element, so the file is always looked up
            ' from index 0. The actual frame is picked later from pageNumber.
            If imgDataNode.isOneFileOnePage = False Then
                pageIndex = 0
            End If

            Dim filePathTmp As String = filePath & "\"
            Dim elePageFile As XmlNode = Nothing

            Try
                ' The leading "//" makes the XPath search the whole document, not just the sign
                ' node. If any 電子檔案資訊 carries 原始檔序號, the page's 影像檔序號 is matched against 原始檔序號;
                ' otherwise it is matched against 序號. A missing attribute raises, the error is
                ' swallowed, and elePageFile stays Nothing.
                If imgNode.signNode.xmlNode.SelectSingleNode("//電子檔案資訊[@原始檔序號]") IsNot Nothing Then
                    elePageFile = imgNode.signNode.xmlNode.SelectSingleNode("//電子檔案資訊[@原始檔序號=""" & pageList(pageIndex).Attributes.ItemOf("影像檔序號").Value & """]")
                Else
                    elePageFile = imgNode.signNode.xmlNode.SelectSingleNode("//電子檔案資訊[@序號=""" & pageList(pageIndex).Attributes.ItemOf("影像檔序號").Value & """]")
                End If

            Catch exx As Exception

            End Try

            If elePageFile IsNot Nothing Then
                filePathTmp = filePathTmp & elePageFile.SelectSingleNode("檔案名稱").InnerText
            Else
                ' This is the fallback when the first lookup found nothing. It matches the page's
                ' own 原始檔序號 attribute instead. If that entry is also missing, the chained
                ' SelectSingleNode throws out of makeImage.
                Dim 原始檔序號xxx As String = pageList(pageIndex).Attributes.ItemOf("原始檔序號").Value

                filePathTmp = filePathTmp & imgNode.signNode.xmlNode.SelectSingleNode("//電子檔案資訊[@原始檔序號=""" & pageList(pageIndex).Attributes.ItemOf("原始檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText
            End If

            ' The resolved file name comes from XML content, so it is checked against the document
            ' folder before any file access.
            If Not isUnderFolder(filePath, filePathTmp) Then
                imgDataNode.ErrFileCollection.Add(filePathTmp)
                Return Nothing
            End If

            Dim fio As New FileInfo(filePathTmp)

            If imgDataNode.isOneFileOnePage = False Then
                ' Frames are only extracted from TIF files, so any other extension in multi-page
                ' mode is rejected with a message box.
                If Not fio.Extension.ToLower.Equals(".tif") Then
                    MsgBox("只支援一檔多頁的tif圖檔")
                    Return Nothing
                End If
            End If

            ' _imageLimitList holds bare upper-case extensions. For example, ".tif" becomes "TIF"
            ' before the lookup.
            If Not _imageLimitList.Contains(fio.Extension.Replace(".", "").ToUpper) Then
                MsgBox("附件不是附錄8格式、暫時無法開啟")
                Return Nothing
            End If

            Dim img As Bitmap

            Try

                ' The extension picks the loader. A PDF page is rasterised with a 0-based index,
                ' WDL is opened externally and yields no image, a multi-page file has its frame
                ' pulled out, and other files are read through _sp.
                If filePathTmp.ToUpper.EndsWith("PDF") Then
                    img = getPDFBitmap(filePathTmp, pageNumber - 1)
                Else
                    If filePathTmp.ToUpper.EndsWith("WDL") Then
                        openExtFile(filePathTmp)
                        Return Nothing
                    Else
                        If imgDataNode.isOneFileOnePage = False Then

                            Dim i As Image
                            i = Image.FromFile(filePathTmp)

                            img = TryCast(GetSpecificPage(i, pageNumber - 1), Bitmap)
                        Else
                            Dim imgStream As Stream
                            imgStream = _sp.getStream(filePathTmp)
                            img = TryCast(Image.FromStream(imgStream), Bitmap)

                        End If
                    End If
                End If



            Catch ex As Exception
                imgDataNode.ErrFileCollection.Add(filePathTmp)
                Return Nothing
            End Try

            ' A reported resolution of 0 would propagate into the canvas and watermark below, so
            ' it is replaced with 96 dpi first.
            If img.HorizontalResolution = 0 Then img.SetResolution(96, 96)
            ' The page is copied onto a fresh 32-bit ARGB canvas at the same resolution. This
            ' keeps the source's pixel format from limiting overlay drawing, lets the source be
            ' disposed, and makes DrawImage at 0,0 map pixel to pixel.
            result = New Bitmap(img.Width, img.Height, Imaging.PixelFormat.Format32bppArgb)
            result.SetResolution(img.HorizontalResolution, img.VerticalResolution)

            ' The shared watermark image is kept at the page's resolution so it scales the same
            ' way as the page when drawn.
            imageUtil.waterMarkImage.SetResolution(img.HorizontalResolution, img.VerticalResolution)

            g_intermediate = Graphics.FromImage(result)

            Dim _transMatrix As New Imaging.ColorMatrix()
            _transMatrix.Matrix33 = 0.1F
            Dim _imageAtt As New Imaging.ImageAttributes()
            _imageAtt.SetColorMatrix(_transMatrix)

            g_intermediate.DrawImage(img, 0, 0)
            img.Dispose()

            ' Overlays are drawn only for real 頁面 elements and only when pageNumber lies within
            ' the element list. PDF pages beyond the first element therefore get no annotations.
            If pageList(pageIndex).Name = "頁面" And pageNumber <= pageList.Count Then

                ' Sign points are walked in list order, and the loop stops after the one equal to
                ' imgNode.signNode. Annotations from that point and all earlier points are drawn,
                ' while later ones are left off.
                For i As Integer = 0 To _簽核點定義清單.Count - 1
                    Dim currentSignNode As SignNode = _簽核點定義清單.Item(i)
                    Dim mysignNode As XmlNode = currentSignNode.xmlNode.SelectSingleNode("Object | object")

                    ' Selects the sign objects that belong to this page by matching 物件識別碼 with the
                    ' page element's 文件夾識別碼.
                    Dim xp As String = ".//簽核物件[@物件識別碼=""" & pageList(pageIndex).Attributes.ItemOf("文件夾識別碼").Value & """]"


                    Dim signEleList As XmlNodeList = mysignNode.SelectNodes(xp)

                    For j As Integer = 0 To signEleList.Count - 1

                        Try
                            ' Only objects marked "Y" are drawn. If the attribute is absent, the
                            ' exception is swallowed and the object is drawn anyway.
                            If Not signEleList.Item(j).Attributes.ItemOf("頁面顯示").Value.Equals("Y") Then
                                Continue For
                            End If
                        Catch ex As Exception

                        End Try


                        Dim objType As String = ""
                        Try
                            objType = signEleList.Item(j).SelectSingleNode(".//物件類型").InnerText
                        Catch ex As Exception

                        End Try

                        ' An unknown or missing 物件類型 leaves objType as "" and matches no case, so
                        ' the object is skipped.
                        Select Case objType
                            Case "文字意見"
                                Dim fontName As String = ""
                                Dim objText As String = ""
                                Dim textStyle As String = ""
                                Dim fSytle As String = ""
                                Dim xM As Single = 0.0F
                                Dim yM As Single = 0.0F
                                Dim red As Integer = 0
                                Dim green As Integer = 0
                                Dim blue As Integer = 0

                                ' Each text field is parsed in its own Try, so a missing or
                                ' malformed value keeps its default: size 12, position 0,0, black,
                                ' empty font name.
                                Dim size As Integer = 12
                                Try
                                    fontName = signEleList.Item(j).SelectSingleNode(".//字型/名稱").InnerText
                                Catch ex As Exception

                                End Try
                                Try
                                    xM = Single.Parse(signEleList.Item(j).SelectSingleNode(".//位置/@X").Value)
                                Catch ex As Exception

                                End Try
                                Try
                                    yM = Single.Parse(signEleList.Item(j).SelectSingleNode(".//位置/@Y").Value)
                                Catch ex As Exception

                                End Try

                                Try
                                    objText = signEleList.Item(j).SelectSingleNode(".//文字內容").InnerText
                                Catch ex As Exception

                                End Try

                                Try
                                    textStyle = signEleList.Item(j).SelectSingleNode(".//文字走向").InnerText
                                Catch ex As Exception

                                End Try

                                Try
                                    red = Integer.Parse(signEleList.Item(j).SelectSingleNode(".//字型/顏色/@紅").Value)
                                Catch ex As Exception

                                End Try

                                Try
                                    green = Integer.Parse(signEleList.Item(j).SelectSingleNode(".//字型/顏色/@綠").Value)
                                Catch ex As Exception

                                End Try

                                Try
                                    blue = Integer.Parse(signEleList.Item(j).SelectSingleNode(".//字型/顏色/@藍").Value)
                                Catch ex As Exception

                                End Try

                                Try
                                    size = Integer.Parse(signEleList.Item(j).SelectSingleNode(".//字型/大小").InnerText)
                                Catch ex As Exception

                                End Try

                                Try
                                    fSytle = signEleList.Item(j).SelectSingleNode(".//字型/樣式").InnerText
                                Catch ex As Exception

                                End Try

                                Dim clr As Color
                                Try
                                    ' Color.FromArgb throws for components outside 0–255. For
                                    ' example, 紅=300 makes the whole color fall back to black.
                                    clr = Color.FromArgb(red, green, blue)
                                Catch ex As Exception
                                    clr = Color.Black
                                End Try

                                Dim bru As New System.Drawing.SolidBrush(clr)

                                Dim myFontStyle As FontStyle = FontStyle.Regular

                                Dim strFmt As StringFormat = Nothing

                                ' 直書 switches to vertical layout. Any other value draws
                                ' horizontally with the default format.
                                If textStyle.Equals("直書") Then
                                    strFmt = New StringFormat()

                                    strFmt.FormatFlags = StringFormatFlags.DirectionVertical
                                End If

                                Select Case fSytle
                                    Case "粗體"


                                        myFontStyle = FontStyle.Bold


                                    Case "斜體"

                                        myFontStyle = FontStyle.Italic

                                    Case "粗斜體"

                                        myFontStyle = FontStyle.Bold Or FontStyle.Italic


                                End Select

                                Dim fnt As Font
                                Try
                                    fnt = New Font(fontName, size, myFontStyle)
                                Catch ex As Exception
                                    ' An unknown font name or a non-positive size makes Font's
                                    ' constructor throw. The text is then drawn in 標楷體 at 12pt
                                    ' regular.
                                    fnt = New Font("標楷體", 12, FontStyle.Regular)

                                End Try

                                If strFmt IsNot Nothing Then
                                    g_intermediate.DrawString(objText, fnt, bru, xM, yM, strFmt)
                                Else
                                    g_intermediate.DrawString(objText, fnt, bru, xM, yM)

                                End If
                                fnt.Dispose()
                                bru.Dispose()
                                If strFmt IsNot Nothing Then strFmt.Dispose()

                            Case "貼式文字意見"

                                ' Unlike 文字意見, these parses are not guarded here, so a missing
                                ' position or text throws out of makeImage.
                                Dim txt貼式韓文 As String = signEleList.Item(j).SelectSingleNode(".//文字內容").InnerText


                                Dim xxM As Integer = Integer.Parse(signEleList.Item(j).SelectSingleNode(".//位置/@X").Value)
                                Dim yyM As Integer = Integer.Parse(signEleList.Item(j).SelectSingleNode(".//位置/@Y").Value)


                                ' Only a fixed marker image is drawn on the page. The text itself
                                ' is stored with its position in 貼式物件集合 so the caller can show it
                                ' on demand.
                                g_intermediate.DrawImage(imageUtil.refImage, xxM, yyM, imageUtil.imgWidth, imageUtil.imgHeight)

                                imgNode.貼式物件集合.Add(New 貼式文字(xxM, yyM, txt貼式韓文, Util.getTrackInformation(signEleList.Item(j))))

                            Case "章戳", "數位墨水", "圖檔"
                                Dim 顯示時間 As Boolean = False

                                Dim 時間文件 As String = ""
                                ' Without a 檔案序號 there is no file to draw, so the object is
                                ' silently skipped.
                                Dim 檔案序號e As XmlNode = signEleList.Item(j).SelectSingleNode(".//檔案序號")

                                If 檔案序號e IsNot Nothing Then

                                    Dim img2 As Bitmap = Nothing

                                    Dim 實體檔案 As String = ""

                                    ' The existence test searches the whole document with "//",
                                    ' but the lookup itself is relative to mysignNode with ".//".
                                    ' The same 原始檔序號-versus-序號 rule as the page file lookup
                                    ' applies.
                                    If mysignNode.SelectSingleNode("//電子檔案資訊[@原始檔序號]") IsNot Nothing Then
                                        實體檔案 = filePath & "\" & mysignNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" & 檔案序號e.InnerText & """]/檔案名稱").InnerText
                                    Else
                                        實體檔案 = filePath & "\" & mysignNode.SelectSingleNode(".//電子檔案資訊[@序號=""" & 檔案序號e.InnerText & """]/檔案名稱").InnerText
                                    End If


                                    ' Missing files and files resolving outside the document
                                    ' folder are skipped rather than logged.
                                    If Not File.Exists(實體檔案) OrElse Not isUnderFolder(filePath, 實體檔案) Then Continue For

                                    ' ISF ink data is rebuilt stroke by stroke. The ink is first
                                    ' saved as GIF only to learn its pixel size, then each stroke
                                    ' is rendered by imageUtil.procInkStroke onto a transparent
                                    ' ARGB canvas of that size.
                                    If Path.GetExtension(實體檔案).ToUpper.Equals(".ISF") Then

                                        Dim inkStream As Stream = _sp.getStream(實體檔案)

                                        If inkStream Is Nothing Then
                                            imgDataNode.ErrFileCollection.Add(實體檔案)
                                            Continue For
                                        End If

                                        Dim inkObj As Ink
                                        inkObj = New Ink()

                                        ' The buffer is sized from the stream length, so the whole
                                        ' ink file is read in one call before Ink.Load parses it.
                                        Dim im As Byte() = New Byte(inkStream.Length - 1) {}
                                        inkStream.Read(im, 0, inkStream.Length)
                                        inkObj.Load(im)

                                        inkStream.Close()

                                        Dim ms As New System.IO.MemoryStream
                                        Dim inkBytes As Byte() = inkObj.Save(PersistenceFormat.Gif)
                                        ms.Write(inkBytes, 0, inkBytes.Length)
                                        ms.Position = 0

                                        Dim inkImg As Bitmap = TryCast(Image.FromStream(ms), Bitmap)
                                        ms.Close()
                                        ms.Dispose()

                                        img2 = New Bitmap(inkImg.Width, inkImg.Height, Imaging.PixelFormat.Format32bppArgb)
                                        inkImg.Dispose()


                                        Dim g As Graphics = Graphics.FromImage(img2)

                                        For x As Integer = 0 To inkObj.Strokes.Count - 1
                                            Dim bp As System.Drawing.Bitmap = imageUtil.procInkStroke(inkObj.Clone, x, img2.Width, img2.Height)
                                            g.DrawImage(bp, 0, 0)
                                            bp.Dispose()
                                        Next

                                        g.Dispose()



                                    ElseIf signEleList.Item(j).SelectSingleNode(".//物件類型").InnerText.Equals("章戳") Then
                                        ' Stamps may lack 顯示時間 or 產生時間. Substring(3, 8) either
                                        ' returns exactly 8 characters or throws, which leaves
                                        ' 時間文件 empty.
                                        Try
                                            顯示時間 = signEleList.Item(j).SelectSingleNode(".//章戳/@顯示時間").Value.Equals("Y")
                                            時間文件 = signEleList.Item(j).Attributes.ItemOf("產生時間").Value.Substring(3, 8)
                                        Catch ex As Exception
                                            '章戳可能沒有顯示時間屬性、這樣的話就是建物時所產生的章戳
                                        End Try
                                        ' This covers the case where 顯示時間 was set to true but
                                        ' reading 產生時間 then failed. The time text is not drawn
                                        ' when it is incomplete.
                                        If 時間文件.Length < 8 Then
                                            顯示時間 = False
                                        End If


                                        ' A missing stream is recorded as an error file while the
                                        ' remaining objects are still drawn.
                                        Dim 章戳Stream As Stream = _sp.getStream(實體檔案)

                                        If 章戳Stream Is Nothing Then

                                            imgDataNode.ErrFileCollection.Add(實體檔案)
                                            Continue For
                                        End If

                                        Dim 章戳Image As Bitmap
                                        章戳Image = TryCast(Image.FromStream(章戳Stream), Bitmap)
                                        ' The stamp is copied onto a 32-bit ARGB bitmap at the
                                        ' same resolution so that colour adjustment and
                                        ' transparency work whatever the source format is.
                                        img2 = New Bitmap(章戳Image.Width, 章戳Image.Height, Imaging.PixelFormat.Format32bppArgb)
                                        img2.SetResolution(章戳Image.HorizontalResolution, 章戳Image.VerticalResolution)

                                        Dim g As Graphics = Graphics.FromImage(img2)
                                        g.DrawImage(章戳Image, 0, 0)
                                        章戳Image.Dispose()
                                        g.Dispose()


                                        ' The matrix zeroes red's own factor and adds a full red
                                        ' offset in the translation row, so under GDI+ red becomes
                                        ' maximum while green, blue and alpha pass through. Black
                                        ' maps to pure red, and white stays white for
                                        ' MakeTransparent to clear.
                                        Dim myColorMatrix As New ColorMatrix
                                        myColorMatrix.Matrix00 = 0
                                        myColorMatrix.Matrix33 = 1
                                        myColorMatrix.Matrix40 = 1
                                        myColorMatrix.Matrix44 = 1
                                        imageUtil.draw_adjusted_image(img2, myColorMatrix)
                                        img2.MakeTransparent(Color.White)

                                    Else
                                        ' This branch covers 圖檔, and 數位墨水 stored in a non-ISF
                                        ' file. The image is drawn as is, with white made
                                        ' transparent.
                                        Dim picStream As Stream = _sp.getStream(實體檔案)

                                        If picStream Is Nothing Then
                                            imgDataNode.ErrFileCollection.Add(實體檔案)
                                            Continue For
                                        End If

                                        img2 = TryCast(Image.FromStream(picStream), Bitmap)
                                        img2.MakeTransparent(Color.White)

                                    End If

                                    Dim x1 As Integer = 0
                                    Dim y1 As Integer = 0
                                    ' The 區域 edges 左, 上, 右, 下 are turned into x, y, width and
                                    ' height, with a 100×100 box at 0,0 as the default. For
                                    ' example, 左=50 and 右=250 give x1=50 and w1=200. If 左 is
                                    ' missing, x1 stays 0 and the width equals 右.
                                    Dim w1 As Integer = 100
                                    Dim h1 As Integer = 100

                                    Try
                                        x1 = Integer.Parse(signEleList.Item(j).SelectSingleNode(".//區域/@左").Value)
                                    Catch ex As Exception

                                    End Try

                                    Try
                                        y1 = Integer.Parse(signEleList.Item(j).SelectSingleNode(".//區域/@上").Value)
                                    Catch ex As Exception

                                    End Try

                                    Try
                                        w1 = Integer.Parse(signEleList.Item(j).SelectSingleNode(".//區域/@右").Value) - x1
                                    Catch ex As Exception

                                    End Try

                                    Try
                                        h1 = Integer.Parse(signEleList.Item(j).SelectSingleNode(".//區域/@下").Value) - y1
                                    Catch ex As Exception

                                    End Try


                                    If img2 IsNot Nothing Then

                                        ' The overlay is scaled into the region box regardless of
                                        ' its own pixel size.
                                        g_intermediate.DrawImage(img2, x1, y1, w1, h1)

                                        If 顯示時間 Then
                                            Dim 字型 As New Font("新細明體", 10)
                                            Dim 筆刷 As Brush = New SolidBrush(Color.Black)

                                            ' The 8-character time text is split into two
                                            ' 4-character lines to the right of the box. The first
                                            ' sits at the top edge and the second at the vertical
                                            ' middle, using integer division of the height.
                                            g_intermediate.DrawString(時間文件.Substring(0, 4), 字型, 筆刷, x1 + w1, y1)
                                            g_intermediate.DrawString(時間文件.Substring(4, 4), 字型, 筆刷, x1 + w1, y1 + h1 \ 2)

                                        End If

                                        img2.Dispose()


                                    End If
                                End If
                            Case "貼式數位墨水", "貼式掃描意見"
                                Dim 檔案序號e As XmlNode = signEleList.Item(j).SelectSingleNode(".//檔案序號")
                                If 檔案序號e IsNot Nothing Then

                                    ' Unlike the stamp case, this lookup uses only 序號.
                                    Dim 實體檔案 As String = filePath & "\" & mysignNode.SelectSingleNode(".//電子檔案資訊[@序號=""" & 檔案序號e.InnerText & """]/檔案名稱").InnerText

                                    If Not File.Exists(實體檔案) OrElse Not isUnderFolder(filePath, 實體檔案) Then Continue For

                                    Dim m_x As Integer = 0
                                    Dim m_y As Integer = 0
                                    m_x = Integer.Parse(signEleList.Item(j).SelectSingleNode(".//位置/@X").Value)
                                    m_y = Integer.Parse(signEleList.Item(j).SelectSingleNode(".//位置/@Y").Value)
                                    ' A marker is drawn, and the file path, _sp and the tracking
                                    ' information are kept in a 貼式影像 so the real image can be
                                    ' opened from the placeholder later.
                                    g_intermediate.DrawImage(imageUtil.refImage, m_x, m_y, imageUtil.imgWidth, imageUtil.imgHeight)

                                    imgNode.貼式物件集合.Add(New 貼式影像(m_x, m_y, 實體檔案, _sp, Util.getTrackInformation(signEleList.Item(j))))


                                End If
                        End Select
                    Next

                    If currentSignNode.Equals(imgNode.signNode) Then
                        Exit For
                    End If
                Next

            End If



            g_intermediate.Dispose()

            ' Only the resolution metadata changes. The pixel dimensions stay those of the source
            ' page.
            result.SetResolution(301, 301)

            Return result
        End If

    End Function

    Private Function getPDFBitmap(ByVal fileName As String, ByVal page As Integer) As Bitmap
        ' Converts the 0-based page to the 1-based page expected by GetImagePageFromFileForPrint,
        ' passing 300 and an empty string as the remaining arguments.
        Return PDFView.ImageUtil.GetImagePageFromFileForPrint(fileName, page + 1, 300, "")
    End Function

    Private Function isUnderFolder(ByVal baseFolder As String, ByVal candidate As String) As Boolean
        Try
            ' The root always ends in a backslash, so a sibling folder sharing a prefix does not
            ' match. For example, "C:\doc" accepts "C:\doc\a.tif" but rejects "C:\doc2\a.tif".
            ' GetFullPath also resolves ".." segments before the comparison.
            Dim root As String = Path.GetFullPath(baseFolder & "\")
            If Not root.EndsWith("\") Then root &= "\"
            Dim full As String = Path.GetFullPath(candidate)
            Return full.StartsWith(root, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            ' Paths that GetFullPath cannot handle, such as ones with invalid characters, are
            ' treated as outside the folder.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stores value into target by reference and returns the same value, so an assignment can be
    ''' used inside an expression.
    ''' </summary>
    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function
    ''' <summary>
    ''' Only Win32Exception is handled. It produces a message box whose reason is "file missing"
    ''' when the path no longer exists, and "no associated application" otherwise. Other exceptions
    ''' propagate to the caller.
    ''' </summary>
    Private Sub openExtFile(ByVal filePath As String)

        Try
            OpenDocument(filePath)
        Catch ex As Win32Exception
            Dim str As String = "沒有關聯的應用程式"

            If Not File.Exists(filePath) Then
                str = "檔案不存在"
            End If

            MessageBox.Show("無法開啟檔案，最有可能的原因是" & str, "開啟檔案")

        End Try

    End Sub
End Class
