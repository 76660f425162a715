' Builds child nodes for scanned page groups and renders one page of a document as a bitmap with
' its stored annotation objects drawn on top. Both proccessTo overloads read every 檔案名稱 element
' under a group's XML node and create a scan-image node for .TIF/.TIFF names and a plain file node
' for anything else. makeImage resolves a page's file from the XML, checks it with isInsideFolder,
' and loads it as a PDF page, a TIFF frame via GetSpecificPage, or a single image. It then copies
' the page onto a fresh ARGB canvas and draws text, stamp, ink and pasted-object markers from each
' sign node up to the node's own. Files that fail to load or lie outside the base folder are
' recorded in the node's ErrFileCollection, which makeImage clears at the start of every call.
Partial Public Class XMLFile
    ''' <summary>
    ''' Base folder that XML file names are appended to with "\"; the scan-image branch of makeImage
    ''' checks paths against it with isInsideFolder.
    ''' </summary>
    Private _filePath As String
    ''' <summary>
    ''' Accepted extensions, compared upper-case and without the dot: "a.Tif" is looked up as "TIF".
    ''' makeImage calls Contains on it, so it must be set before any non-scan page is rendered.
    ''' </summary>
    Private _imageLimitList As List(Of String)

    ''' <summary>
    ''' Clears the children first so repeated calls rebuild the list instead of appending to it.
    ''' ".//" finds 檔案名稱 at any depth in document order, so the child order follows the XML.
    ''' </summary>
    Public Sub proccessTo(ByVal spgtn As ScanPageGroupTreeNode)
        spgtn.Nodes.Clear()
        Dim nodeList As System.Xml.XmlNodeList = spgtn.scanPageGroupNode.xmlNode.SelectNodes(".//檔案名稱")
        For count As Integer = 0 To nodeList.Count - 1

            ' This placeholder is kept only when reading InnerText throws.
            Dim fileName As String = "檔名遺失"
            Try
                fileName = nodeList(count).InnerText
            Catch
            End Try
            ' FileInfo is used only for its extension here; the file does not have to exist.
            Dim fileInfo As New System.IO.FileInfo(fileName)
            ' "scan.tiff" gives ".TIFF" and becomes a ScanImageTreeNode; "memo.pdf" becomes a
            ' FileTreeNode.
            If fileInfo.Extension.ToUpper() = ".TIF" Or fileInfo.Extension.ToUpper() = ".TIFF" Then
                Dim stn As New ScanImageTreeNode(fileName, Me)
                spgtn.Nodes.Add(stn)
            Else
                ' The display text is the bare name, and the full path is that name under
                ' _filePath.
                Dim ftn As New FileTreeNode(fileName, _filePath + "\" + fileName)
                spgtn.Nodes.Add(ftn)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Mirrors the tree-node overload for data nodes, with the same ordering and extension rule; it
    ''' clears DataNodes first so the list is rebuilt on each call.
    ''' </summary>
    Public Sub proccessTo(ByVal spgdn As ScanPageGroupDataNode)
        spgdn.DataNodes.Clear()
        Dim nodeList As System.Xml.XmlNodeList = spgdn.scanPageGroupNode.xmlNode.SelectNodes(".//檔案名稱")
        For count As Integer = 0 To nodeList.Count - 1
            Dim fileName As String = "檔名遺失"
            Try
                fileName = nodeList(count).InnerText
            Catch

            End Try
            ' Only the extension matters, so a TIF/TIFF test in any letter case picks the
            ' scan-image data node.
            Dim fileInfo As New System.IO.FileInfo(fileName)
            If fileInfo.Extension.ToUpper() = ".TIF" Or fileInfo.Extension.ToUpper() = ".TIFF" Then
                Dim sdn As New ScanImageDataNode(fileName, Me)
                spgdn.DataNodes.Add(sdn)
            Else
                ' Unlike FileTreeNode, the data node also receives this XMLFile instance.
                Dim fdn As New FileDataNode(fileName, Me._filePath + "\" + fileName, Me)
                spgdn.DataNodes.Add(fdn)
            End If
        Next
    End Sub

    ''' <summary>
    ''' pageNumber is zero-based. Selecting the frame changes the active frame of the passed image
    ''' as a side effect. The frame is written to a memory stream as BMP and reloaded, so the result
    ''' is a separate single-frame image.
    ''' </summary>
    Public Function GetSpecificPage(ByVal image As Image, ByVal pageNumber As Integer) As Image

        Dim fs As IO.MemoryStream = Nothing
        Dim resultImage As Image = Nothing

        Try
            fs = New IO.MemoryStream()

            ' The first frame dimension is the one the page index is applied to; for a multi-page
            ' TIFF this walks its pages.
            Dim objGuid As System.Guid = image.FrameDimensionsList(0)
            Dim objDimension As System.Drawing.Imaging.FrameDimension = New System.Drawing.Imaging.FrameDimension(objGuid)
            ' An index past the last frame throws here and is rethrown by the Catch, so callers
            ' see the failure.
            image.SelectActiveFrame(objDimension, pageNumber)
            image.Save(fs, System.Drawing.Imaging.ImageFormat.Bmp)

            ' The stream is left open on success because an image loaded with Image.FromStream
            ' needs its stream for its whole lifetime.
            resultImage = Image.FromStream(fs)
            ' Mono's BMP round trip loses the resolution, which makeImage copies; the page keeps the source's,
            ' or 96 dpi (as GDI+ reports for an image without resolution) where Mono reads 0.
            If image.HorizontalResolution = 0 Then DirectCast(image, Bitmap).SetResolution(96, 96)
            DirectCast(resultImage, Bitmap).SetResolution(image.HorizontalResolution, image.VerticalResolution)

            Return resultImage
        Catch ex As Exception
            ' Cleanup runs only on failure, before the exception is rethrown unchanged.
            fs.Close()
            If resultImage IsNot Nothing Then resultImage.Dispose()
            Throw
        End Try

    End Function
    ''' <summary>
    ''' pageNumber is one-based. Every failure path returns Nothing, and file problems are reported
    ''' through ErrFileCollection rather than as exceptions, except where a parse below is not
    ''' wrapped in Try.
    ''' </summary>
    Public Function makeImage(ByVal imgTreeNode As BaseImageTreeNode, ByVal pageNumber As Integer) As Image
        imgTreeNode.ErrFileCollection.Clear()
        ' The comparison is an exact type match, so a subclass of ScanImageTreeNode takes the
        ' ImageTreeNode branch.
        If (imgTreeNode.GetType.Equals(GetType(ScanImageTreeNode))) Then
            Dim sitn As ScanImageTreeNode = TryCast(imgTreeNode, ScanImageTreeNode)
            ' The folder check runs first; AndAlso skips the existence test for a path outside
            ' _filePath.
            If isInsideFolder(_filePath, _filePath + "\" + sitn.Text) AndAlso IO.File.Exists(_filePath + "\" + sitn.Text) = True Then
                Dim tifImg As Image = Nothing
                Dim outImg As Image = Nothing
                Dim strm As IO.Stream = Nothing
                Try
                    ' The stream comes from _sp.getStream, not from a direct file open.
                    strm = _sp.getStream(_filePath + "\" + sitn.Text)
                    tifImg = Image.FromStream(strm)
                    ' Converts the one-based page to GetSpecificPage's zero-based frame index:
                    ' page 1 reads frame 0.
                    outImg = TryCast(GetSpecificPage(tifImg, pageNumber - 1), System.Drawing.Bitmap)
                Catch ex As Exception
                    ' Any load or frame error records the file and ends the call with Nothing.
                    imgTreeNode.ErrFileCollection.Add(_filePath + "\" + sitn.Text)
                    Return Nothing
                Finally

                End Try
                Return outImg
            Else
                Return Nothing
            End If

        Else
            ' Every non-scan node is treated as an ImageTreeNode from here on.
            Dim itn As ImageTreeNode = TryCast(imgTreeNode, ImageTreeNode)
            ' Cleared because the drawing loop below repopulates it with the pasted objects on
            ' this page.
            itn.貼式物件集合.Clear()
            Dim pageImage As Bitmap = Nothing
            Dim outImage As Bitmap = Nothing
            Dim g As Graphics = Nothing
            ' Looks up the folder element anywhere in the document by its 文件夾識別碼 attribute; the
            ' element's name then decides how pages are collected.
            Dim foldXMLNode As System.Xml.XmlNode = _xmlDocument.SelectSingleNode("//*[@文件夾識別碼=""" + itn.fid + """]")
            Dim fold名稱 As String = foldXMLNode.Name

            Dim 頁面集合 As System.Xml.XmlNodeList = Nothing

            ' 簽核文稿 takes only direct 頁面清單/頁面 children, while the other names search at any depth.
            Select Case fold名稱
                Case "簽核文稿"
                    頁面集合 = foldXMLNode.SelectNodes("頁面清單/頁面")
                Case "附件參照"
                    頁面集合 = foldXMLNode.SelectNodes(".//頁面")
                Case "來文內容"
                    頁面集合 = foldXMLNode.SelectNodes(".//頁面")
                Case "文稿"
                    頁面集合 = foldXMLNode.SelectNodes(".//頁面")
                ' Only 附件 also collects 電子檔格式附件 elements, which later skip the annotation drawing.
                Case "附件"
                    頁面集合 = foldXMLNode.SelectNodes(".//頁面 | .//電子檔格式附件")
            End Select

            ' The page bound depends on the file kind. A multi-page file uses
            ' oneFileMutiPageCount, a PDF uses pageCount, and anything else uses the number of
            ' page elements.
            If imgTreeNode.isOneFileOnePage = False Then
                If pageNumber > imgTreeNode.oneFileMutiPageCount Then
                    Return Nothing
                End If
            Else
                If CType(imgTreeNode, ImageTreeNode).getFileExtension = ".PDF" Then
                    If pageNumber > imgTreeNode.pageCount Then
                        Return Nothing
                    End If
                Else
                    ' With 3 page elements, pageNumber 4 returns Nothing.
                    If pageNumber > 頁面集合.Count Then
                        Return Nothing
                    End If
                End If

            End If

            ' Zero-based index into 頁面集合 of the element that describes this page.
            Dim idx As Integer = pageNumber - 1

            ' A PDF can have more pages than page elements. With 2 elements, PDF page 5 falls back
            ' to element 0, while page 2 keeps idx 1.
            If CType(imgTreeNode, ImageTreeNode).getFileExtension = ".PDF" Then idx = If(pageNumber > 頁面集合.Count, 0, idx)
            ' Every page of a multi-page file is described by the first element.
            If imgTreeNode.isOneFileOnePage = False Then idx = 0
            ' The path is built on the filePath property, which is separate from the _filePath
            ' field used in the scan branch.
            Dim absImageFilePath As String = filePath + "\"

            Dim dataXmlNode As System.Xml.XmlNode = Nothing
            Try
                ' The "//" search covers the whole document, so if any 電子檔案資訊 has 原始檔序號, the
                ' page's 影像檔序號 is matched against 原始檔序號, otherwise against 序號. A missing attribute
                ' throws, is swallowed, and leaves dataXmlNode Nothing.
                If Not itn.signNode.xmlNode.SelectSingleNode("//電子檔案資訊[@原始檔序號]") Is Nothing Then
                    dataXmlNode = itn.signNode.xmlNode.SelectSingleNode("//電子檔案資訊[@原始檔序號=""" + 頁面集合(idx).Attributes("影像檔序號").Value + """]")
                Else
                    dataXmlNode = itn.signNode.xmlNode.SelectSingleNode("//電子檔案資訊[@序號=""" + 頁面集合(idx).Attributes("影像檔序號").Value + """]")

                End If
            Catch ex As Exception

            End Try


            ' The matched element's 檔案名稱 child gives the file name relative to the base folder.
            If dataXmlNode IsNot Nothing Then
                absImageFilePath += dataXmlNode.SelectSingleNode("檔案名稱").InnerText
            Else

                ' Fallback: the page element's own 原始檔序號 is matched instead of its 影像檔序號.
                Dim sitestr As String = 頁面集合(idx).Attributes("原始檔序號").Value
                absImageFilePath += itn.signNode.xmlNode.SelectSingleNode("//電子檔案資訊[@原始檔序號=""" + 頁面集合(idx).Attributes("原始檔序號").Value + """]").SelectSingleNode("檔案名稱").InnerText
            End If


            ' The resolved path must stay inside the base folder before anything is opened.
            If isInsideFolder(filePath, absImageFilePath) = False Then
                imgTreeNode.ErrFileCollection.Add(absImageFilePath)
                Return Nothing
            End If

            Dim tmp As New System.IO.FileInfo(absImageFilePath)
            If imgTreeNode.isOneFileOnePage = False Then
                ' Only the lower-cased ".tif" passes for multi-page files, so ".tiff" is rejected
                ' here.
                If tmp.Extension.ToLower().Equals(".tif") = False Then
                    MsgBox("只支援一檔多頁的tif圖檔")
                    Return Nothing
                End If
            End If


            ' "report.pdf" is looked up as "PDF"; a missing entry shows a message box and returns
            ' Nothing.
            If _imageLimitList.Contains(tmp.Extension.Replace(".", "").ToUpper) = False Then
                MsgBox("附件不是附錄8格式、暫時無法開啟")
                Return Nothing

            End If

            Try

                ' getPDFBitmap receives the zero-based page, matching the conversion used for TIFF
                ' frames.
                If absImageFilePath.ToUpper.EndsWith("PDF") Then
                    pageImage = getPDFBitmap(absImageFilePath, pageNumber - 1)
                Else
                    ' WDL files are not rendered; openExtFile receives the path and the method
                    ' returns Nothing.
                    If absImageFilePath.ToUpper.EndsWith("WDL") Then
                        openExtFile(absImageFilePath)
                        Return Nothing
                    Else
                        If imgTreeNode.isOneFileOnePage = False Then
                            ' Backslashes are turned into the platform separator before the file
                            ' is opened by name.
                            Dim srcImg As Image = Image.FromFile(absImageFilePath.Replace("\"c, IO.Path.DirectorySeparatorChar))
                            pageImage = TryCast(GetSpecificPage(srcImg, pageNumber - 1), System.Drawing.Bitmap)
                        Else
                            ' In a one-file-one-page document the whole file is a single page, so
                            ' no frame selection is needed.
                            Dim strm As IO.Stream = _sp.getStream(absImageFilePath)
                            pageImage = TryCast(Image.FromStream(strm), System.Drawing.Bitmap)
                        End If
                    End If
                End If
            Catch ex As Exception
                imgTreeNode.ErrFileCollection.Add(absImageFilePath)
                Return Nothing
            End Try

            ' A zero resolution is replaced with 96 dpi so the resolution copied below is usable.
            If pageImage.HorizontalResolution = 0 Then pageImage.SetResolution(96, 96)
            ' The page is copied onto a new 32-bit ARGB canvas so annotations are drawn on a
            ' bitmap independent of the loaded file.
            outImage = New Bitmap(pageImage.Width, pageImage.Height, Imaging.PixelFormat.Format32bppArgb)
            outImage.SetResolution(pageImage.HorizontalResolution, pageImage.VerticalResolution)
            ' DrawImage at a point scales by the ratio of resolutions, so matching the canvas and
            ' watermark to the page keeps everything at pixel size.
            imageUtil.waterMarkImage.SetResolution(pageImage.HorizontalResolution, pageImage.VerticalResolution)
            g = Graphics.FromImage(outImage)


            Dim cmPic = New Imaging.ColorMatrix()
            cmPic.Matrix33 = 0.1F
            Dim iaPic = New Imaging.ImageAttributes()
            iaPic.SetColorMatrix(cmPic)

            ' The page fills the canvas at its original size because both share the same
            ' resolution.
            g.DrawImage(pageImage, 0, 0)
            pageImage.Dispose()

            ' Annotations are drawn only for a 頁面 element and only when pageNumber is within the
            ' element count, so PDF pages beyond that count get none.
            If 頁面集合(idx).Name = "頁面" And pageNumber <= 頁面集合.Count Then
                '繪製簽核區塊內容
                For count As Integer = 0 To _簽核點定義清單.Count - 1
                    ' Sign nodes are visited in list order; the check at the end of the loop stops
                    ' after the node's own sign node, so later sign nodes' objects never appear.
                    Dim currentSignNode As SignNode = _簽核點定義清單(count)
                    ' Accepts either letter case for the Object element.
                    Dim objXMLNode As System.Xml.XmlNode = currentSignNode.xmlNode.SelectSingleNode("Object | object")
                    ' Selects objects whose 物件識別碼 equals the page's 文件夾識別碼.
                    Dim objSQL As String = ".//簽核物件[@物件識別碼=""" + 頁面集合(idx).Attributes("文件夾識別碼").Value + """]"
                    Dim objNodeList As System.Xml.XmlNodeList = objXMLNode.SelectNodes(objSQL)
                    For count2 As Integer = 0 To objNodeList.Count - 1

                        Try
                            ' Only "Y" draws the object. If the attribute is missing, the
                            ' exception is swallowed and the object is still drawn.
                            If objNodeList(count2).Attributes("頁面顯示").Value.Equals("Y") Then

                            Else
                                Continue For
                            End If
                        Catch
                        End Try

                        Dim 物件類型 As String = ""
                        ' A missing type leaves an empty string, which matches no case, so the
                        ' object is skipped.
                        Try
                            物件類型 = objNodeList(count2).SelectSingleNode(".//物件類型").InnerText
                        Catch
                        End Try
                        Select Case 物件類型
                            ' Each field is read in its own Try, so one bad value keeps only that
                            ' field's default: position 0,0, black, size 12, regular style.
                            Case "文字意見"
                                Dim 字型的字型名稱 As String = ""
                                Dim 文字內容 As String = ""
                                Dim 文字走向 As String = ""
                                Dim 樣式 As String = ""
                                Dim X As Single = 0.0
                                Dim Y As Single = 0.0
                                Dim 顏色的紅 As Integer = 0
                                Dim 顏色的綠 As Integer = 0
                                Dim 顏色的藍 As Integer = 0
                                Dim 大小 As Integer = 12
                                Try
                                    字型的字型名稱 = objNodeList(count2).SelectSingleNode(".//字型/名稱").InnerText
                                Catch
                                End Try
                                Try
                                    X = Single.Parse(objNodeList(count2).SelectSingleNode(".//位置/@X").Value)
                                Catch
                                End Try
                                Try
                                    Y = Single.Parse(objNodeList(count2).SelectSingleNode(".//位置/@Y").Value)
                                Catch
                                End Try
                                Try
                                    文字內容 = objNodeList(count2).SelectSingleNode(".//文字內容").InnerText
                                Catch
                                End Try
                                Try
                                    文字走向 = objNodeList(count2).SelectSingleNode(".//文字走向").InnerText
                                Catch
                                End Try
                                Try
                                    顏色的紅 = Integer.Parse(objNodeList(count2).SelectSingleNode(".//字型/顏色/@紅").Value)
                                Catch
                                End Try
                                Try
                                    顏色的綠 = Integer.Parse(objNodeList(count2).SelectSingleNode(".//字型/顏色/@綠").Value)
                                Catch
                                End Try
                                Try
                                    顏色的藍 = Integer.Parse(objNodeList(count2).SelectSingleNode(".//字型/顏色/@藍").Value)
                                Catch
                                End Try
                                Try
                                    大小 = Integer.Parse(objNodeList(count2).SelectSingleNode(".//字型/大小").InnerText)
                                Catch
                                End Try
                                Try
                                    樣式 = objNodeList(count2).SelectSingleNode(".//字型/樣式").InnerText
                                Catch
                                End Try
                                Dim _color As Color
                                Try
                                    ' FromArgb throws for a component above 255, for example red
                                    ' 300, and the text is drawn in black instead.
                                    _color = Color.FromArgb(顏色的紅, 顏色的綠, 顏色的藍)
                                Catch
                                    _color = Color.Black
                                End Try
                                Dim sb As New SolidBrush(_color)
                                Dim StrFormat As StringFormat = Nothing
                                Dim _font As Font

                                Dim style As FontStyle = FontStyle.Regular
                                ' 直書 switches to vertical text layout; any other value draws
                                ' horizontally.
                                If 文字走向.Equals("直書") Then
                                    StrFormat = New StringFormat()
                                    StrFormat.FormatFlags = System.Drawing.StringFormatFlags.DirectionVertical
                                End If
                                ' Unknown style strings stay Regular.
                                Select Case 樣式
                                    Case "粗體"
                                        style = FontStyle.Bold
                                    Case "斜體"
                                        style = FontStyle.Italic
                                    Case "粗斜體"
                                        style = FontStyle.Bold Or FontStyle.Italic
                                    Case Else

                                End Select

                                Try
                                    ' An unknown font name or invalid size falls back to the fixed
                                    ' font at size 12.
                                    _font = New Font(字型的字型名稱, 大小, style)
                                Catch
                                    _font = New Font("標楷體", 12, FontStyle.Regular)
                                End Try
                                If StrFormat IsNot Nothing Then
                                    g.DrawString(文字內容, _font, sb, X, Y, StrFormat)
                                Else
                                    g.DrawString(文字內容, _font, sb, X, Y)
                                End If
                                _font.Dispose()
                                sb.Dispose()
                                If StrFormat IsNot Nothing Then StrFormat.Dispose()
                            Case "貼式文字意見"
                                ' Unlike the plain text case, these reads are not guarded, so a
                                ' missing or non-integer position throws out of makeImage.
                                Dim 文字內容 As String = objNodeList(count2).SelectSingleNode(".//文字內容").InnerText
                                Dim X As Integer = Integer.Parse(objNodeList(count2).SelectSingleNode(".//位置/@X").Value)
                                Dim Y As Integer = Integer.Parse(objNodeList(count2).SelectSingleNode(".//位置/@Y").Value)
                                ' Only a marker image of fixed size is drawn; the text itself is
                                ' stored in 貼式物件集合 for the caller.
                                g.DrawImage(imageUtil.refImage, X, Y, imageUtil.imgWidth, imageUtil.imgHeight)
                                itn.貼式物件集合.Add(New 貼式文字(X, Y, 文字內容, Util.getTrackInformation(objNodeList(count2))))

                            ' These three types share file lookup and region placement, and they
                            ' differ only in how the bitmap is prepared.
                            Case "章戳", "數位墨水", "圖檔"
                                Dim 顯示時間 As Boolean = False
                                Dim 產生時間 As String = ""
                                Dim 檔案序號節點 As System.Xml.XmlNode = objNodeList(count2).SelectSingleNode(".//檔案序號")
                                If 檔案序號節點 IsNot Nothing Then
                                    Dim drawImage As Bitmap = Nothing
                                    Dim graphics_path As String = ""
                                    ' The same 原始檔序號-or-序號 rule as for the page file, but the
                                    ' match is searched under objXMLNode.
                                    If objXMLNode.SelectSingleNode("//電子檔案資訊[@原始檔序號]") IsNot Nothing Then
                                        graphics_path = filePath + "\" + objXMLNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" + 檔案序號節點.InnerText + """]/檔案名稱").InnerText
                                    Else
                                        graphics_path = filePath + "\" + objXMLNode.SelectSingleNode(".//電子檔案資訊[@序號=""" + 檔案序號節點.InnerText + """]/檔案名稱").InnerText
                                    End If

                                    ' A missing or out-of-folder image silently skips this object
                                    ' without recording an error.
                                    If isInsideFolder(filePath, graphics_path) = False OrElse IO.File.Exists(graphics_path) = False Then
                                        '處理圖檔不存在情形
                                        '注意！繪製物件的其他程式也需要可以處理遺失圖檔情形！
                                        Continue For
                                    End If


                                    ' ISF files are ink data loaded through Microsoft.Ink rather
                                    ' than images.
                                    If IO.Path.GetExtension(graphics_path).ToUpper().Equals(".ISF") Then
                                        Dim _strm As System.IO.Stream = _sp.getStream(graphics_path)
                                        If _strm Is Nothing Then
                                            imgTreeNode.ErrFileCollection.Add(graphics_path)
                                            Continue For
                                        End If
                                        Dim _ink As Microsoft.Ink.Ink
                                        _ink = New Microsoft.Ink.Ink()
                                        Dim _data() As Byte
                                        ' The whole stream is read into one array sized to its
                                        ' length before loading.
                                        ReDim _data(_strm.Length - 1)
                                        _strm.Read(_data, 0, _strm.Length)
                                        _ink.Load(_data)
                                        _strm.Close()

                                        Dim ms As New System.IO.MemoryStream()
                                        ' The GIF rendering is used only to learn the ink's pixel
                                        ' size for a blank ARGB canvas.
                                        Dim bytes() As Byte = _ink.Save(Microsoft.Ink.PersistenceFormat.Gif)
                                        ms.Write(bytes, 0, bytes.Length)
                                        ms.Position = 0
                                        Dim tmpImg As Bitmap = TryCast(Bitmap.FromStream(ms), System.Drawing.Bitmap)
                                        ms.Close()
                                        ms.Dispose()
                                        drawImage = New Bitmap(tmpImg.Width, tmpImg.Height, Imaging.PixelFormat.Format32bppArgb)
                                        tmpImg.Dispose()
                                        Dim gg As Graphics = Graphics.FromImage(drawImage)
                                        For count3 As Integer = 0 To _ink.Strokes.Count - 1
                                            ' Each stroke is rendered separately from a clone of
                                            ' the ink and layered onto the canvas.
                                            Dim tmp_bitmap As System.Drawing.Bitmap = imageUtil.procInkStroke(_ink.Clone, count3, drawImage.Width, drawImage.Height)
                                            gg.DrawImage(tmp_bitmap, 0, 0)
                                            tmp_bitmap.Dispose()
                                        Next
                                        gg.Dispose()
                                    Else
                                        ' For stamps, a missing 顯示時間 or 產生時間, or one shorter than
                                        ' 11 characters, throws inside the Try and leaves 產生時間
                                        ' empty.
                                        If objNodeList(count2).SelectSingleNode(".//物件類型").InnerText.Equals("章戳") Then
                                            Try
                                                顯示時間 = objNodeList(count2).SelectSingleNode(".//章戳/@顯示時間").Value.Equals("Y")
                                                產生時間 = objNodeList(count2).Attributes("產生時間").Value.Substring(3, 8)
                                            Catch
                                            End Try
                                            ' With fewer than 8 characters there is nothing to
                                            ' print, so the time display is turned off.
                                            If 產生時間.Length < 8 Then
                                                顯示時間 = False
                                            End If

                                            Dim strm As System.IO.Stream = _sp.getStream(graphics_path)

                                            If strm Is Nothing Then
                                                imgTreeNode.ErrFileCollection.Add(graphics_path)
                                                Continue For
                                            End If
                                            ' The stamp is copied to an ARGB bitmap that keeps the
                                            ' source resolution.
                                            Dim tmpImg As Bitmap = TryCast(Bitmap.FromStream(strm), System.Drawing.Bitmap)
                                            drawImage = New Bitmap(tmpImg.Width, tmpImg.Height, Imaging.PixelFormat.Format32bppArgb)
                                            drawImage.SetResolution(tmpImg.HorizontalResolution, tmpImg.VerticalResolution)
                                            Dim gg As Graphics = Graphics.FromImage(drawImage)
                                            gg.DrawImage(tmpImg, 0, 0)
                                            tmpImg.Dispose()
                                            gg.Dispose()

                                            ' The matrix is identity except that red input is
                                            ' zeroed and red gets a translation of 1, so a black
                                            ' pixel (0,0,0) becomes full red while white stays
                                            ' white.
                                            Dim cmStamp = New Imaging.ColorMatrix()
                                            cmStamp.Matrix00 = 0
                                            cmStamp.Matrix33 = 1
                                            cmStamp.Matrix40 = 1
                                            cmStamp.Matrix44 = 1
                                            imageUtil.draw_adjusted_image(drawImage, cmStamp)
                                            ' White is then made transparent so only the
                                            ' recoloured marks cover the page.
                                            drawImage.MakeTransparent(Color.White)
                                        Else
                                            Dim imgStrm As System.IO.Stream = _sp.getStream(graphics_path)

                                            If imgStrm Is Nothing Then
                                                imgTreeNode.ErrFileCollection.Add(graphics_path)
                                                Continue For
                                            End If
                                            ' Plain images are drawn as loaded, with white made
                                            ' transparent.
                                            drawImage = TryCast(Bitmap.FromStream(imgStrm), System.Drawing.Bitmap)
                                            drawImage.MakeTransparent(Color.White)
                                        End If
                                    End If


                                    ' The defaults place a 100 by 100 box at the origin when the
                                    ' region attributes are missing.
                                    Dim X As Integer = 0
                                    Dim Y As Integer = 0
                                    Dim Width As Integer = 100
                                    Dim Height As Integer = 100
                                    Try
                                        X = Integer.Parse(objNodeList(count2).SelectSingleNode(".//區域/@左").Value)
                                    Catch
                                    End Try
                                    Try
                                        Y = Integer.Parse(objNodeList(count2).SelectSingleNode(".//區域/@上").Value)
                                    Catch
                                    End Try
                                    Try
                                        ' Width and height come from the right and bottom edges: 左
                                        ' 50 and 右 170 give a width of 120. A missing 左 leaves X
                                        ' at 0, so the width becomes the 右 value.
                                        Width = Integer.Parse(objNodeList(count2).SelectSingleNode(".//區域/@右").Value) - X
                                    Catch
                                    End Try
                                    Try
                                        Height = Integer.Parse(objNodeList(count2).SelectSingleNode(".//區域/@下").Value) - Y
                                    Catch
                                    End Try

                                    If drawImage IsNot Nothing Then
                                        g.DrawImage(drawImage, X, Y, Width, Height)


                                        ' The first four characters are drawn beside the top right
                                        ' corner, and the next four at half the height; with
                                        ' Height 100 that is Y+50.
                                        If 顯示時間 Then
                                            Dim 時間字型 As New Font("新細明體", 10)
                                            Dim 時間筆刷 As New SolidBrush(Color.Black)
                                            g.DrawString(產生時間.Substring(0, 4), 時間字型, 時間筆刷, X + Width, Y)
                                            g.DrawString(產生時間.Substring(4, 4), 時間字型, 時間筆刷, X + Width, Y + Height \ 2)
                                        End If

                                        drawImage.Dispose()
                                    End If
                                End If
                            ' Pasted ink and scans are matched only on 序号 and show a marker, while
                            ' the image path is stored for the caller.
                            Case "貼式數位墨水", "貼式掃描意見"
                                Dim 檔案序號節點 As System.Xml.XmlNode = objNodeList(count2).SelectSingleNode(".//檔案序號")
                                If 檔案序號節點 IsNot Nothing Then

                                    ' Uses only the 序號 attribute, without the 原始檔序號 check used for
                                    ' stamps.
                                    Dim graphics_path As String = filePath + "\" + objXMLNode.SelectSingleNode(".//電子檔案資訊[@序號=""" + 檔案序號節點.InnerText + """]/檔案名稱").InnerText


                                    If isInsideFolder(filePath, graphics_path) = False OrElse IO.File.Exists(graphics_path) = False Then
                                        Continue For
                                    End If
                                    Dim X As Integer = 0
                                    Dim Y As Integer = 0
                                    ' These parses are not guarded, so a bad position throws out
                                    ' of makeImage.
                                    X = Integer.Parse(objNodeList(count2).SelectSingleNode(".//位置/@X").Value)
                                    Y = Integer.Parse(objNodeList(count2).SelectSingleNode(".//位置/@Y").Value)

                                    g.DrawImage(imageUtil.refImage, X, Y, imageUtil.imgWidth, imageUtil.imgHeight)
                                    ' The stored object keeps the file path and _sp for loading
                                    ' later, plus the tracking data for the object.
                                    itn.貼式物件集合.Add(New 貼式影像(X, Y, graphics_path, _sp, Util.getTrackInformation(objNodeList(count2))))

                                    '加入頁面上貼式影像資訊！
                                End If


                        End Select
                    Next
                    ' Stops after the node's own sign node, so only its objects and those of
                    ' earlier sign nodes are drawn.
                    If currentSignNode.Equals(itn.signNode) Then
                        Exit For
                    End If
                Next
            End If


            ' The canvas Graphics is released only on the path that reaches here.
            g.Dispose()

            ' The returned image always reports 301 dpi, whatever the source page's resolution
            ' was.
            outImage.SetResolution(301, 301)

            Return outImage

        End If

    End Function

    ''' <summary>
    ''' Returns True only when path resolves to a location under baseFolder.
    ''' </summary>
    Private Function isInsideFolder(ByVal baseFolder As String, ByVal path As String) As Boolean
        Try
            ' Both paths go through GetFullPath so ".." segments collapse before the prefix test.
            ' "C:\a\..\b\x.tif" becomes "C:\b\x.tif" and fails against "C:\a\". The trailing
            ' separator keeps "C:\a" from matching "C:\ab\x". Any exception counts as outside.
            Dim baseFull As String = IO.Path.GetFullPath(baseFolder + "\")
            ' Ensures the base ends with the platform separator, so the prefix test compares whole
            ' folder names.
            If Not baseFull.EndsWith(IO.Path.DirectorySeparatorChar) Then baseFull += IO.Path.DirectorySeparatorChar
            ' The comparison ignores letter case, so "C:\Docs\" accepts "c:\docs\x.tif".
            Return IO.Path.GetFullPath(path).StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

End Class
