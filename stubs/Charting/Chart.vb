' STAND-IN: a plain replacement for the framework's WinForms chart control
' (System.Windows.Forms.DataVisualization), which Mono does not implement. It holds only the
' members that frmChart calls, keeps the series and points it is given, and paints them plainly:
' the title, a legend of series names, stacked columns per X value, pie slices with their labels,
' and lines. It is no chart renderer: no axes styling, animation or tooltips.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace System.Windows.Forms.DataVisualization.Charting

    ''' <summary>
    ''' The real SeriesChartType has many more members and numbers them differently. Only these
    ''' three exist here.
    ''' </summary>
    Public Enum SeriesChartType
        Line
        StackedColumn
        Pie
    End Enum

    Public Enum ChartValueType
        Auto
        [String]
    End Enum

    Public Enum GradientStyle
        None
    End Enum

    Public Enum BorderSkinStyle
        None
    End Enum

    Public Class BorderSkin
        Public Property SkinStyle As BorderSkinStyle
    End Class

    Public Class ChartArea
        Public Property Name As String
    End Class

    Public Class Legend
        Public Property Name As String
    End Class

    ''' <summary>
    ''' The real DataPoint holds XValue as a Double and its Y values in a YValues array. This stub
    ''' keeps the X value as given and a single YValue.
    ''' </summary>
    Public Class DataPoint
        Public Property XValue As Object
        Public Property YValue As Double
        Public Property Label As String
    End Class

    ''' <summary>
    ''' A list that repaints its chart whenever it changes.
    ''' </summary>
    Public Class ChartCollection(Of T)
        Inherits Collection(Of T)

        Friend Owner As Chart

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As T)
            MyBase.InsertItem(index, item)
            Dim objSeries = TryCast(item, Series)
            If objSeries IsNot Nothing Then objSeries.Points.Owner = Owner
            If Owner IsNot Nothing Then Owner.Invalidate()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            If Owner IsNot Nothing Then Owner.Invalidate()
        End Sub
    End Class

    Public Class ChartAreaCollection
        Inherits ChartCollection(Of ChartArea)
        Public Overloads Function Add(ByVal name As String) As ChartArea
            Dim objItem As New ChartArea With {.Name = name}
            Add(objItem)
            Return objItem
        End Function
    End Class

    Public Class LegendCollection
        Inherits ChartCollection(Of Legend)
        Public Overloads Function Add(ByVal name As String) As Legend
            Dim objItem As New Legend With {.Name = name}
            Add(objItem)
            Return objItem
        End Function
    End Class

    ''' <summary>
    ''' Titles are plain strings here, whereas the real TitleCollection holds Title objects.
    ''' </summary>
    Public Class TitleCollection
        Inherits ChartCollection(Of String)
    End Class

    Public Class SeriesCollection
        Inherits ChartCollection(Of Series)
        Public Overloads Function Add(ByVal name As String) As Series
            Dim objItem As New Series With {.Name = name}
            Add(objItem)
            Return objItem
        End Function
    End Class

    Public Class DataPointCollection
        Inherits ChartCollection(Of DataPoint)
        Public Function AddXY(ByVal xValue As Object, ByVal yValue As Object) As Integer
            Add(New DataPoint With {.XValue = xValue, .YValue = Convert.ToDouble(yValue)})
            Return Count - 1
        End Function
    End Class

    Public Class Series
        Public Property Name As String
        Public Property ChartArea As String
        Public Property Legend As String
        Public Property ChartType As SeriesChartType
        Public Property XValueType As ChartValueType
        Public ReadOnly Property Points As New DataPointCollection
    End Class

    Public Class Chart
        Inherits Control
        Implements ISupportInitialize

        Private Shared ReadOnly Palette() As Color = {Color.SteelBlue, Color.Orange, Color.SeaGreen, Color.IndianRed, Color.MediumPurple, Color.Goldenrod, Color.Teal, Color.Sienna, Color.HotPink, Color.SlateGray}

        Public ReadOnly Property ChartAreas As New ChartAreaCollection
        Public ReadOnly Property Legends As New LegendCollection
        Public ReadOnly Property Series As New SeriesCollection
        Public ReadOnly Property Titles As New TitleCollection
        Public ReadOnly Property Annotations As New Collection(Of Object)
        Public ReadOnly Property BorderSkin As New BorderSkin
        Public Property BackGradientStyle As GradientStyle

        Public Sub New()
            Series.Owner = Me
            Titles.Owner = Me
            Legends.Owner = Me
            DoubleBuffered = True
            ResizeRedraw = True
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            Dim rectPlot As New Rectangle(60, 10, Width - 220, Height - 50)

            If Titles.Count > 0 Then
                Dim szTitle = g.MeasureString(Titles(0), Font)
                g.DrawString(Titles(0), Font, Brushes.Black, (Width - szTitle.Width) / 2, 5)
                rectPlot.Y += CInt(szTitle.Height) + 5
                rectPlot.Height -= CInt(szTitle.Height) + 5
            End If
            If rectPlot.Width < 10 OrElse rectPlot.Height < 10 Then Exit Sub

            ' Series names are always listed at the right, whether or not Legends holds any
            ' legend. The real chart draws only the legends in its Legends collection.
            For i As Integer = 0 To Series.Count - 1
                g.FillRectangle(New SolidBrush(Palette(i Mod Palette.Length)), rectPlot.Right + 20, rectPlot.Top + i * 18, 12, 12)
                g.DrawString(Series(i).Name, Font, Brushes.Black, rectPlot.Right + 36, rectPlot.Top + i * 18)
            Next

            Dim lstStacked = Series.Where(Function(s) s.ChartType = SeriesChartType.StackedColumn).ToList()
            For Each objSeries In Series.Where(Function(s) s.ChartType = SeriesChartType.Pie)
                PaintPie(g, objSeries, rectPlot)
            Next
            If lstStacked.Count > 0 Then PaintStacked(g, lstStacked, rectPlot)
            Dim intIndex As Integer = 0
            For Each objSeries In Series
                If objSeries.ChartType = SeriesChartType.Line AndAlso objSeries.Points.Count > 1 Then
                    PaintLine(g, objSeries, rectPlot, Palette(intIndex Mod Palette.Length))
                End If
                intIndex += 1
            Next
        End Sub

        Private Sub PaintPie(ByVal g As Graphics, ByVal objSeries As Series, ByVal rectPlot As Rectangle)
            Dim dblTotal = objSeries.Points.Where(Function(p) p.YValue > 0).Sum(Function(p) p.YValue)
            If dblTotal <= 0 Then Exit Sub
            Dim intSize = Math.Min(rectPlot.Width, rectPlot.Height) - 20
            Dim rectPie As New Rectangle(rectPlot.Left + (rectPlot.Width - intSize) \ 2, rectPlot.Top + (rectPlot.Height - intSize) \ 2, intSize, intSize)
            Dim sngStart As Single = -90
            For i As Integer = 0 To objSeries.Points.Count - 1
                Dim objPoint = objSeries.Points(i)
                If objPoint.YValue <= 0 Then Continue For
                Dim sngSweep = CSng(360 * objPoint.YValue / dblTotal)
                g.FillPie(New SolidBrush(Palette(i Mod Palette.Length)), rectPie, sngStart, sngSweep)
                g.DrawPie(Pens.White, rectPie, sngStart, sngSweep)
                Dim dblAngle = (sngStart + sngSweep / 2) * Math.PI / 180
                Dim strLabel = If(objPoint.Label, CStr(objPoint.XValue))
                Dim szLabel = g.MeasureString(strLabel, Font)
                g.DrawString(strLabel, Font, Brushes.Black,
                             CSng(rectPie.Left + intSize / 2 + Math.Cos(dblAngle) * intSize * 0.35 - szLabel.Width / 2),
                             CSng(rectPie.Top + intSize / 2 + Math.Sin(dblAngle) * intSize * 0.35 - szLabel.Height / 2))
                sngStart += sngSweep
            Next
        End Sub

        Private Sub PaintStacked(ByVal g As Graphics, ByVal lstSeries As List(Of Series), ByVal rectPlot As Rectangle)
            Dim lstX = lstSeries.SelectMany(Function(s) s.Points.Select(Function(p) CStr(p.XValue))).Distinct().ToList()
            If lstX.Count = 0 Then Exit Sub
            Dim dicUp As New Dictionary(Of String, Double)
            Dim dicDown As New Dictionary(Of String, Double)
            For Each strX In lstX
                dicUp(strX) = 0
                dicDown(strX) = 0
            Next
            For Each objSeries In lstSeries
                For Each objPoint In objSeries.Points
                    If objPoint.YValue >= 0 Then dicUp(CStr(objPoint.XValue)) += objPoint.YValue Else dicDown(CStr(objPoint.XValue)) += objPoint.YValue
                Next
            Next
            Dim dblMax = Math.Max(dicUp.Values.Max(), 0)
            Dim dblMin = Math.Min(dicDown.Values.Min(), 0)
            If dblMax = dblMin Then dblMax = dblMin + 1
            Dim dblScale = rectPlot.Height / (dblMax - dblMin)
            Dim sngZero = CSng(rectPlot.Bottom + dblMin * dblScale)

            g.DrawLine(Pens.Gray, rectPlot.Left, rectPlot.Top, rectPlot.Left, rectPlot.Bottom)
            g.DrawLine(Pens.Gray, rectPlot.Left, sngZero, rectPlot.Right, sngZero)
            g.DrawString(Format(dblMax, "#,0"), Font, Brushes.Black, 0, rectPlot.Top)
            g.DrawString(Format(dblMin, "#,0"), Font, Brushes.Black, 0, rectPlot.Bottom - Font.Height)

            Dim sngSlot = CSng(rectPlot.Width / lstX.Count)
            Dim sngBar = Math.Max(sngSlot * 0.7F, 1)
            For Each strX In lstX
                dicUp(strX) = 0
                dicDown(strX) = 0
            Next
            For intSeries As Integer = 0 To lstSeries.Count - 1
                Dim objBrush As New SolidBrush(Palette(Series.IndexOf(lstSeries(intSeries)) Mod Palette.Length))
                For Each objPoint In lstSeries(intSeries).Points
                    Dim strX = CStr(objPoint.XValue)
                    Dim sngLeft = rectPlot.Left + lstX.IndexOf(strX) * sngSlot + (sngSlot - sngBar) / 2
                    Dim dblBase = If(objPoint.YValue >= 0, dicUp(strX), dicDown(strX))
                    Dim sngY1 = CSng(sngZero - (dblBase + objPoint.YValue) * dblScale)
                    Dim sngY2 = CSng(sngZero - dblBase * dblScale)
                    g.FillRectangle(objBrush, sngLeft, Math.Min(sngY1, sngY2), sngBar, Math.Abs(sngY2 - sngY1))
                    If objPoint.YValue >= 0 Then dicUp(strX) += objPoint.YValue Else dicDown(strX) += objPoint.YValue
                Next
            Next

            Dim intStep = Math.Max(1, CInt(Math.Ceiling(lstX.Count * 80 / rectPlot.Width)))
            For i As Integer = 0 To lstX.Count - 1 Step intStep
                g.DrawString(lstX(i), Font, Brushes.Black, rectPlot.Left + i * sngSlot, rectPlot.Bottom + 4)
            Next
        End Sub

        ''' <summary>
        ''' Each line series is scaled to its own minimum and maximum, so lines share no Y scale
        ''' with each other or with the columns. In the real chart, the series of one chart area
        ''' share its axes.
        ''' </summary>
        Private Sub PaintLine(ByVal g As Graphics, ByVal objSeries As Series, ByVal rectPlot As Rectangle, ByVal clrLine As Color)
            Dim dblMax = objSeries.Points.Max(Function(p) p.YValue)
            Dim dblMin = objSeries.Points.Min(Function(p) p.YValue)
            If dblMax = dblMin Then dblMax = dblMin + 1
            Dim lstPoint = objSeries.Points.Select(Function(p, i) New PointF(CSng(rectPlot.Left + i * rectPlot.Width / (objSeries.Points.Count - 1)),
                                                                                CSng(rectPlot.Bottom - (p.YValue - dblMin) * rectPlot.Height / (dblMax - dblMin)))).ToArray()
            g.DrawLines(New Pen(clrLine, 2), lstPoint)
        End Sub

    End Class

End Namespace
