Partial Class CMeasurementValues
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
        If Not (m_TrendContainer Is Nothing) Then
            m_TrendContainer.OnControlClosed(MY_NAME)
            m_TrendContainer = Nothing
        End If
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.C1Chart1 = New C1.Win.C1Chart.C1Chart
        CType(Me.C1Chart1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'C1Chart1
        '
        Me.C1Chart1.BackColor = System.Drawing.Color.White
        Me.C1Chart1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1Chart1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.C1Chart1.ForeColor = System.Drawing.Color.Black
        Me.C1Chart1.Location = New System.Drawing.Point(0, 0)
        Me.C1Chart1.Name = "C1Chart1"
        Me.C1Chart1.PropBag = "<?xml version=""1.0""?><Chart2DPropBag Version=""1.0.20063.16228""><StyleCollectio" & _
            "n><NamedStyle Name=""Style5"" ParentName=""LabelStyleDefault"" StyleData=""Font=Micro" & _
            "soft Sans Serif, 8.25pt, style=Bold;"" /><NamedStyle Name=""Style4"" ParentName=""L" & _
            "abelStyleDefault"" StyleData=""Font=Microsoft Sans Serif, 8.25pt, style=Bold;"" />" & _
            "<NamedStyle Name=""Style7"" ParentName=""LabelStyleDefault"" StyleData=""Font=Micro" & _
            "soft Sans Serif, 8.25pt, style=Bold;"" /><NamedStyle Name=""Area.default"" ParentName" & _
            "=""Control"" StyleData=""Border=None,Transparent,1;AlignVert=Top;"" /><NamedStyle Na" & _
            "me=""Style3"" ParentName=""LabelStyleDefault"" StyleData=""Font=Microsoft Sans Serif" & _
            ", 8.25pt, style=Bold;"" /><NamedStyle Name=""Style2"" ParentName=""LabelStyleDefaul" & _
            "t"" StyleData=""Font=Microsoft Sans Serif, 8.25pt, style=Bold;"" /><NamedStyle Name" & _
            "=""Control"" ParentName=""Control.default"" StyleData=""Font=Microsoft Sans Serif, 8." & _
            "25pt;AlignVert=Center;Opaque=True;Rotation=Rotate0;ForeColor=Black;Border=None,Whi" & _
            "te,1;HatchStyle=None;Wrap=True;BackColor=White;"" /><NamedStyle Name=""AxisY2"" Pare" & _
            "ntName=""Area"" StyleData=""Rotation=Rotate0;AlignHorz=Center;AlignVert=Top;"" /><Na" & _
            "medStyle Name=""Footer"" ParentName=""Control"" StyleData=""Border=None,Transparent," & _
            "1;"" /><NamedStyle Name=""Header"" ParentName=""Control"" StyleData=""Border=None,Tra" & _
            "nsparent,1;"" /><NamedStyle Name=""Legend"" ParentName=""Legend.default"" /><NamedSty" & _
            "le Name=""Area"" ParentName=""Area.default"" StyleData=""Border=None,ControlDark,1;B" & _
            "ackColor=White;Rounding=10 10 10 10;"" /><NamedStyle Name=""LabelStyleDefault"" Par" & _
            "entName=""LabelStyleDefault.default"" StyleData=""Opaque=True;"" /><NamedStyle Name=" & _
            """LabelStyleDefault.default"" ParentName=""Control"" StyleData=""Border=None,Transpa" & _
            "rent,1;BackColor=Transparent;"" /><NamedStyle Name=""PlotArea"" ParentName=""Area"" St" & _
            "yleData=""GradientStyle=None;Border=None,ControlText,1;BackColor2=;BackColor=Whit" & _
            "e;Opaque=True;HatchStyle=None;"" /><NamedStyle Name=""Control.default"" ParentName=""" & _
            """ StyleData=""ForeColor=ControlText;Border=None,Transparent,1;BackColor=Control;" & _
            """ /><NamedStyle Name=""Legend.default"" ParentName=""Control"" StyleData=""Border=N" & _
            "one,Transparent,1;Wrap=False;AlignVert=Top;"" /><NamedStyle Name=""AxisY"" ParentName" & _
            "=""Area"" StyleData=""ForeColor=ControlDarkDark;AlignHorz=Center;Rotation=Rotate0;F" & _
            "ont=Microsoft Sans Serif, 8.25pt;AlignVert=Bottom;"" /><NamedStyle Name=""Style6"" P" & _
            "arentName=""LabelStyleDefault"" StyleData=""Font=Microsoft Sans Serif, 8.25pt, style" & _
            "=Bold;"" /><NamedStyle Name=""AxisX"" ParentName=""Area"" StyleData=""Rotation=Rotate2" & _
            "70;ForeColor=ControlDarkDark;AlignHorz=Near;Font=Microsoft Sans Serif, 8.25pt, sty" & _
            "le=Bold;AlignVert=Center;"" /></StyleCollection><ChartGroupsCollection><ChartGroup" & _
            " Name=""Group1"" Stacked=""True"" ChartType=""Bar"" Use3D=""False""><DataSerializer De" & _
            "faultSet=""True""><DataSeriesCollection><DataSeriesSerializer><LineStyle Color=""Ligh" & _
            "tSkyBlue"" /><SymbolStyle Color=""LightPink"" OutlineColor=""DeepPink"" Shape=""Box"" />" & _
            "<SeriesLabel>series 0</SeriesLabel><X>1;2;3;4;5;6</X><Y>100;100;100;100;100;100</Y" & _
            "><DataTypes>Single;Single;Double;Double;Double</DataTypes></DataSeriesSerializer><" & _
            "/DataSeriesCollection></DataSerializer></ChartGroup><ChartGroup Name=""Group2""><Da" & _
            "taSerializer /></ChartGroup></ChartGroupsCollection><Header Compass=""North"" Visib" & _
            "le=""False"" /><Footer Compass=""South"" Visible=""False"" /><Legend Compass=""East"" Vi" & _
            "sible=""False"" /><ChartArea Inverted=""True"" Depth=""20"" Rotation=""45"" Elevation=""" & _
            "45""><Margin Top=""0"" Left=""0"" Bottom=""0"" Right=""0"" /></ChartArea><Axes><Axis Max" & _
            "=""6.5"" Min=""0.5"" Reversed=""True"" UnitMajor=""1"" UnitMinor=""0.5"" AutoMajor=""Tru" & _
            "e"" AutoMinor=""True"" AutoMax=""True"" AutoMin=""True"" AnnoMethod=""ValueLabels"" _onT" & _
            "op=""-1"" Compass=""West"" Visible=""False""><GridMajor Visible=""True"" Spacing=""1""" & _
            " /><ValueLabels><ValueLabel Appearance=""TriangleMarker"" /></ValueLabels></Axis><Ax" & _
            "is Max=""100"" Min=""0"" UnitMajor=""20"" UnitMinor=""10"" AutoMajor=""True"" AutoMino" & _
            "r=""True"" AutoMax=""False"" AutoMin=""False"" _onTop=""-1"" Compass=""South""><GridMajo" & _
            "r Visible=""True"" Spacing=""20"" /></Axis><Axis Max=""0"" Min=""0"" UnitMajor=""0"" Unit" & _
            "Minor=""0"" AutoMajor=""True"" AutoMinor=""True"" AutoMax=""True"" AutoMin=""True"" Comp" & _
            "ass=""North"" /></Axes><LabelsCollection><Label AttachMethod=""DataIndexY"" Connecte" & _
            "d=""False"" Offset=""0"" Compass=""East"" StyleName=""Style2"" Name=""Label0"" Visible=""" & _
            "True""><AttachMethodData>GroupIndex=0,PointIndex=0,SeriesIndex=0,X=-1,Y=1</AttachM" & _
            "ethodData><Text>Level</Text><TooltipText /></Label><Label AttachMethod=""DataIndex" & _
            "Y"" Connected=""False"" Offset=""0"" Compass=""East"" StyleName=""Style3"" Name=""Label1""" & _
            " Visible=""True""><AttachMethodData>GroupIndex=0,PointIndex=1,SeriesIndex=0,X=-1,Y" & _
            "=1</AttachMethodData><Text>Distance</Text><TooltipText /></Label><Label AttachMeth" & _
            "od=""DataIndexY"" Connected=""False"" Offset=""0"" Compass=""East"" StyleName=""Style4""" & _
            " Name=""Label2"" Visible=""True""><AttachMethodData>GroupIndex=0,PointIndex=2,Serie" & _
            "sIndex=0,X=-1,Y=1</AttachMethodData><Text>Level volume</Text><TooltipText /></Labe" & _
            "l><Label AttachMethod=""DataIndexY"" Connected=""False"" Offset=""0"" Compass=""East""" & _
            " StyleName=""Style5"" Name=""Label3"" Visible=""True""><AttachMethodData>GroupIndex=0" & _
            ",PointIndex=3,SeriesIndex=0,X=-1,Y=1</AttachMethodData><Text>Ullage Volume</Text><" & _
            "TooltipText /></Label><Label AttachMethod=""DataIndexY"" Connected=""False"" Offset=" & _
            """0"" Compass=""East"" StyleName=""Style6"" Name=""Label4"" Visible=""True""><AttachMeth" & _
            "odData>GroupIndex=0,PointIndex=4,SeriesIndex=0,X=-1,Y=1</AttachMethodData><Text>Re" & _
            "flection</Text><TooltipText /></Label><Label AttachMethod=""DataIndexY"" Connected=" & _
            """False"" Offset=""0"" Compass=""East"" StyleName=""Style7"" Name=""Label5"" Visible=""Tru" & _
            "e""><AttachMethodData>GroupIndex=0,PointIndex=5,SeriesIndex=0,X=-1,Y=1</AttachMeth" & _
            "odData><Text>Current Output 1</Text><TooltipText /></Label></LabelsCollection></Ch" & _
            "art2DPropBag>"
        Me.C1Chart1.Size = New System.Drawing.Size(293, 245)
        Me.C1Chart1.TabIndex = 0
        '
        'CMeasurementValues
        '
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(293, 245)
        Me.Controls.Add(Me.C1Chart1)
        Me.Name = "CMeasurementValues"
        Me.Size = New System.Drawing.Size(293, 245)
        CType(Me.C1Chart1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents C1Chart1 As C1.Win.C1Chart.C1Chart

End Class
