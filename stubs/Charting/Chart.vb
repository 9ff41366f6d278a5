' Stand-in for the Chart control of System.Windows.Forms.DataVisualization, which Mono does not
' implement: keeps the chart areas, legends and series that FenreTia sets and adds, and paints
' each series of the first chart area as a plain line of its points, scaled to the area, with
' the axis titles.
Imports System.ComponentModel
Imports System.Drawing

Namespace System.Windows.Forms.DataVisualization.Charting

    Public Enum ChartDashStyle
        NotSet
        Dash
        Dot
        Solid
    End Enum

    Public Enum TickMarkStyle
        None
        AcrossAxis
    End Enum

    Public Enum MarkerStyle
        None
    End Enum

    Public Enum SeriesChartType
        Line
    End Enum

    Public Enum ChartValueType
        Auto
        [DateTime]
    End Enum

    Public Enum DateTimeIntervalType
        Auto
    End Enum

    Public Class Grid
        Public Property Enabled As Boolean = True
        Public Property LineDashStyle As ChartDashStyle
        Public Property LineColor As Color
    End Class

    Public Class TickMark
        Public Property TickMarkStyle As TickMarkStyle
    End Class

    Public Class LabelStyle
        Public Property Font As Font
    End Class

    Public Class AxisScaleView
        Public Property Zoomable As Boolean
    End Class

    Public Class Axis
        Public Property Title As String = ""
        Public Property TitleFont As Font
        Public ReadOnly Property MajorGrid As New Grid
        Public ReadOnly Property MinorGrid As New Grid With {.Enabled = False}
        Public ReadOnly Property MajorTickMark As New TickMark
        Public ReadOnly Property MinorTickMark As New TickMark
        Public Property LabelStyle As New LabelStyle
        Public ReadOnly Property ScaleView As New AxisScaleView
        Public Property IntervalType As DateTimeIntervalType
    End Class

    Public Class ChartArea
        Public Property Name As String = ""
        Public ReadOnly Property AxisX As New Axis
        Public ReadOnly Property AxisY As New Axis
        Public Property BackColor As Color = Color.White
        Public Property BorderDashStyle As ChartDashStyle
        Public Property BorderColor As Color = Color.Black
    End Class

    Public Class Legend
        Public Property Name As String = ""
    End Class

    Public Class DataPoint
        Public Property XValue As Double
        Public Property YValues As Double()
    End Class

    Public Class DataPointCollection
        Inherits List(Of DataPoint)

        ''' <summary>Adds a point; a date X is kept as an OLE automation date, as the real chart does.</summary>
        Public Sub AddXY(XValue As Object, YValue As Object)
            Dim x As Double = If(TypeOf XValue Is Date, CDate(XValue).ToOADate, Convert.ToDouble(XValue))
            Add(New DataPoint With {.XValue = x, .YValues = {Convert.ToDouble(YValue)}})
        End Sub
    End Class

    Public Class Series
        Public Sub New()
        End Sub
        Public Sub New(Name As String)
            Me.Name = Name
        End Sub
        Public Property Name As String = ""
        Public Property ChartArea As String = ""
        Public Property Legend As String = ""
        Public Property MarkerStyle As MarkerStyle
        Public Property ChartType As SeriesChartType
        Public Property XValueType As ChartValueType
        Public ReadOnly Property Points As New DataPointCollection
    End Class

    Public Class Chart
        Inherits Control
        Implements ISupportInitialize

        Public ReadOnly Property ChartAreas As New List(Of ChartArea)
        Public ReadOnly Property Legends As New List(Of Legend)
        Public ReadOnly Property Series As New List(Of Series)

        Public Sub New()
            DoubleBuffered = True
            BackColor = Color.White
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>Axis ranges follow the points at every paint; this only asks for one.</summary>
        Public Sub ResetAutoValues()
            Invalidate()
        End Sub

        ''' <summary>
        ''' Paints only the first chart area, with no gridlines, tick marks, axis labels, legends or
        ''' markers, unlike the real Chart, which draws every area with these.
        ''' </summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If ChartAreas.Count = 0 Then Return
            Dim area As ChartArea = ChartAreas(0)
            Dim g As Graphics = e.Graphics
            Dim plot As New Rectangle(60, 10, Math.Max(1, Width - 80), Math.Max(1, Height - 60))
            Using back As New SolidBrush(area.BackColor), border As New Pen(area.BorderColor)
                g.FillRectangle(back, plot)
                g.DrawRectangle(border, plot)
            End Using
            ' Title fonts handed in by the program stay the program's; without one the control's own Font is used.
            TextRenderer.DrawText(g, area.AxisX.Title, If(area.AxisX.TitleFont, Font), New Rectangle(plot.Left, plot.Bottom + 25, plot.Width, 25), ForeColor)
            Using sf As New StringFormat With {.Alignment = StringAlignment.Center}
                Dim state = g.Save()
                g.TranslateTransform(5, plot.Top + plot.Height / 2.0F)
                g.RotateTransform(-90)
                g.DrawString(area.AxisY.Title, If(area.AxisY.TitleFont, Font), Brushes.Black, 0, 0, sf)
                g.Restore(state)
            End Using
            Dim points = Series.Where(Function(s) s.ChartArea = "" OrElse s.ChartArea = area.Name).SelectMany(Function(s) s.Points).ToList
            If points.Count = 0 Then Return
            ' Axes span exactly the smallest to the largest point values, whereas the real Chart
            ' rounds its automatic ranges out to label intervals.
            Dim xMin As Double = points.Min(Function(p) p.XValue), xMax As Double = points.Max(Function(p) p.XValue)
            Dim yMin As Double = points.Min(Function(p) p.YValues(0)), yMax As Double = points.Max(Function(p) p.YValues(0))
            If xMax = xMin Then xMax = xMin + 1
            If yMax = yMin Then yMax = yMin + 1
            TextRenderer.DrawText(g, yMax.ToString("G4"), Font, New Point(2, plot.Top), ForeColor)
            TextRenderer.DrawText(g, yMin.ToString("G4"), Font, New Point(2, plot.Bottom - 12), ForeColor)
            For Each s As Series In Series.Where(Function(x) x.Points.Count > 1)
                Dim pts = s.Points.Select(Function(p) New PointF(CSng(plot.Left + (p.XValue - xMin) / (xMax - xMin) * plot.Width),
                                                                 CSng(plot.Bottom - (p.YValues(0) - yMin) / (yMax - yMin) * plot.Height))).ToArray
                ' Every series is drawn in Pens.Blue, whereas the real Chart gives each series its
                ' own palette color.
                g.DrawLines(Pens.Blue, pts)
            Next
        End Sub

    End Class

End Namespace
