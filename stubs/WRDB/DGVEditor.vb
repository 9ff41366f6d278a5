' Stand-in for the WRDB library's Controls.DGVEditor, which cannot be had: sets up the
' DataGridView it is given (headings, rows, virtual mode, column formats, read-only columns and
' equal column widths).
Namespace WRDB.Controls

    Public Class DGVEditor

        Public Enum enumColumnTypes
            [Text] = 0
            ComboBox = 1
            DateTime = 2
        End Enum

        ''' <summary>Sets a column's ReadOnly flag through ReadOnlyColumn(col) = value.</summary>
        Public Class ColumnFlags
            Private ReadOnly dgv As DataGridView
            Friend Sub New(dgv As DataGridView)
                Me.dgv = dgv
            End Sub
            Default Public Property Item(Column As Integer) As Boolean
                Get
                    Return dgv.Columns(Column).ReadOnly
                End Get
                Set(value As Boolean)
                    dgv.Columns(Column).ReadOnly = value
                End Set
            End Property
        End Class

        Public ReadOnly Property DataGridView As DataGridView

        Public Sub New(dgv As DataGridView, Optional ContextMenu As Object = Nothing, Optional ToolStrip As Object = Nothing, Optional StatusLabel As Object = Nothing)
            _DataGridView = dgv
        End Sub

        ''' <summary>Replaces the columns with one per "~"-separated heading and sets the row count;
        ''' rows are added by the caller, not the user.</summary>
        Public Sub SetHeadings(Headings As String, Optional Sortable As Boolean = False, Optional NumRows As Integer = 0, Optional VirtualMode As Boolean = False)
            With DataGridView
                .Columns.Clear()
                .AllowUserToAddRows = False
                .VirtualMode = VirtualMode
                For Each heading As String In Headings.Split("~"c)
                    Dim col As New DataGridViewTextBoxColumn With {.HeaderText = heading, .Name = heading}
                    col.SortMode = If(Sortable, DataGridViewColumnSortMode.Automatic, DataGridViewColumnSortMode.NotSortable)
                    .Columns.Add(col)
                Next
                .RowCount = NumRows
            End With
        End Sub

        ''' <summary>Makes a column hold date-times, or a drop-down list of Items.</summary>
        Public Sub SetColumnFormat(ColumnType As enumColumnTypes, Column As Integer, Optional Items As List(Of String) = Nothing)
            Dim old As DataGridViewColumn = DataGridView.Columns(Column)
            Select Case ColumnType
                Case enumColumnTypes.DateTime
                    old.ValueType = GetType(Date)
                    old.DefaultCellStyle.Format = "MM/dd/yyyy HH:mm"
                Case enumColumnTypes.ComboBox
                    Dim col As New DataGridViewComboBoxColumn With {.HeaderText = old.HeaderText, .Name = old.Name, .SortMode = old.SortMode}
                    col.Items.AddRange(Items.ToArray)
                    DataGridView.Columns.RemoveAt(Column)
                    DataGridView.Columns.Insert(Column, col)
            End Select
        End Sub

        Public ReadOnly Property ReadOnlyColumn As ColumnFlags
            Get
                Return New ColumnFlags(DataGridView)
            End Get
        End Property

        Public Sub set_ReadOnlyColumn(Column As Integer, Value As Boolean)
            ReadOnlyColumn(Column) = Value
        End Sub

        ''' <summary>Sizes columns FirstCol to LastCol by Mode, then gives all of them the widest
        ''' width, at least that of SampleText.</summary>
        Public Sub AutoResizeColumnsEqual(FirstCol As Integer, LastCol As Integer, Mode As DataGridViewAutoSizeColumnMode, Optional SampleText As String = "")
            Dim width As Integer = 0
            If SampleText <> "" Then width = TextRenderer.MeasureText(SampleText, DataGridView.Font).Width
            For c As Integer = FirstCol To LastCol
                DataGridView.AutoResizeColumn(c, Mode)
                width = Math.Max(width, DataGridView.Columns(c).Width)
            Next
            For c As Integer = FirstCol To LastCol
                DataGridView.Columns(c).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                DataGridView.Columns(c).Width = width
            Next
        End Sub

    End Class

End Namespace
