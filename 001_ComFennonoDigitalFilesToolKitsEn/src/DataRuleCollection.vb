''' <summary>
''' 資料原則清單，由原則檔載入。原則檔格式：
''' &lt;rules&gt;
'''   &lt;rule name="原則名稱" xpath="XPath運算式" /&gt;
''' &lt;/rules&gt;
''' 運算式以XPath的 boolean() 規則取值(節點集合非空、數字非0、字串非空為真)，為真表示文件符合該原則。
''' </summary>
Public Class DataRuleCollection
    Inherits CollectionBase

    ''' <summary>
    ''' Load errors reach the caller. A rule element missing its name or xpath attribute throws,
    ''' because Attributes returns Nothing for it.
    ''' </summary>
    Public Sub New(ByVal rulesFile As String)
        Dim doc As New Xml.XmlDocument
        doc.XmlResolver = Nothing
        doc.Load(rulesFile)
        For Each xn As Xml.XmlNode In doc.SelectNodes("/rules/rule")
            List.Add(New DataRule(xn.Attributes("name").Value, xn.Attributes("xpath").Value))
        Next
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As DataRule
        Get
            ' The cast cannot fail, since only the constructor adds items and it adds only
            ' DataRule objects.
            Return DirectCast(List(index), DataRule)
        End Get
    End Property
End Class

''' <summary>
''' 一條資料原則
''' </summary>
Public Class DataRule
    Private _原則名稱 As String
    Private _xpath As String

    Public Sub New(ByVal name As String, ByVal xpath As String)
        _原則名稱 = name
        _xpath = xpath
    End Sub

    Public ReadOnly Property 原則名稱 As String
        Get
            Return _原則名稱
        End Get
    End Property

    ''' <summary>
    ''' 文件符合原則時傳回 True
    ''' </summary>
    Public Function Evaluate(ByVal doc As Xml.XmlDocument) As Boolean
        ' The expression is wrapped in boolean(), so the rule count(//案件)>0 is evaluated as
        ' boolean(count(//案件)>0). An invalid expression throws to the caller.
        Return CBool(doc.CreateNavigator().Evaluate("boolean(" & _xpath & ")"))
    End Function
End Class
