' A stand-in for the Word interop library (Microsoft.Office.Interop.Word), written for this
' project. There is no Word here: the objects only keep the text and settings the code gives
' them in memory; no template is read and no file is written.
Imports System.Collections.Generic

Namespace Microsoft.Office.Interop.Word

    Public Enum WdParagraphAlignment
        wdAlignParagraphCenter = 1
    End Enum

    Public Enum WdCellVerticalAlignment
        wdCellAlignVerticalCenter = 1
    End Enum

    Public Enum WdBorderType
        wdBorderTop = -1
        wdBorderLeft = -2
        wdBorderBottom = -3
        wdBorderRight = -4
        wdBorderHorizontal = -5
        wdBorderVertical = -6
    End Enum

    Public Enum WdLineStyle
        wdLineStyleSingle = 1
    End Enum

    Public Enum WdLineWidth
        wdLineWidth050pt = 4
    End Enum

    Public Enum WdColor
        wdColorAutomatic = -16777216
    End Enum

    Public Enum WdSaveOptions
        wdDoNotSaveChanges = 0
    End Enum

    Public Class Application
        Private _visible As Boolean
        Private _documents As New Documents

        Public Property Visible() As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value
            End Set
        End Property

        Public ReadOnly Property Documents() As Documents
            Get
                Return _documents
            End Get
        End Property

        ''' <summary>Nothing runs to be closed; the documents are only in memory.</summary>
        Public Sub Quit(Optional ByVal SaveChanges As Object = Nothing, Optional ByVal OriginalFormat As Object = Nothing, Optional ByVal RouteDocument As Object = Nothing)
        End Sub
    End Class

    Public Class Documents
        ''' <summary>A new empty document; the template is not read.</summary>
        Public Function Add(Optional ByVal Template As Object = Nothing, Optional ByVal NewTemplate As Object = Nothing, Optional ByVal DocumentType As Object = Nothing, Optional ByVal Visible As Object = Nothing) As Document
            Return New Document
        End Function
    End Class

    Public Class Document
        Private _bookmarks As New Bookmarks
        Private _tables As New Tables

        ''' <summary>
        ''' Does nothing here, whereas Word makes this document the active one.
        ''' </summary>
        Public Sub Activate()
        End Sub

        Public ReadOnly Property Bookmarks() As Bookmarks
            Get
                Return _bookmarks
            End Get
        End Property

        Public ReadOnly Property Tables() As Tables
            Get
                Return _tables
            End Get
        End Property

        ''' <summary>Writes no file.</summary>
        Public Sub SaveAs(ByVal FileName As Object)
        End Sub

        ''' <summary>
        ''' Does nothing here, whereas Word closes the document and removes it from the Documents
        ''' collection.
        ''' </summary>
        Public Sub Close()
        End Sub
    End Class

    Public Class Bookmarks
        Private _items As New Dictionary(Of String, Bookmark)

        ''' <summary>
        ''' The bookmark of that name. No template is read, so a bookmark comes into being, with
        ''' an empty range, the first time it is named.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Bookmark
            Get
                ' Word raises an error when the document has no bookmark of the name asked for, so
                ' a misspelt name that would fail there passes here with an empty range.
                Dim name As String = CStr(Index)
                If Not _items.ContainsKey(name) Then
                    _items.Add(name, New Bookmark)
                End If
                Return _items(name)
            End Get
        End Property
    End Class

    Public Class Bookmark
        Private _range As New Range

        Public ReadOnly Property Range() As Range
            Get
                Return _range
            End Get
        End Property
    End Class

    Public Class Range
        Private _text As String = ""
        Private _font As New Font
        Private _paragraphFormat As New ParagraphFormat
        Private _cells As New Cells

        Public Property Text() As String
            Get
                Return _text
            End Get
            Set(ByVal value As String)
                ' Only the string is kept here, whereas Word replaces the text of the document at
                ' this range.
                _text = value
            End Set
        End Property

        Public Sub InsertAfter(ByVal Text As String)
            _text &= Text
        End Sub

        Public ReadOnly Property Font() As Font
            Get
                Return _font
            End Get
        End Property

        Public ReadOnly Property ParagraphFormat() As ParagraphFormat
            Get
                Return _paragraphFormat
            End Get
        End Property

        Public ReadOnly Property Cells() As Cells
            Get
                Return _cells
            End Get
        End Property
    End Class

    Public Class Font
        Private _size As Single
        Private _name As String

        Public Property Size() As Single
            Get
                Return _size
            End Get
            Set(ByVal value As Single)
                _size = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property
    End Class

    Public Class ParagraphFormat
        Private _alignment As WdParagraphAlignment

        Public Property Alignment() As WdParagraphAlignment
            Get
                Return _alignment
            End Get
            Set(ByVal value As WdParagraphAlignment)
                _alignment = value
            End Set
        End Property
    End Class

    Public Class Cells
        Private _verticalAlignment As WdCellVerticalAlignment

        Public Property VerticalAlignment() As WdCellVerticalAlignment
            Get
                Return _verticalAlignment
            End Get
            Set(ByVal value As WdCellVerticalAlignment)
                _verticalAlignment = value
            End Set
        End Property
    End Class

    Public Class Tables
        Private _items As New List(Of Table)

        ''' <summary>A table of NumRows by NumColumns empty cells, placed at Range.</summary>
        Public Function Add(ByVal Range As Range, ByVal NumRows As Integer, ByVal NumColumns As Integer) As Table
            ' The Range argument is not used here, whereas Word inserts the table at that range.
            ' The table's own Range starts as a new empty range.
            Dim t As New Table(NumRows, NumColumns)
            _items.Add(t)
            Return t
        End Function

        ''' <summary>1-based, as in Word.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As Table
            Get
                Return _items(Index - 1)
            End Get
        End Property
    End Class

    Public Class Table
        Private _range As New Range
        Private _borders As New Borders
        Private _rows As Rows

        Friend Sub New(ByVal numRows As Integer, ByVal numColumns As Integer)
            _rows = New Rows(numColumns)
            For i As Integer = 1 To numRows
                _rows.Add()
            Next
        End Sub

        Public ReadOnly Property Range() As Range
            Get
                Return _range
            End Get
        End Property

        Public ReadOnly Property Borders() As Borders
            Get
                Return _borders
            End Get
        End Property

        Public ReadOnly Property Rows() As Rows
            Get
                Return _rows
            End Get
        End Property

        ''' <summary>Row and Column are 1-based, as in Word.</summary>
        Public Function Cell(ByVal Row As Integer, ByVal Column As Integer) As Cell
            ' A row or column outside the table raises ArgumentOutOfRangeException from the list
            ' here, whereas Word raises a COM error for it.
            Return _rows.Item(Row).CellAt(Column)
        End Function
    End Class

    Public Class Rows
        Private _items As New List(Of Row)
        Private _numColumns As Integer

        Friend Sub New(ByVal numColumns As Integer)
            _numColumns = numColumns
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>1-based, as in Word.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As Row
            Get
                Return _items(Index - 1)
            End Get
        End Property

        ''' <summary>Appends a row of empty cells at the end of the table.</summary>
        Public Function Add() As Row
            Dim r As New Row(_numColumns)
            _items.Add(r)
            Return r
        End Function
    End Class

    Public Class Row
        Private _cells As New List(Of Cell)

        Friend Sub New(ByVal numColumns As Integer)
            For i As Integer = 1 To numColumns
                _cells.Add(New Cell)
            Next
        End Sub

        Friend Function CellAt(ByVal column As Integer) As Cell
            Return _cells(column - 1)
        End Function
    End Class

    Public Class Cell
        Private _range As New Range

        Public ReadOnly Property Range() As Range
            Get
                Return _range
            End Get
        End Property
    End Class

    Public Class Borders
        Private _items As New Dictionary(Of WdBorderType, Border)

        Default Public ReadOnly Property Item(ByVal Index As WdBorderType) As Border
            Get
                If Not _items.ContainsKey(Index) Then
                    _items.Add(Index, New Border)
                End If
                Return _items(Index)
            End Get
        End Property
    End Class

    Public Class Border
        Private _lineStyle As WdLineStyle
        Private _lineWidth As WdLineWidth
        Private _color As WdColor

        Public Property LineStyle() As WdLineStyle
            Get
                Return _lineStyle
            End Get
            Set(ByVal value As WdLineStyle)
                _lineStyle = value
            End Set
        End Property

        Public Property LineWidth() As WdLineWidth
            Get
                Return _lineWidth
            End Get
            Set(ByVal value As WdLineWidth)
                _lineWidth = value
            End Set
        End Property

        Public Property Color() As WdColor
            Get
                Return _color
            End Get
            Set(ByVal value As WdColor)
                _color = value
            End Set
        End Property
    End Class

End Namespace
