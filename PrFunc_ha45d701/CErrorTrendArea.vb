Imports IksDtmPrivateFunctions.MConst

''' <summary>
''' Draws the error trend: a row a flag with its name, and a column a reading, filled in the colour
''' of the flag's kind where the flag is set. The x axis shows block numbers or time stamps.
''' XScale is the number of readings shown (0 or less: all), XValue the first one shown. The mouse
''' wheel zooms and the scroll bar scrolls; both raise ScaleChanged with the new scale and value,
''' and the owner sets them back through XScale and XValue.
''' </summary>
<CLSCompliant(False)> _
Public Class CErrorTrendArea
    Inherits System.Windows.Forms.UserControl

    Private Const NAME_WIDTH As Integer = 220
    Private Const AXIS_HEIGHT As Integer = 34

    ''' <summary>
    ''' Set only by DrawErrorTrends. TimeStamps gives the number of readings and ErrorTrends gives
    ''' the rows. OnPaint draws nothing while ErrorTrends is Nothing.
    ''' </summary>
    Private m_ErrorTrends As IErrorTrend.st_ErrorTrendCollection
    Private m_Mode As eAxisMode = eAxisMode.eam_Blocknumber
    Private m_BlockAlign As eBlockAlign = eBlockAlign.eba_AlignNumbersMiddle
    ''' <summary>
    ''' A value of 0 or less means all readings are shown. Neither this field nor m_XValue is
    ''' clamped when set; GetView clamps them each time they are used.
    ''' </summary>
    Private m_XScale As Double
    Private m_XValue As Double
    Private m_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator
    Private WithEvents m_ScrollBar As New HScrollBar

    Public Event ScaleChanged(ByVal a_Scale As Double, ByVal a_Value As Double)

    Public Sub New()
        m_ScrollBar.Dock = DockStyle.Bottom
        Controls.Add(m_ScrollBar)
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
    End Sub

    Public Property BlockAlign() As eBlockAlign
        Get
            Return m_BlockAlign
        End Get
        Set(ByVal value As eBlockAlign)
            m_BlockAlign = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The setter raises no event, so an owner that writes back the values from ScaleChanged does
    ''' not start a loop.
    ''' </summary>
    Public Property XScale() As Double
        Get
            Return m_XScale
        End Get
        Set(ByVal value As Double)
            m_XScale = value
            UpdateScrollBar()
        End Set
    End Property

    Public Property XValue() As Double
        Get
            Return m_XValue
        End Get
        Set(ByVal value As Double)
            m_XValue = value
            UpdateScrollBar()
        End Set
    End Property

    Public Sub setMode(ByVal a_Mode As eAxisMode)
        m_Mode = a_Mode
        Invalidate()
    End Sub

    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        m_Translator = a_Translator
        Invalidate()
    End Sub

    Public Sub DrawErrorTrends(ByVal a_ErrorTrends As IErrorTrend.st_ErrorTrendCollection)
        m_ErrorTrends = a_ErrorTrends
        UpdateScrollBar()
    End Sub

    Private ReadOnly Property ReadingCount() As Integer
        Get
            Return If(m_ErrorTrends.TimeStamps Is Nothing, 0, m_ErrorTrends.TimeStamps.Length)
        End Get
    End Property

    ''' <summary>The readings shown: the first index and the count.</summary>
    Private Sub GetView(ByRef a_First As Integer, ByRef a_Count As Integer)
        ' With 100 readings, XScale 30 and XValue 90, the count is 30 and the first index is
        ' Min(90, 70) = 70. With XScale 0, the count is 100 and the first index is 0.
        a_Count = If(m_XScale > 0, Math.Min(CInt(m_XScale), ReadingCount), ReadingCount)
        a_First = Math.Max(0, Math.Min(CInt(m_XValue), ReadingCount - a_Count))
    End Sub

    Private Sub UpdateScrollBar()
        Dim l_First, l_Count As Integer
        GetView(l_First, l_Count)
        ' With Maximum at ReadingCount - 1 and LargeChange at the count, the highest value a user
        ' can scroll to is ReadingCount - count. With 100 readings and 30 shown, that is 70, the
        ' same limit GetView applies.
        m_ScrollBar.Maximum = Math.Max(0, ReadingCount - 1)
        m_ScrollBar.LargeChange = Math.Max(1, l_Count)
        m_ScrollBar.Value = l_First
        Invalidate()
    End Sub

    ''' <summary>Shows a_Factor times as many readings as now, at least one.</summary>
    Private Sub Zoom(ByVal a_Factor As Double)
        Dim l_First, l_Count As Integer
        GetView(l_First, l_Count)
        ' The first index is kept and only the owner applies the new scale. Math.Round rounds to
        ' even, so from 1 reading a factor of 0.5 gives 0, which is raised to 1. With no readings,
        ' the count is taken as 1, so zooming out gives 2.
        RaiseEvent ScaleChanged(Math.Max(1, Math.Round(Math.Max(1, l_Count) * a_Factor)), l_First)
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        ' A positive delta halves the readings shown, which zooms in. A negative delta doubles
        ' them.
        Zoom(If(e.Delta > 0, 0.5, 2.0))
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        MyBase.OnMouseEnter(e)
        ' Takes focus on entry so that wheel messages reach this control without a click.
        Focus()
    End Sub

    Private Sub m_ScrollBar_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles m_ScrollBar.Scroll
        Dim l_First, l_Count As Integer
        GetView(l_First, l_Count)
        ' The scroll bar position only counts once the owner writes it back through XValue.
        ' Comparing with the current first index means a position already shown raises no event.
        If e.NewValue <> l_First Then RaiseEvent ScaleChanged(m_XScale, e.NewValue)
    End Sub

    ''' <summary>
    ''' Any flag kind not listed here is drawn in green.
    ''' </summary>
    Private Shared Function FlagBrush(ByVal a_Type As eFlagType) As Brush
        Select Case a_Type
            Case eFlagType.eft_Error : Return Brushes.Red
            Case eFlagType.eft_Warning_OOR : Return Brushes.Orange
            Case eFlagType.eft_Warning_Maintenance : Return Brushes.RoyalBlue
            Case Else : Return Brushes.ForestGreen
        End Select
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If m_ErrorTrends.ErrorTrends Is Nothing Then Exit Sub
        Dim l_Graphics As Graphics = e.Graphics
        Dim l_Rows As Integer = m_ErrorTrends.ErrorTrends.Length
        ' The height is at least one pixel per row, so each row gets some space. With many rows,
        ' the plot can then run past the client area.
        Dim l_Plot As New Rectangle(NAME_WIDTH, 0, Math.Max(1, ClientSize.Width - NAME_WIDTH - 4), _
                                    Math.Max(l_Rows, ClientSize.Height - m_ScrollBar.Height - AXIS_HEIGHT))
        Dim l_RowHeight As Single = CSng(l_Plot.Height / l_Rows)
        Dim l_First, l_Count As Integer
        GetView(l_First, l_Count)
        ' For example, a 600-pixel plot showing 30 readings gives 20-pixel columns.
        Dim l_Column As Single = CSng(l_Plot.Width / Math.Max(1, l_Count))

        ' The text is 0.6 of the row height, kept between 5 and 8 points. For example, 10-pixel
        ' rows give a 6-point font.
        Using l_Font As New Font(Font.FontFamily, Math.Max(5.0F, Math.Min(8.0F, l_RowHeight * 0.6F)))
            For l_Row As Integer = 0 To l_Rows - 1
                Dim l_Trend As IErrorTrend.st_ErrorTrend = m_ErrorTrends.ErrorTrends(l_Row)
                Dim l_Y As Single = l_Row * l_RowHeight
                l_Graphics.DrawString(l_Trend.Name, l_Font, Brushes.Black, 2, l_Y)
                l_Graphics.DrawLine(Pens.Gainsboro, 0, l_Y + l_RowHeight, l_Plot.Right, l_Y + l_RowHeight)
                For l_Index As Integer = l_First To l_First + l_Count - 1
                    ' A reading past the end of this row's Values is left empty.
                    If l_Trend.Values IsNot Nothing AndAlso l_Index < l_Trend.Values.Length AndAlso l_Trend.Values(l_Index) Then
                        ' Subtracting 1 from the width and 2 from the height leaves gaps between
                        ' cells. The minimum width of 1 keeps set flags visible in dense views.
                        l_Graphics.FillRectangle(FlagBrush(l_Trend.Type), l_Plot.Left + (l_Index - l_First) * l_Column, l_Y + 1, Math.Max(1.0F, l_Column - 1), l_RowHeight - 2)
                    End If
                Next
            Next
            l_Graphics.DrawRectangle(Pens.Gray, l_Plot.Left, 0, l_Plot.Width, l_Plot.Height)

            ' Axis labels: one about every 70 pixels, placed by BlockAlign under their column.
            Dim l_Step As Integer = Math.Max(1, CInt(Math.Ceiling(70 / l_Column)))
            For l_Index As Integer = l_First To l_First + l_Count - 1 Step l_Step
                ' Block numbers count from 1. Time mode indexes TimeStamps directly with the
                ' reading index.
                Dim l_Label As String = If(m_Mode = eAxisMode.eam_Time, m_ErrorTrends.TimeStamps(l_Index).ToString("HH:mm:ss"), (l_Index + 1).ToString)
                Dim l_X As Single = l_Plot.Left + (l_Index - l_First) * l_Column
                ' Middle alignment centres the label within its column. Otherwise the label starts
                ' at the column's left edge.
                If m_BlockAlign = eBlockAlign.eba_AlignNumbersMiddle Then l_X += (l_Column - l_Graphics.MeasureString(l_Label, l_Font).Width) / 2
                l_Graphics.DrawString(l_Label, l_Font, Brushes.Black, l_X, l_Plot.Bottom + 2)
            Next
            If m_Translator IsNot Nothing Then
                Dim l_Title As String = m_Translator.GetEntry(If(m_Mode = eAxisMode.eam_Time, "cpt_Time", "cpt_BlockNumber"))
                ' The title goes below the name column, on the same line as the axis labels.
                l_Graphics.DrawString(l_Title, l_Font, Brushes.Black, 2, l_Plot.Bottom + 2)
            End If
        End Using
    End Sub

End Class
