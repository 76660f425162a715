''' <summary>
''' Wraps an XmlNode together with the XMLFile it came with and exposes only the node;
''' ScanPageGroupNode repeats that shape, and SignNodeCollection keeps SignNode items in a
''' type-checked CollectionBase list.
''' </summary>
Public Class SignNode
	Private _xn As System.Xml.XmlNode
	Private _xf As XMLFile
	Public Sub New(ByVal xf As XMLFile, ByVal xn As System.Xml.XmlNode)
		_xf = xf
		_xn = xn
	End Sub

	Public ReadOnly Property xmlNode() As System.Xml.XmlNode
		Get
			Return _xn
		End Get
	End Property
End Class

Public Class ScanPageGroupNode
	Private _xn As System.Xml.XmlNode
	Private _xf As XMLFile
	Public Sub New(ByVal xf As XMLFile, ByVal xn As System.Xml.XmlNode)
		_xf = xf
		_xn = xn
	End Sub

	Public ReadOnly Property xmlNode() As System.Xml.XmlNode
		Get
			Return _xn
		End Get
	End Property
End Class
''' <summary>
''' Every insert, set and validate override refuses objects whose runtime type is not exactly
''' SignNode, so subclasses are refused too, and a Nothing value fails at its GetType call.
''' </summary>
Public Class SignNodeCollection
	Inherits CollectionBase
	Public Sub New()

	End Sub

	Default Public Property Item(ByVal index As Integer) As SignNode
		Get
			Return DirectCast(List(index), SignNode)
		End Get
		Set(ByVal Value As SignNode)
			List(index) = Value
		End Set
	End Property

	Public Function Add(ByVal value As SignNode) As Integer
		Return (List.Add(value))
	End Function

	Public Function IndexOf(ByVal value As SignNode) As Integer
		Return (List.IndexOf(value))
	End Function

	Public Sub Insert(ByVal index As Integer, ByVal value As SignNode)
		List.Insert(index, value)
	End Sub

	''' <summary>
	''' CollectionBase throws ArgumentException when the value is not in the list, so removing an
	''' absent node is an error rather than a no-op.
	''' </summary>
	Public Sub Remove(ByVal value As SignNode)
		List.Remove(value)
	End Sub

	Public Function Contains(ByVal value As SignNode) As [Boolean]
		' If value is not of type SignNode, this will return false.
		Return (List.Contains(value))
	End Function


	Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As [Object])
		If Not value.[GetType]() Is GetType(SignNode) Then
			Throw New ArgumentException("value must be of type SignNode.", "value")
		End If
	End Sub


	Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As [Object])
		If Not value.[GetType]() Is GetType(SignNode) Then
			Throw New ArgumentException("value must be of type SignNode.", "value")
		End If
	End Sub


	Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As [Object], ByVal newValue As [Object])
		If Not newValue.[GetType]() Is GetType(SignNode) Then
			Throw New ArgumentException("newValue must be of type SignNode.", "newValue")
		End If
	End Sub


	''' <summary>
	''' CollectionBase runs this before OnInsert and OnSet, so an add checks the type twice; keep
	''' both tests in step if the accepted type changes.
	''' </summary>
	Protected Overrides Sub OnValidate(ByVal value As Object)
		If Not value.[GetType]() Is GetType(SignNode) Then
			Throw New ArgumentException("value must be of type SignNode.")
		End If
	End Sub

End Class
