' A stand-in for the Microsoft.Ink library (Tablet PC ink), written for this project.
' It decodes no ink: Save gives back bytes loaded as a GIF unchanged, and any other ink as a blank
' white GIF of 1 by 1 pixel.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace Microsoft.Ink

    Public Enum PersistenceFormat
        Gif = 2
    End Enum

    Public Class Ink
        Private _data As Byte()
        Private _strokes As New Strokes

        ''' <summary>
        ''' The strokes of the ink. No stroke is decoded from the bytes given to Load, so an ink
        ''' read from a file holds none.
        ''' </summary>
        Public ReadOnly Property Strokes() As Strokes
            Get
                Return _strokes
            End Get
        End Property

        ''' <summary>
        ''' Keeps the bytes as they are, so Clone and Save hand them on unchanged.
        ''' </summary>
        Public Sub Load(ByVal data As Byte())
            _data = CType(data.Clone(), Byte())
        End Sub

        ''' <summary>
        ''' Bytes that were loaded as a GIF are returned as they were loaded. Any other ink is a
        ''' blank white GIF of 1 by 1 pixel.
        ''' </summary>
        Public Function Save(ByVal format As PersistenceFormat) As Byte()
            If IsGif(_data) Then
                Return CType(_data.Clone(), Byte())
            End If
            Using bmp As New Bitmap(1, 1)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                End Using
                Using ms As New MemoryStream
                    bmp.Save(ms, ImageFormat.Gif)
                    Return ms.ToArray()
                End Using
            End Using
        End Function

        Public Sub DeleteStroke(ByVal s As Stroke)
            _strokes.Remove(s)
        End Sub

        ''' <summary>
        ''' A separate ink with the same bytes and strokes; deleting strokes from the copy leaves
        ''' this ink as it is.
        ''' </summary>
        Public Function Clone() As Ink
            Dim c As New Ink
            If _data IsNot Nothing Then
                c._data = CType(_data.Clone(), Byte())
            End If
            For i As Integer = 0 To _strokes.Count - 1
                c._strokes.Add(_strokes.Item(i))
            Next
            Return c
        End Function

        Private Shared Function IsGif(ByVal data As Byte()) As Boolean
            Return data IsNot Nothing AndAlso data.Length >= 6 AndAlso _
                data(0) = AscW("G"c) AndAlso data(1) = AscW("I"c) AndAlso data(2) = AscW("F"c)
        End Function
    End Class

    Public Class Strokes
        Private _list As New List(Of Stroke)

        Public ReadOnly Property Count() As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Stroke
            Get
                Return _list(index)
            End Get
        End Property

        Friend Sub Add(ByVal s As Stroke)
            _list.Add(s)
        End Sub

        Friend Sub Remove(ByVal s As Stroke)
            _list.Remove(s)
        End Sub
    End Class

    Public Class Stroke
        Private _bounds As Rectangle
        Private _drawingAttributes As New DrawingAttributes

        ''' <summary>The stroke's bounds in ink space (HIMETRIC, 0.01 mm).</summary>
        Public Function GetBoundingBox() As Rectangle
            Return _bounds
        End Function

        Public ReadOnly Property DrawingAttributes() As DrawingAttributes
            Get
                Return _drawingAttributes
            End Get
        End Property
    End Class

    Public Class DrawingAttributes
        Private _transparency As Integer

        ''' <summary>0 is opaque, 255 fully transparent.</summary>
        Public Property Transparency() As Integer
            Get
                Return _transparency
            End Get
            Set(ByVal value As Integer)
                _transparency = value
            End Set
        End Property
    End Class

    Public Class Renderer
        ''' <summary>
        ''' Converts pt in place from ink space (HIMETRIC, 2540 to the inch) to pixels at the
        ''' resolution of g.
        ''' </summary>
        Public Sub InkSpaceToPixel(ByVal g As Graphics, ByRef pt As Point)
            pt = New Point(CInt(pt.X * g.DpiX / 2540.0F), CInt(pt.Y * g.DpiY / 2540.0F))
        End Sub
    End Class

End Namespace
