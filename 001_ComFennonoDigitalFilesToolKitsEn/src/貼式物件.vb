Imports System.IO
''' <summary>
''' Base record for an item placed at pixel position X, Y with a tooltip. The fields are public, and
''' the hit test in 貼式物件集合 reads X and Y directly.
''' </summary>
Public Class 貼式物件
	Public X As Integer
	Public Y As Integer
	Public tooltip As String
	Public Sub New(ByVal x__1 As Integer, ByVal y__2 As Integer, ByVal Tooltip__3 As String)
		X = x__1
		Y = y__2
		tooltip = Tooltip__3
	End Sub
End Class

Public Class 貼式影像
	Inherits 貼式物件
	Public imageFile As String
	Private _msp As BaseStreamProvider
	Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal ImageFile__1 As String, ByVal msp As BaseStreamProvider, ByVal Tooltip As String)
		MyBase.New(x, y, Tooltip)
		_msp = msp
		imageFile = ImageFile__1
	End Sub
	''' <summary>
	''' Each call asks the provider again for imageFile; nothing is cached here.
	''' </summary>
	Public Function getStream() As Stream
		Return _msp.getStream(imageFile)
	End Function
End Class

Public Class 貼式文字
	Inherits 貼式物件
	Public 文字 As String
	Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal text As String, ByVal Tooltip As String)
		MyBase.New(x, y, Tooltip)
		文字 = text
	End Sub
End Class

Public Class 貼式物件集合
	Inherits CollectionBase
	Public Sub New()

	End Sub

	''' <summary>
	''' Returns the first item in list order whose box contains the point, or Nothing. The point is
	''' divided by ratio and rounded up: ratio 0.5 and x 101 give 202, and ratio 2 and x 101 give
	''' 51. Every box uses imageUtil.imgWidth by imageUtil.imgHeight from the item's X, Y, not a
	''' size of its own.
	''' </summary>
	Public Function 取得貼式物件(ByVal x As Integer, ByVal y As Integer, ByVal ratio As Single) As 貼式物件
		For i As Integer = 0 To List.Count - 1
			' TryCast never yields Nothing here because the validators admit only 貼式物件 and its
			' subclasses.
			Dim td As 貼式物件 = TryCast(List(i), 貼式物件)
			Dim x0 As Integer = td.X
			Dim y0 As Integer = td.Y
			Dim y1 As Integer = td.Y + imageUtil.imgHeight
			Dim x1 As Integer = td.X + imageUtil.imgWidth

			Dim xp As Integer = CInt(Math.Ceiling(x / ratio))
			Dim yp As Integer = CInt(Math.Ceiling(y / ratio))
			' Points on the X edges count as inside but points on the Y edges do not, so a point
			' exactly on the top or bottom line misses.
			If xp >= x0 AndAlso xp <= x1 AndAlso yp > y0 AndAlso yp < y1 Then
				Return TryCast(List(i), 貼式物件)
			End If
		Next
		Return Nothing
	End Function

	Default Public Property Item(ByVal index As Integer) As 貼式物件
		Get
			Return DirectCast(List(index), 貼式物件)
		End Get
		Set(ByVal Value As 貼式物件)
			List(index) = Value
		End Set
	End Property

	Public Function Add(ByVal value As 貼式物件) As Integer
		Return (List.Add(value))
	End Function

	Public Function IndexOf(ByVal value As 貼式物件) As Integer
		Return (List.IndexOf(value))
	End Function

	Public Sub Insert(ByVal index As Integer, ByVal value As 貼式物件)
		List.Insert(index, value)
	End Sub

	Public Sub Remove(ByVal value As 貼式物件)
		List.Remove(value)
	End Sub

	Public Function Contains(ByVal value As 貼式物件) As [Boolean]
		' If value is not of type 貼式物件, this will return false.
		Return (List.Contains(value))
	End Function


	''' <summary>
	''' Unlike the exact-type collections, this test uses IsSubclassOf, so 貼式影像 and 貼式文字 are
	''' accepted as well as 貼式物件 itself.
	''' </summary>
	Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As [Object])
		If Not (value.[GetType]() Is GetType(貼式物件)) AndAlso Not value.[GetType]().IsSubclassOf(GetType(貼式物件)) Then
			Throw New ArgumentException("value must be of type 貼式物件.", "value")
		End If
	End Sub


	Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As [Object])
		If Not (value.[GetType]() Is GetType(貼式物件)) AndAlso Not value.[GetType]().IsSubclassOf(GetType(貼式物件)) Then
			Throw New ArgumentException("value must be of type 貼式物件.", "value")
		End If
	End Sub


	Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As [Object], ByVal newValue As [Object])
		If Not (newValue.[GetType]() Is GetType(貼式物件)) AndAlso Not newValue.[GetType]().IsSubclassOf(GetType(貼式物件)) Then
			Throw New ArgumentException("newValue must be of type 貼式物件.", "newValue")
		End If
	End Sub


	Protected Overrides Sub OnValidate(ByVal value As Object)
		If Not (value.[GetType]() Is GetType(貼式物件)) AndAlso Not value.[GetType]().IsSubclassOf(GetType(貼式物件)) Then
			Throw New ArgumentException("value must be of type 貼式物件.")
		End If
	End Sub

End Class
