' Loads an official-document XML file into a tree of plain objects. DocumentInstance opens the
' file and builds each part from the matching child of the root element: organisation, issuing
' organisation, unit, date, subject, paragraphs, and the 敬陳 list. Each c段落 hands its nested 條列
' items to c條列.set條列, which recurses one level deeper per nesting. Optional sections stay Nothing
' when their element is missing, but 年月日 and 主旨 must exist.
Imports System.Collections.Generic
Imports System.Xml

Public Class c段落
    Private _段名 As String
    Private _文字 As String
    Public 條列() As c條列
    Private _文字s As List(Of String)

    Public Sub New()


    End Sub
    ''' <summary>
    ''' A missing 段名 attribute becomes an empty string, and a present one is trimmed.
    ''' </summary>
    Public Sub New(ByVal node As XmlNode)
        If node.Attributes("段名") Is Nothing Then
            _段名 = ""
        Else
            _段名 = node.Attributes("段名").Value.Trim()
        End If

        _文字s = New List(Of String)

        If Not node.SelectSingleNode("文字") Is Nothing Then
            ' 文字 keeps only the plain text of the first 文字 child. 文字s below keeps the inner markup
            ' of every 文字 child, in document order.
            _文字 = node.SelectSingleNode("文字").InnerText
        End If

        If Not node.SelectSingleNode("文字") Is Nothing Then
            For Each oNode As XmlNode In node.SelectNodes("文字")
                Me._文字s.Add(oNode.InnerXml())
            Next

        End If

        ' Level 0 is passed in here, so top-level items get level 1 and their children level 2.
        If Not node.SelectNodes("條列") Is Nothing Then

            條列 = c條列.set條列(node, 0)

        End If
    End Sub

    Public Property 段名() As String
        Get
            Return _段名
        End Get
        Set(ByVal value As String)
            _段名 = value
        End Set
    End Property

    Public Property 文字() As String
        Get
            Return _文字
        End Get
        Set(ByVal value As String)
            _文字 = value
        End Set
    End Property
    Public Property 文字s() As List(Of String)
        Get
            Return _文字s
        End Get
        Set(ByVal value As List(Of String))
            _文字s = value
        End Set
    End Property
End Class

Public Class c條列
    Public level As Integer
    Public 序號 As String
    Public 文字 As String
    Public 條列() As c條列
    ''' <summary>
    ''' Builds one c條列 per direct 條列 child, each at _level + 1. With no children the upper bound is
    ''' -1, which gives an empty array rather than Nothing, and the recursion stops there.
    ''' </summary>
    Public Shared Function set條列(ByVal node As XmlNode, ByVal _level As Integer) As c條列()
        Dim count As Integer = node.SelectNodes("條列").Count
        Dim temp As c條列() = New c條列(count - 1) {}
        Dim idx As Integer = 0

        For Each oNode As XmlNode In node.SelectNodes("條列")
            ' Increment raises idx and returns the new value, and idx - 1 is then evaluated, so
            ' Min yields the old index. On the first pass idx goes from 0 to 1 and the slot is 0,
            ' so this acts as idx++.
            temp(Math.Min(System.Threading.Interlocked.Increment(idx), idx - 1)) = New c條列(oNode, _level + 1)
        Next

        Return temp
    End Function

    Public Sub New(ByVal node As XmlNode, ByVal level As Integer)
        Me.level = level
        ' The 序號 attribute is required, because without it Value is read from Nothing and throws.
        Me.序號 = node.Attributes("序號").Value

        If Not node.SelectSingleNode("文字") Is Nothing Then
            Me.文字 = node.SelectSingleNode("文字").InnerText
        End If

        條列 = set條列(node, level)

    End Sub
End Class

Public Class c機關
    Public 全銜 As String
    Public 機關代碼 As String
    Public Sub New(ByVal node機關 As XmlNode)
        全銜 = node機關.SelectSingleNode("./全銜").InnerText
        If Not node機關.SelectSingleNode("./機關代碼") Is Nothing Then
            機關代碼 = node機關.SelectSingleNode("./機關代碼").InnerText
        Else
            機關代碼 = ""
        End If
    End Sub
End Class

Public Class c發文機關
    Public 單位名 As String
    Public 機關代碼 As String
    Public 單位代碼 As String
    Public Sub New(ByVal node發文機關 As XmlNode)
        單位名 = node發文機關.SelectSingleNode("./單位名").InnerText
        機關代碼 = node發文機關.SelectSingleNode("./機關代碼").InnerText
        單位代碼 = node發文機關.SelectSingleNode("./單位代碼").InnerText
    End Sub
    ''' <summary>
    ''' Used when the element carries 全銜: that text goes into 單位名, and 單位代碼 stays Nothing.
    ''' </summary>
    Public Sub New(ByVal node發文機關 As XmlNode, ByVal 有全銜 As Boolean)
        單位名 = node發文機關.SelectSingleNode("./全銜").InnerText
        機關代碼 = node發文機關.SelectSingleNode("./機關代碼").InnerText
    End Sub
End Class

Public Class c單位
    Public 單位名 As String
    Public 單位代碼 As String
    Public Sub New(ByVal node單位 As XmlNode)
        單位名 = node單位.SelectSingleNode("./單位名").InnerText
        If Not node單位.SelectSingleNode("./單位代碼") Is Nothing Then
            單位代碼 = node單位.SelectSingleNode("./單位代碼").InnerText
        Else
            單位代碼 = ""
        End If
    End Sub
