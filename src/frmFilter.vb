''' <summary>
''' Filters a table of segment or variable properties with a row filter over its columns (for
''' example "Name LIKE 'SEG*'" or "Units = 'mg/L'") and returns the matching names.
''' </summary>
Public Class frmFilter

    Private ReadOnly View As DataView

    Sub New(ByVal dt As DataTable)
        ' This call is required by the designer.
        InitializeComponent()

        View = New DataView(dt)
        dgFilter.DataSource = View
        lblColumns.Text = "Columns: " & String.Join(", ", dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
    End Sub

    Public Property FilterString As String
        Get
            Return txtFilter.Text
        End Get
        Set(value As String)
            txtFilter.Text = value
        End Set
    End Property

    ''' <summary>
    ''' The names of the rows that match the filter.
    ''' </summary>
    Public ReadOnly Property SelectedItems As List(Of String)
        Get
            Return View.Cast(Of DataRowView).Select(Function(r) CStr(r("Name"))).ToList
        End Get
    End Property

    Private Sub txtFilter_TextChanged(sender As Object, e As EventArgs) Handles txtFilter.TextChanged
        Try
            View.RowFilter = txtFilter.Text
            lblStatus.Text = StringFormat("{0} of {1} items match.", View.Count, View.Table.Rows.Count)
            btnOK.Enabled = True
        Catch ex As Exception
            lblStatus.Text = "Invalid filter: " & ex.Message
            btnOK.Enabled = False
        End Try
    End Sub

End Class
