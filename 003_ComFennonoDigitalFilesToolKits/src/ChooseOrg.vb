' Lets the user pick an organisation by full name. Load reads every row of Orgs into OrgTable and
' offers the names as autocomplete. The OK button then matches the typed text exactly against that
' table. Only a match sets OrgID and closes with DialogResult.OK, so callers should check the
' result before reading OrgID.
Imports Com.Fennono.DigitalFilesToolKits.DataAcess
Public Class ChooseOrg
    Dim acsc As New AutoCompleteStringCollection()
    Dim OrgTable As DataTable
    Dim _OrgID As Integer
    Dim _OrgFullName As String
    ''' <summary>
    ''' The name passed in is used only to prefill the text box on Load.
    ''' </summary>
    Public Sub New(ByVal OrgFullName As String)
        _OrgFullName = OrgFullName
        ' 此為設計工具所需的呼叫。
        InitializeComponent()

    End Sub

    Private Sub ChooseOrg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        OrgTable = CommonDB.ExecuteSelectQuery("Select OrgID,OrgCode,OrgFullName from Orgs")

        For intRowIndex As Integer = 0 To OrgTable.Rows.Count() - 1
            acsc.Add(OrgTable.Rows(intRowIndex).Item("OrgFullName").ToString())
        Next
        Me.textBoxOrgFullName.AutoCompleteCustomSource = acsc
        Me.textBoxOrgFullName.Text = _OrgFullName
    End Sub

    Private Sub button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles button1.Click
        Dim Row() As DataRow
        ' Single quotes are doubled so the text stays one literal in the DataTable filter; for
        ' example, A'B becomes OrgFullName='A''B'.
        Row = OrgTable.Select(String.Format("OrgFullName='{0}'", Me.textBoxOrgFullName.Text.Replace("'", "''")))

        If Row.Length = 0 Then
            MessageBox.Show("請從清單選擇機關全銜", "系統提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else

            ' If several rows share a full name, the first matching row wins.
            _OrgID = Integer.Parse(Row(0).Item("OrgID").ToString())
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()

        End If
    End Sub

    Public ReadOnly Property OrgID() As Integer
        Get
            Return _OrgID
        End Get
    End Property

    ''' <summary>
    ''' Reads the text box directly, so it returns whatever was typed even after Cancel.
    ''' </summary>
    Public ReadOnly Property OrgFullName As String
        Get
            Return Me.textBoxOrgFullName.Text
        End Get
    End Property
    Private Sub button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