End Class

Public Class c敬陳
    Private _職稱() As c職稱
    Public Sub New(ByVal node As XmlNode)
        _職稱 = New c職稱(node.SelectNodes("職稱").Count() - 1) {}
        Dim idx As Integer = 0
        For Each oNode As XmlNode In node.SelectNodes("職稱")
            ' Each 職稱 is paired with its immediately following sibling only if that sibling is
            ' named 姓名; otherwise the name is an empty string.
            _職稱(Math.Min(System.Threading.Interlocked.Increment(idx), idx - 1)) = New c職稱(oNode.InnerText, If(oNode.NextSibling IsNot Nothing AndAlso oNode.NextSibling.Name = "姓名", oNode.NextSibling.InnerText, ""))
        Next
    End Sub
    Public ReadOnly Property 職稱() As c職稱()
        Get
            Return _職稱
        End Get
    End Property
End Class

Public Class c職稱
    Public 職稱 As String
    Public 姓名 As String
    Public Sub New(ByVal p職稱 As String, ByVal p姓名 As String)
        職稱 = p職稱
        姓名 = p姓名
    End Sub
End Class

''' <summary>
''' The XmlDocument that was parsed stays reachable through XML after construction.
''' </summary>
Public Class DocumentInstance
    Private _xml As XmlDocument
    Private _說明 As c段落
    Private _擬辦 As c段落
    Private _機關 As c機關
    Private _敬陳 As c敬陳
    Private _發文機關 As c發文機關
    Private _單位 As c單位
    Private _段落 As New List(Of c段落)
    Public DIPath As String
    Public 主旨 As String
    Public 年月日 As String

    Public Sub New(ByVal dipath As String)

        Me.DIPath = dipath
        _xml = New XmlDocument()
        ' With no resolver, Load does not fetch external DTDs or entities that the file
        ' references.
        _xml.XmlResolver = Nothing
        _xml.Load(dipath)

        Dim oNode單位 As XmlNode = _xml.DocumentElement.SelectSingleNode("單位")
        Dim oNode機關 As XmlNode = _xml.DocumentElement.SelectSingleNode("機關")
        Dim oNode發文機關 As XmlNode = _xml.DocumentElement.SelectSingleNode("發文機關")
        _單位 = If(oNode單位 Is Nothing, Nothing, New c單位(oNode單位))
        _機關 = If(oNode機關 Is Nothing, Nothing, New c機關(oNode機關))
        ' Whether a 全銜 child is present decides which c發文機關 constructor runs.
        _發文機關 = If(oNode發文機關 Is Nothing, Nothing, If(oNode發文機關.SelectSingleNode("全銜") Is Nothing, New c發文機關(oNode發文機關), New c發文機關(oNode發文機關, True)))
        年月日 = _xml.DocumentElement.SelectSingleNode("年月日").InnerText
        主旨 = _xml.DocumentElement.SelectSingleNode("主旨").InnerText

        Dim nlc段落 As XmlNodeList = _xml.DocumentElement.SelectNodes("段落")

        ' Every 段落 element goes into the list, including the ones also exposed as 說明 and 擬辦.
        For Each ocNode As XmlNode In nlc段落
            _段落.Add(New c段落(ocNode))
        Next

        ' Takes the first 段落 whose 段名 contains 說明. It is parsed again into a separate object, so
        ' it is not the same instance as its entry in 段落.
        Dim oNode說明 As XmlNode = _xml.DocumentElement.SelectSingleNode("段落[contains(@段名 ,'說明')]")


        ' Works the same way as 說明 but matches 擬辦, and stays Nothing if no paragraph name contains
        ' it.
        Dim oNode擬辦 As XmlNode = _xml.DocumentElement.SelectSingleNode("段落[contains(@段名 ,'擬辦')]")

        If Not oNode說明 Is Nothing Then
            _說明 = New c段落(oNode說明)
        End If

        If Not oNode擬辦 Is Nothing Then
            _擬辦 = New c段落(oNode擬辦)
        End If

        Dim oNode敬陳 As XmlNode = _xml.DocumentElement.SelectSingleNode("敬陳")

        ' An 敬陳 element with empty text is treated the same as a missing one.
        If Not oNode敬陳 Is Nothing AndAlso oNode敬陳.InnerText <> "" Then
            _敬陳 = New c敬陳(oNode敬陳)
        Else
            _敬陳 = Nothing
        End If
    End Sub

    Public ReadOnly Property 說明() As c段落
        Get
            Return _說明
        End Get
    End Property

    Public ReadOnly Property 擬辦() As c段落
        Get
            Return _擬辦
        End Get
    End Property

    Public ReadOnly Property 敬陳() As c敬陳
        Get
            Return _敬陳
        End Get
    End Property

    Public ReadOnly Property 機關() As c機關
        Get
            Return _機關
        End Get
    End Property
    Public ReadOnly Property 發文機關() As c發文機關
        Get
            Return _發文機關
        End Get
    End Property
    Public ReadOnly Property 單位() As c單位
        Get
            Return _單位
        End Get
    End Property

    Public ReadOnly Property XML() As XmlDocument
        Get
            Return _xml
        End Get
    End Property

    Public ReadOnly Property 段落() As List(Of c段落)
        Get
            Return _段落
        End Get
    End Property
End Class
