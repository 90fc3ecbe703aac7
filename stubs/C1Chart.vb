' Stand-in for the commercial chart control C1.Win.C1Chart.C1Chart (not served by any registry): a
' plain bar chart with the members CMeasurementValues uses. PropBag gives the labels and the first
' bar values; the header text, the labels and the bar values (0 to 100) can then be set, and the
' chart draws the header on top and one horizontal bar a value with its label beside it.
Imports System.ComponentModel
Imports System.Xml

Namespace C1.Win.C1Chart

    Public Class Title
        Private ReadOnly m_Owner As Control
        Private m_Text As String = ""
        Private m_Visible As Boolean

        Friend Sub New(ByVal a_Owner As Control)
            m_Owner = a_Owner
        End Sub

        Public Property Text() As String
            Get
                Return m_Text
            End Get
            Set(ByVal value As String)
                m_Text = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal value As Boolean)
                m_Visible = value
                m_Owner.Invalidate()
            End Set
        End Property
    End Class

    Public Class ChartLabel
        Inherits Title

        Friend Sub New(ByVal a_Owner As Control, ByVal a_Text As String)
            MyBase.New(a_Owner)
            Text = a_Text
        End Sub
    End Class

    Public Class ChartLabels
        Public ReadOnly LabelsCollection As New List(Of ChartLabel)
    End Class

    Public Class ChartDataSeries
        Private ReadOnly m_Owner As Control
        Friend ReadOnly Values As New List(Of Double)

        Friend Sub New(ByVal a_Owner As Control)
            m_Owner = a_Owner
        End Sub

        Public Property Y(ByVal a_Index As Integer) As Double
            Get
                Return Values(a_Index)
            End Get
            Set(ByVal value As Double)
                Values(a_Index) = value
                m_Owner.Invalidate()
            End Set
        End Property
    End Class

    Public Class ChartData
        Public ReadOnly SeriesList As New List(Of ChartDataSeries)
    End Class

    Public Class ChartGroup
        Public ReadOnly ChartData As New ChartData
    End Class

    Public Class ChartGroups
        Public ReadOnly Group0 As New ChartGroup
    End Class

    Public Class C1Chart
        Inherits Control
        Implements ISupportInitialize

        Public ReadOnly Header As Title
        Public ReadOnly ChartLabels As New ChartLabels
        Public ReadOnly ChartGroups As New ChartGroups
        Private m_PropBag As String = ""

        Public Sub New()
            Header = New Title(Me)
            ChartGroups.Group0.ChartData.SeriesList.Add(New ChartDataSeries(Me))
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
        End Sub

        ''' <summary>The chart's saved layout: its labels and the first series' Y values are taken.</summary>
        Public Property PropBag() As String
            Get
                Return m_PropBag
            End Get
            Set(ByVal value As String)
                ' Only the label texts and the first series' Y values are read from the layout
                ' XML, and the rest is ignored. C1Chart instead restores its whole saved layout
                ' from PropBag.
                m_PropBag = value
                Dim l_Doc As New XmlDocument
                l_Doc.LoadXml(value)
                ChartLabels.LabelsCollection.Clear()
                For Each l_Node As XmlNode In l_Doc.SelectNodes("//LabelsCollection/Label/Text")
                    ChartLabels.LabelsCollection.Add(New ChartLabel(Me, l_Node.InnerText))
                Next
                Dim l_Series As ChartDataSeries = ChartGroups.Group0.ChartData.SeriesList(0)
                l_Series.Values.Clear()
                Dim l_Y As XmlNode = l_Doc.SelectSingleNode("//DataSeriesSerializer/Y")
                If l_Y IsNot Nothing Then
                    For Each l_Value As String In l_Y.InnerText.Split(";"c)
                        l_Series.Values.Add(Double.Parse(l_Value, Globalization.CultureInfo.InvariantCulture))
                    Next
                End If
                Invalidate()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim l_Top As Integer = 4
            If Header.Visible Then
                e.Graphics.DrawString(Header.Text, Font, Brushes.Black, 4, l_Top)
                l_Top += Font.Height + 4
            End If
            Dim l_Values As List(Of Double) = ChartGroups.Group0.ChartData.SeriesList(0).Values
            If l_Values.Count = 0 Then Exit Sub
            ' Draws horizontal bars on a fixed scale of 0 to 100, clamping other values, whatever
            ' the layout says. C1Chart draws by its chart type and its axis settings.
            Dim l_Row As Integer = Math.Max(1, (ClientSize.Height - l_Top) \ l_Values.Count)
            Dim l_Width As Integer = ClientSize.Width - 8
            Using l_Bold As New Font(Font, FontStyle.Bold)
                For l_Index As Integer = 0 To l_Values.Count - 1
                    ' A value that is no number (NaN) is drawn as no bar.
                    Dim l_Bar As Integer = If(Double.IsNaN(l_Values(l_Index)), 0, CInt(Math.Min(100, Math.Max(0, l_Values(l_Index))) * l_Width / 100))
                    Dim l_Y As Integer = l_Top + l_Index * l_Row
                    e.Graphics.FillRectangle(Brushes.LightSkyBlue, 4, l_Y + 2, l_Bar, l_Row - 4)
                    If l_Index < ChartLabels.LabelsCollection.Count Then
                        e.Graphics.DrawString(ChartLabels.LabelsCollection(l_Index).Text, l_Bold, Brushes.Black, 8, l_Y + (l_Row - Font.Height) \ 2)
                    End If
                Next
            End Using
        End Sub
    End Class

End Namespace
