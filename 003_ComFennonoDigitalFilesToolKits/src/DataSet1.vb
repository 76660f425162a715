''' <summary>
''' The rows of the check-log query (Query.vb): table DataTable1, handed to the report as
''' DataSet1_DataTable1.
''' </summary>
Public Class DataSet1
    Inherits DataSet

    Private _DataTable1 As DataTable1DataTable

    Public Sub New()
        MyBase.New("DataSet1")
        _DataTable1 = New DataTable1DataTable
        Me.Tables.Add(_DataTable1)
    End Sub

    Public ReadOnly Property DataTable1 As DataTable1DataTable
        Get
            Return _DataTable1
        End Get
    End Property

    Public Class DataTable1DataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("DataTable1")
            Me.Columns.Add("FileName", GetType(String))
            Me.Columns.Add("Date", GetType(String))
            Me.Columns.Add("Result", GetType(String))
        End Sub
    End Class
End Class
