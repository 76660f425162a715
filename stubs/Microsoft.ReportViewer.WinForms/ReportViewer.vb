' A stand-in for the ReportViewer control library (Microsoft.Reporting.WinForms), written for
' this project. It lays out no report: RefreshReport shows the rows of each data source it was
' handed in a plain grid.
Imports System.Collections.ObjectModel
Imports System.Windows.Forms

Namespace Microsoft.Reporting.WinForms

    Public Class ReportDataSource
        Private _name As String
        Private _value As Object

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal dataSourceValue As Object)
            _name = name
            _value = dataSourceValue
        End Sub

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        ''' <summary>
        ''' The rows: a DataTable, a BindingSource or a list of objects (one row each, one column
        ''' per public property).
        ''' </summary>
        Public Property Value() As Object
            Get
                Return _value
            End Get
            Set(ByVal v As Object)
                _value = v
            End Set
        End Property
    End Class

    ''' <summary>Add, Clear, Remove, Count and Item(index) come from Collection.</summary>
    Public Class ReportDataSourceCollection
        Inherits Collection(Of ReportDataSource)
    End Class

    Public Class LocalReport
        Private _dataSources As New ReportDataSourceCollection
        Private _reportEmbeddedResource As String

        Public ReadOnly Property DataSources() As ReportDataSourceCollection
            Get
                Return _dataSources
            End Get
        End Property

        ''' <summary>The name of the report layout resource; kept, not read.</summary>
        Public Property ReportEmbeddedResource() As String
            Get
                Return _reportEmbeddedResource
            End Get
            Set(ByVal value As String)
                _reportEmbeddedResource = value
            End Set
        End Property
    End Class

    Public Class ReportViewer
        Inherits UserControl

        Private _localReport As New LocalReport

        Public ReadOnly Property LocalReport() As LocalReport
            Get
                Return _localReport
            End Get
        End Property

        ''' <summary>
        ''' Replaces what the control shows with one read-only grid per data source, stacked in
        ''' equal shares of the height, in the order of LocalReport.DataSources.
        ''' </summary>
        Public Sub RefreshReport()
            Dim sources As ReportDataSourceCollection = _localReport.DataSources
            Dim layout As New TableLayoutPanel
            layout.Dock = DockStyle.Fill
            layout.ColumnCount = 1
            layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
            layout.RowCount = sources.Count
            For i As Integer = 0 To sources.Count - 1
                layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F / sources.Count))
                Dim grid As New DataGridView
                grid.Name = sources(i).Name
                grid.Dock = DockStyle.Fill
                grid.ReadOnly = True
                grid.AllowUserToAddRows = False
                grid.AllowUserToDeleteRows = False
                grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
                grid.DataSource = sources(i).Value
                layout.Controls.Add(grid, 0, i)
            Next
            Me.SuspendLayout()
            While Me.Controls.Count > 0
                Dim old As Control = Me.Controls(0)
                Me.Controls.RemoveAt(0)
                old.Dispose()
            End While
            Me.Controls.Add(layout)
            Me.ResumeLayout()
        End Sub
    End Class

End Namespace
