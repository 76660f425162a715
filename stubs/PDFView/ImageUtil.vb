' Stand-in for the PDFView viewer control, written for this project: page rendering is handed on
' to poppler-utils (pdftoppm).
Imports System.Diagnostics
Imports System.IO

Namespace PDFView

    Public Class ImageUtil

        ''' <summary>
        ''' Renders one page (1-based) of a PDF at the given resolution. The page is written by
        ''' pdftoppm to a temporary PNG, read into memory and the temporary file deleted.
        ''' </summary>
        Public Shared Function GetImagePageFromFileForPrint(ByVal file As String, ByVal page As Integer, ByVal dpi As Integer, ByVal password As String) As Bitmap
            Dim prefix As String = Path.Combine(Path.GetTempPath(), "pdfview_" & Guid.NewGuid().ToString("N"))
            Dim pngPath As String = prefix & ".png"
            Dim args As String = "-f " & page & " -l " & page & " -r " & dpi & " -png -singlefile "
            If Not String.IsNullOrEmpty(password) Then
                args &= "-upw " & Quote(password) & " "
            End If
            args &= Quote(LocalPath(file)) & " " & Quote(prefix)
            Try
                RunPdftoppm(args)
                If Not IO.File.Exists(pngPath) Then
                    Throw New IOException("pdftoppm rendered no page " & page & " of " & file)
                End If
                Dim bmp As Bitmap = LoadBitmap(pngPath)
                bmp.SetResolution(dpi, dpi)
                Return bmp
            Finally
                If IO.File.Exists(pngPath) Then IO.File.Delete(pngPath)
            End Try
        End Function

        ''' <summary>
        ''' Renders every page of a PDF at the given resolution, in page order.
        ''' </summary>
        Friend Shared Function GetAllPages(ByVal file As String, ByVal dpi As Integer) As List(Of Bitmap)
            Dim dir As String = Path.Combine(Path.GetTempPath(), "pdfview_" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
            Dim pages As New List(Of Bitmap)
            Try
                RunPdftoppm("-r " & dpi & " -png " & Quote(LocalPath(file)) & " " & Quote(Path.Combine(dir, "p")))
                ' pdftoppm pads the page numbers to one width, so name order is page order.
                Dim names As String() = Directory.GetFiles(dir, "p-*.png")
                Array.Sort(names, StringComparer.Ordinal)
                For Each name As String In names
                    pages.Add(LoadBitmap(name))
                Next
            Finally
                Directory.Delete(dir, True)
            End Try
            Return pages
        End Function

        Private Shared Sub RunPdftoppm(ByVal args As String)
            Dim psi As New ProcessStartInfo("pdftoppm", args)
            psi.UseShellExecute = False
            psi.CreateNoWindow = True
            psi.RedirectStandardError = True
            Using p As Process = Process.Start(psi)
                Dim err As String = p.StandardError.ReadToEnd()
                p.WaitForExit()
                If p.ExitCode <> 0 Then
                    Throw New IOException("pdftoppm failed (" & p.ExitCode & "): " & err.Trim())
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Reads the PNG into memory and copies it, so nothing keeps the file open.
        ''' </summary>
        Private Shared Function LoadBitmap(ByVal pngPath As String) As Bitmap
            Using ms As New MemoryStream(IO.File.ReadAllBytes(pngPath))
                Using img As Image = Image.FromStream(ms)
                    Return New Bitmap(img)
                End Using
            End Using
        End Function

        ''' <summary>
        ''' The program joins paths with "\"; the outside tool needs the platform's separator.
        ''' </summary>
        Private Shared Function LocalPath(ByVal file As String) As String
            If Path.DirectorySeparatorChar = "/"c Then
                Return file.Replace("\", "/")
            End If
            Return file
        End Function

        Private Shared Function Quote(ByVal s As String) As String
            Return """" & s.Replace("""", "\""") & """"
        End Function

    End Class

End Namespace
