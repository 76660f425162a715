Imports System.Xml

''' <summary>
''' Adds one entry to the drop-down settings document SetForm edits: an element named by the chosen
''' category, with the typed Name attribute and content, placed after the last entry of that
''' category (or at the end of the root when the category has none). The document is only changed
''' in memory; SetForm saves it. GetAddItem gives the new entry as SetForm lists it, category-Name.
''' </summary>
Public Class AddList

    Private _doc As XmlDocument
    Private _isSaved As Boolean = False
    Private _addItem As String = ""

    Public Sub New(ByVal doc As XmlDocument)
        _doc = doc
        ' 此為設計工具所需的呼叫。
        InitializeComponent()
        ddlCategory.SelectedIndex = 0
    End Sub

    Public ReadOnly Property isSaved As Boolean
        Get
            Return _isSaved
        End Get
    End Property

    Public Function GetAddItem() As String
        Return _addItem
    End Function

    Private Sub btSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSave.Click
        If txName.Text.Trim = "" Then
            MessageBox.Show("名稱不可為空白", "警告", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim category As String = ddlCategory.Text
        Dim element As XmlElement = _doc.CreateElement(category)
        element.SetAttribute("Name", txName.Text.Trim)
        element.InnerText = txContent.Text

        Dim list As XmlNodeList = _doc.GetElementsByTagName(category)
        If list.Count > 0 Then
            Dim last As XmlNode = list(list.Count - 1)
            last.ParentNode.InsertAfter(element, last)
        Else
            _doc.DocumentElement.AppendChild(element)
        End If

        _addItem = category & "-" & txName.Text.Trim
        _isSaved = True
        Me.Close()
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Me.Close()
    End Sub
End Class
