' Stand-in for the HTMLBuilder library, which cannot be had: builds the HTML of a report (font
' block, paragraphs, tables with heading rows, spanning cells) and returns it from ToString.
Imports System.Text

Namespace HTMLBuilder

    Public Class clsHTMLBuilder

        Public Enum enumFontSize
            Font_1 = 1
            Font_2
            Font_3
            Font_4
            Font_5
            Font_6
            Font_7
        End Enum

        Public Enum enumColors
            Black
            White
            LightGray
        End Enum

        Public Enum enumAlign
            Left
            Center
            Right
        End Enum

        Public Enum enumWidthUnits
            Pixels
            Percent
        End Enum

        Public Enum enumBorderStyle
            None
            NarrowBox
        End Enum

        Public Enum enumDividerStyle
            None
            All
        End Enum

        Private ReadOnly html As New StringBuilder
        ''' <summary>Columns declared by AppendTableColumn, written as a heading row before the first body row.</summary>
        Private ReadOnly columns As New List(Of String)
        ''' <summary>Alignment of the body cells of each declared column.</summary>
        Private ReadOnly columnAligns As New List(Of enumAlign)
        Private cellIndex As Integer

        Private Shared Function Align(value As enumAlign) As String
            Return value.ToString.ToLower
        End Function

        Private Shared Function Width(value As Integer, units As enumWidthUnits) As String
            If value = 0 Then Return ""
            Return $" width=""{value}{If(units = enumWidthUnits.Percent, "%", "")}"""
        End Function

        Private Shared Function Encode(text As String) As String
            Return Net.WebUtility.HtmlEncode(text)
        End Function

        Public Sub AppendFont(Size As enumFontSize, Color As enumColors)
            html.Append($"<font size=""{CInt(Size)}"" color=""{Color.ToString.ToLower}"">")
        End Sub

        Public Sub AppendFontEnd()
            html.Append("</font>")
        End Sub

        Public Sub AppendPara(Alignment As enumAlign, Text As String)
            html.Append($"<p align=""{Align(Alignment)}"">{Encode(Text)}</p>")
        End Sub

        Public Sub AppendTable(TableWidth As Integer, Units As enumWidthUnits, Border As enumBorderStyle, BorderWidth As Integer, Divider As enumDividerStyle, Alignment As enumAlign)
            columns.Clear()
            columnAligns.Clear()
            Dim b As Integer = If(Border = enumBorderStyle.None, 0, BorderWidth)
            Dim rules As String = If(Divider = enumDividerStyle.None, "none", "all")
            html.Append($"<table align=""{Align(Alignment)}"" border=""{b}"" rules=""{rules}"" cellpadding=""3""{Width(TableWidth, Units)}>")
        End Sub

        Public Sub AppendTableEnd()
            FlushColumns()
            html.Append("</table>")
        End Sub

        Private Shared Function Heading(Text As String, ColSpan As Integer, RowSpan As Integer, CellWidth As Integer, Units As enumWidthUnits, ForeColor As enumColors, BackColor As enumColors, Optional Alignment As String = "") As String
            Dim spans As String = If(ColSpan > 1, $" colspan=""{ColSpan}""", "") & If(RowSpan > 1, $" rowspan=""{RowSpan}""", "")
            If Alignment <> "" Then spans = $" align=""{Alignment}""" & spans
            Return $"<th{spans}{Width(CellWidth, Units)} style=""color:{ForeColor.ToString.ToLower};background-color:{BackColor.ToString.ToLower}"">{Encode(Text)}</th>"
        End Function

        ''' <summary>Declares a column: its heading joins the heading row written before the first body row.</summary>
        Public Sub AppendTableColumn(Text As String, HeadingAlign As enumAlign, CellAlign As enumAlign, ColumnWidth As Integer, Units As enumWidthUnits, ForeColor As enumColors, BackColor As enumColors)
            columns.Add(Heading(Text, 1, 1, ColumnWidth, Units, ForeColor, BackColor, Align(HeadingAlign)))
            columnAligns.Add(CellAlign)
        End Sub

        Public Sub AppendTableColumnHeading(Text As String, ColSpan As Integer, RowSpan As Integer, CellWidth As Integer, Units As enumWidthUnits, ForeColor As enumColors, BackColor As enumColors)
            html.Append(Heading(Text, ColSpan, RowSpan, CellWidth, Units, ForeColor, BackColor))
        End Sub

        Private Sub FlushColumns()
            If columns.Count = 0 Then Return
            html.Append("<tr>" & String.Concat(columns) & "</tr>")
            columns.Clear()
        End Sub

        Public Sub AppendTableRow()
            FlushColumns()
            html.Append("<tr>")
            cellIndex = 0
        End Sub

        ''' <summary>Appends a whole row, one cell per value.</summary>
        Public Sub AppendTableRow(ParamArray Cells() As String)
            AppendTableRow()
            For Each cell As String In Cells
                AppendTableCell(cell)
            Next
            AppendTableRowEnd()
        End Sub

        Public Sub AppendTableRowEnd()
            html.Append("</tr>")
        End Sub

        Public Sub AppendTableCell(Text As String)
            Dim a As enumAlign = If(cellIndex < columnAligns.Count, columnAligns(cellIndex), enumAlign.Center)
            AppendTableCell(a, 1, 1, Text)
        End Sub

        Public Sub AppendTableCell(Alignment As enumAlign, Text As String)
            AppendTableCell(Alignment, 1, 1, Text)
        End Sub

        Public Sub AppendTableCell(Alignment As enumAlign, RowSpan As Integer, ColSpan As Integer, Text As String)
            Dim spans As String = If(ColSpan > 1, $" colspan=""{ColSpan}""", "") & If(RowSpan > 1, $" rowspan=""{RowSpan}""", "")
            html.Append($"<td align=""{Align(Alignment)}""{spans}>{Encode(Text)}</td>")
            cellIndex += ColSpan
        End Sub

        Public Overrides Function ToString() As String
            Return "<html><body>" & html.ToString & "</body></html>"
        End Function

    End Class

End Namespace
