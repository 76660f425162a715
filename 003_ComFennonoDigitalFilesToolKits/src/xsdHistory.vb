''' <summary>
''' The history records of the appraisal runs: one table DT, shown in dg1/dg2, written to
''' HistoryDT.xml and to the HistoryInfo table.
''' </summary>
Public Class xsdHistory
    Inherits DataSet

    Private _DT As DTDataTable

    ''' <summary>
    ''' Names the set "xsdHistory" and adds its single DT table, so DT and Tables("DT") give the
    ''' same instance.
    ''' </summary>
    Public Sub New()
        MyBase.New("xsdHistory")
        _DT = New DTDataTable
        Me.Tables.Add(_DT)
    End Sub

    Public ReadOnly Property DT As DTDataTable
        Get
            Return _DT
        End Get
    End Property

    ''' <summary>
    ''' Nine columns: NUM and both amounts are Integer, CHECK is Boolean, and the date and range
    ''' columns are strings, so they sort and compare as text, not as dates.
    ''' </summary>
    Public Class DTDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("DT")
            Me.Columns.Add("NUM", GetType(Integer))
            Me.Columns.Add("HistoryItem", GetType(String))
            Me.Columns.Add("HistoryPlanNo", GetType(String))
            Me.Columns.Add("HistoryDate", GetType(String))
            Me.Columns.Add("HistoryRangeS", GetType(String))
            Me.Columns.Add("HistoryRangeE", GetType(String))
            Me.Columns.Add("HistoryOnLineAmount", GetType(Integer))
            Me.Columns.Add("HistoryPaperAmount", GetType(Integer))
            Me.Columns.Add("CHECK", GetType(Boolean))
        End Sub

        ''' <summary>
        ''' Equal to Rows.Count, which includes rows marked deleted until AcceptChanges is called.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
    End Class
End Class
