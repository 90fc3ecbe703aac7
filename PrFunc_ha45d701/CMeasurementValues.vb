Option Explicit On 
Option Strict On

Imports C1.Win.C1Chart

<CLSCompliant(False)> _
Partial Public Class CMeasurementValues
    Implements IDeviceTrendControl

    Public Sub New()
        InitializeComponent()
        MyInitialize()
    End Sub

    Private Const METER_UNIT_CODE As Integer = 45
    ''' <summary>
    ''' The smallest percentage a bar is drawn with.
    ''' </summary>
    Private Const MIN_VALUE As Double = 0.2

    ''' <summary>
    ''' Used as ControlName and passed to OnControlClosed when the control is disposed.
    ''' </summary>
    Private Const MY_NAME As String = "MeasurementValues"

    Private m_Caption As String
    Private m_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator
    Private m_TrendContainer As IDeviceTrendContainer
    Private m_LevelTranslation As String
    Private m_DistanceTranslation As String
    Private m_VolumeTranslation As String
    Private m_UllageTranslation As String
    Private m_EpsilonRTranslation As String
    Private m_CurrentOutputTranslation As String

    Private Sub MyInitialize()
        ' The designer settings keep the header hidden; it is turned on here to show the sample
        ' timestamp.
        Me.C1Chart1.Header.Visible = True
    End Sub

    ''' <summary>
    ''' a_value is in millimeters. An unknown format returns an empty string.
    ''' </summary>
    Private Function GetLengthValueString(ByVal a_value As Double, ByVal a_OutputFormat As Integer) As String
        Dim l_retString As String = ""
        Dim l_feet As Double
        Dim l_inch As Double
        Dim l_restInches As Double
        Dim l_wholeInches As Double
        Dim l_parts As Double
        Dim l_meters As Double
        Dim l_centimeters As Double
        Dim l_inches As Double
        Dim l_foot As Double
        Dim l_inchFraction As Double
        Dim l_partFraction As Double

        Select Case a_OutputFormat
            Case 0  'meters
                l_meters = a_value * 0.001
                l_retString = l_meters.ToString("0.###;-0.###;0.###") + " m"
            Case 1  'centimeters
                l_centimeters = a_value * 0.1
                l_retString = l_centimeters.ToString("0.#;-0.#;0.#") + " cm"
            Case 2  'millimeters
                l_retString = a_value.ToString("0;-0;0") + " mm"
            Case 3  'inch
                l_inches = a_value / 25.4
                l_retString = l_inches.ToString("0.#;-0.#;0.#") + " inch"
            Case 4  'feet
                l_foot = a_value / 304.8
                l_retString = l_foot.ToString("0.##;-0.##;0.##") + " ft"
            Case 5  'feet'inch
                l_inch = a_value / 25.4
                ' Whole feet, whole inches and whole sixteenths. E.g. 1000 mm is 39.37 inch,
                ' giving "3' 3'' 5/16''"; fractions are cut off, not rounded.
                l_restInches = (l_inch Mod 12)
                l_inchFraction = (l_restInches Mod 1)
                l_partFraction = (l_inchFraction * 16) Mod 1
                l_feet = (l_inch - l_restInches) / 12
                l_wholeInches = l_restInches - l_inchFraction
                l_parts = l_inchFraction * 16 - l_partFraction
                l_retString = l_feet.ToString("0;0;0") + "' " + l_wholeInches.ToString("0;0;0") + "'' " + l_parts.ToString("0;0;0") + "/16''"
            Case 6  'feet'inch
                l_inch = a_value / 25.4
                l_restInches = (l_inch Mod 12)
                l_inchFraction = (l_restInches Mod 1)
                ' The same split as above, but in thirty-seconds of an inch.
                l_partFraction = (l_inchFraction * 32) Mod 1
                l_feet = (l_inch - l_restInches) / 12
                l_wholeInches = l_restInches - l_inchFraction
                l_parts = l_inchFraction * 32 - l_partFraction
                l_retString = l_feet.ToString("0;0;0") + "' " + l_wholeInches.ToString("0;0;0") + "'' " + l_parts.ToString("0;0;0") + "/32''"
        End Select
        Return l_retString
    End Function

    ''' <summary>
    ''' a_value is in liters for volume formats; formats 6 to 9 treat it as kilograms, 10 to 14 as
    ''' millimeters and 15 to 16 as a per-hour flow in liters. E.g. 1000 with format 2 gives "264 US
    ''' Gal". An unknown format returns an empty string.
    ''' </summary>
    Private Function GetVolumeValueString(ByVal a_value As Double, ByVal a_OutputFormat As Integer) As String
        Dim l_retString As String = ""

        Select Case a_OutputFormat
            Case 0  'cubic meter
                l_retString = (a_value * 0.001).ToString("0.##;0.##;0.##") + " m3"
            Case 1  'liters
                l_retString = a_value.ToString("0;0;0") + " l"
            Case 2  'USgallons
                l_retString = (a_value * 0.001 * 264.17205124155845).ToString("0;0;0") + " US Gal"
            Case 3  'UKgallons
                l_retString = (a_value * 0.001 * 219.97553872009433).ToString("0;0;0") + " GB Gal"
            Case 4  'cubic feet
                l_retString = (a_value * 0.001 * 35.31466672398284).ToString("0.#;0.#;0.#") + " ft3"
            Case 5  'barrel
                l_retString = (a_value * 0.001 * 6.289987019982786).ToString("0.#;0.#;0.#") + " bbl"
            Case 6  'kilograms
                l_retString = a_value.ToString("0;0;0") + " Kg"
            Case 7  'metric Ton
                l_retString = (a_value * 0.001).ToString("0.###;0.###;0.###") + " Ton"
            Case 8  'long tons
                l_retString = (a_value * 0.0009842065361352905).ToString("0.###;0.###;0.###") + " L Ton"
            Case 9  'short tons
                l_retString = (a_value * 0.0011023170704821535).ToString("0.###;0.###;0.###") + " S Ton"

            Case 10  'meter
                l_retString = (a_value * 0.001).ToString("0.###;0.###;0.###") + " m"
            Case 11  'cms
                l_retString = (a_value * 0.1).ToString("0.#;0.#;0.#") + " cm"
            Case 12  'mm
                l_retString = a_value.ToString("0;0;0") + " mm"
            Case 13  'inch
                l_retString = (a_value * 0.03937007874015748).ToString("0.#;0.#;0.#") + " in"
            Case 14  'ft
                l_retString = (a_value * 0.0032808398950131233).ToString("0.##;0.##;0.##") + " ft"
            Case 15  'm3/h
                l_retString = (a_value * 0.001).ToString("0.###;0.###;0.###") + " m3/h"
            Case 16  'ft3/h
                l_retString = (a_value * 0.03531466671151158).ToString("0.###;0.###;0.###") + " ft3/h"

        End Select
        Return l_retString
    End Function

    Private Function GetLengthValueInMeters(ByVal a_value As Double, ByVal a_unitCode As Integer) As Double
        Select Case a_unitCode

            Case 44
                Return a_value * 0.3048
            Case 45
                Return a_value * 0.001
            Case 47
                Return a_value * 0.0254
            Case 48
                Return a_value * 0.1
            Case 49
                Return a_value

        End Select
    End Function

    Private Function GetVolumeValueInCubicMeters(ByVal a_value As Double, ByVal a_unitCode As Integer) As Double
        Select Case a_unitCode

            Case 40
                Return a_value * 0.001 * 0.003785411784
            Case 41
                Return a_value
            Case 42
                Return a_value * 0.001 * 0.00454609
            Case 43
                Return a_value * 0.001
            Case 46
                Return a_value * 0.001 * 0.15898284
            Case 112
                Return a_value * 0.001 * 0.02831684659

        End Select
    End Function

#Region "Public interface"

    ''' <summary>
    ''' Caption for the menu entry
    ''' </summary>
    ''' <remarks>This property is used typically for showing/hiding the window in a GUI environment</remarks>
    Public ReadOnly Property Caption() As String Implements IDeviceTrendControl.Caption
        Get
            Return m_Caption
        End Get
    End Property
    ''' <summary>
    ''' This function will be called typically when the control should be closed on want of the user
    ''' </summary>
    ''' <remarks>IMPORTANT NOTE: All resources allocated in the control MUST be freed in this function because no destructor will be called!</remarks>
    Public Sub Close() Implements IDeviceTrendControl.Close
        ' Disposing the parent also disposes this control, and Dispose then calls OnControlClosed
        ' on the container. Parent must be set.
        Me.Parent.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the modal configuration dialog control if available
    ''' </summary>
    ''' <remarks>If a modal configuration dialog is available it can be obtained with this property and shown by using the CDtmControlConfigContainer</remarks>
    ''' <seealso cref="CDtmControlConfigContainer"></seealso>
    Public ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl Implements IDeviceTrendControl.ConfigControl
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' The name of the control (this is for instance used for saving information in the Windows Registry
    ''' </summary>
    ''' <remarks>The name of the control must be unique among controls and should never be changed when the control is released</remarks>
    Public ReadOnly Property ControlName() As String Implements IDeviceTrendControl.ControlName
        Get
            Return MY_NAME
        End Get
    End Property
    ''' <summary>
    ''' Caption for the menu entry (usually naming similar to Caption but withouth special characters like &).
    ''' </summary>
    ''' <remarks>Usually the same as Caption but with special characters like & removed or changed</remarks>
    ''' <seealso cref="Caption"></seealso>
    Public ReadOnly Property MenuEntry() As String Implements IDtmControlBase.MenuEntry
        Get
            Return m_Caption
        End Get
    End Property
    ''' <summary>
    ''' Sets the language translator
    ''' </summary>
    ''' <param name="a_Translator">The translator object, see CJaldetoPrivateGUITranslator</param>
    ''' <remarks>The translator should be saved internally by the dialog and only be used while processing events or from public functions, because the language
    ''' can be switched by the user anytime.</remarks>
    <CLSCompliant(False)> _
    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator) Implements IDtmControlBase.SetLanguage
        m_Translator = a_Translator
        ' Caption and MenuEntry return Nothing until this has run.
        Me.m_Caption = m_Translator.GetEntry("cpt_MeasuredValues")
        m_LevelTranslation = m_Translator.GetEntry("mvv_LevelValue")
        m_DistanceTranslation = m_Translator.GetEntry("mvv_DistanceValue")
        m_VolumeTranslation = m_Translator.GetEntry("mvv_VolumeValue")
        m_UllageTranslation = m_Translator.GetEntry("mvv_UllageValue")
        m_EpsilonRTranslation = m_Translator.GetEntry("mvv_EpsilonRValue")
        m_CurrentOutputTranslation = m_Translator.GetEntry("mvv_CurrentOutput")
        ' Parent is Nothing until the control is hosted; until then the caption is only available
        ' through Caption and MenuEntry.
        If Not Me.Parent Is Nothing Then
            Me.Parent.Text = Me.m_Caption
        End If
        ' UpdateControl uses m_TrendContainer, so the chart is refreshed only once a container has
        ' been set.
        If Not m_TrendContainer Is Nothing Then
            Call UpdateControl()
        End If
    End Sub
    ''' <summary>
    ''' Sets the TrendContainer which holds all the trend values as well as the configuration and the conversion. This function should be called only once after
    ''' the control is created.
    ''' </summary>
    ''' <param name="a_Container">The Trend Container</param>
    ''' <seealso cref="IDeviceTrendContainer"></seealso>
    Public Sub SetTrendContainer(ByVal a_Container As IDeviceTrendContainer) Implements IDeviceTrendControl.SetTrendContainer
        ' This does not refresh the chart; that happens on the next UpdateControl or SetLanguage.
        m_TrendContainer = a_Container
    End Sub
    ''' <summary>
    ''' This function will be called if the TrendContainer has changed and the user interface needs updating
    ''' </summary>
    ''' <seealso cref="IDtmControlBase.UpdateControlSettings"></seealso>
    Public Sub UpdateControl() Implements IDeviceTrendControl.UpdateControl
        Dim l_value As Double
        ' These defaults give non-zero ranges, so the percentage divisions below stay finite when
        ' there are no samples.
        Dim l_minimumPercentage As Double = 0.0
        Dim l_maximumPercentage As Double = 10.0
        Dim l_minimumMillimeters As Double = 0
        Dim l_maximumMillimeters As Double = 10.0
        Dim l_distanceUnit As Integer = 0
        Dim l_maximumUnit As Integer = 0
        Dim l_minimumLiters As Double = 0.0
        Dim l_maximumLiters As Double = 100.0
        Dim l_maximumVolumeUnit As Integer = 0
        Dim l_GaugeMinimumLiters As Double = 0
        Dim l_GaugeMaximumLiters As Double = 100.0
        Dim l_GaugeMaximumUnit As Integer = 0
        Dim level As Double
        Dim distance As Double
        Dim LevelVolume As Double
        Dim UllageVolume As Double
        Dim reflection As Double
        Dim current1 As Double
        Dim UllageVol As Double
        Dim configuration As CDeviceTrendStructures.SConfiguration

        level = 0
        distance = 0
        LevelVolume = 0
        UllageVolume = 0
        reflection = 0
        ' Starts at 4 mA, which maps to 0 on the current bar.
        current1 = 4.0
        UllageVol = 0

        ' With no samples the defaults above are shown: every bar is at MIN_VALUE, current reads 4
        ' mA, and labels use display unit 0.
        If m_TrendContainer.Count > 0 Then
            ' Only the newest sample, the last index, is shown.
            Dim nd As CDeviceTrendStructures.SNumericalData = m_TrendContainer.GetNumericalData(m_TrendContainer.Count - 1)
            ' Uses the newest configuration entry; the array must not be empty when samples exist.
            configuration = m_TrendContainer.Configuration(m_TrendContainer.Configuration.Length - 1)
            With m_TrendContainer.Conversion
                ' The last point of the conversion table is the full-range volume for both the
                ' level volume and the ullage volume bars; with fewer than two points it stays 0.
                If .PointsNum > 1 Then
                    UllageVol = .Volume(.PointsNum - 1)
                Else
                    UllageVol = 0
                End If
            End With
            ' The header shows the timestamp of the sample being displayed.
            Me.C1Chart1.Header.Text = System.Convert.ToString(m_TrendContainer.GetTimeStamp(m_TrendContainer.Count - 1))

            level = nd.valLevel
            l_minimumPercentage = 0.0
            ' The level bar's range always starts at 0, and its upper end is the tank height
            ' converted to millimeters, the unit GetLengthValueString expects for level and
            ' distance.
            l_maximumPercentage = GetLengthValueInMillimeters(configuration.TankHeight, configuration.LengthUnit)
            l_maximumUnit = configuration.DisplayLengthUnit

            distance = nd.valDistance
            ' The distance bar runs from the blocking distance to the probe length, e.g. 0.2 m and
            ' 2.2 m with a distance of 1200 mm give (1200 - 200) * 100 / 2000 = 50.
            l_minimumMillimeters = GetLengthValueInMillimeters(configuration.BlockingDistance, configuration.LengthUnit)
            l_maximumMillimeters = GetLengthValueInMillimeters(configuration.ProbeLength, configuration.LengthUnit)
            l_distanceUnit = configuration.DisplayLengthUnit

            LevelVolume = nd.valVolume
            l_minimumLiters = 0
            ' Volumes are compared in liters, e.g. a last conversion volume of 10 in unit 43 gives
            ' 10000 l, so a level volume of 2500 gives 25.
            l_maximumLiters = GetVolumeValueInLiter(UllageVol, configuration.ConversionUnit)
            l_maximumVolumeUnit = configuration.DisplayVolumeUnit

            UllageVolume = nd.valUllage
            l_GaugeMinimumLiters = 0
            l_GaugeMaximumLiters = GetVolumeValueInLiter(UllageVol, configuration.ConversionUnit)
            l_GaugeMaximumUnit = configuration.DisplayVolumeUnit

            reflection = nd.valEpsilonR_Used
            current1 = nd.valCurrent
        End If
        ' Label and Y indexes 0 to 5 match PointIndex 0 to 5 in the chart's designer settings, so
        ' their order must stay the same. The translation strings are set only in SetLanguage, so
        ' it must run before this.
        Me.C1Chart1.ChartLabels.LabelsCollection.Item(0).Text = m_LevelTranslation.Replace("{$VALUE}", "[" + GetLengthValueString(level, l_maximumUnit) + "]")
        ' Bar length is the level as a percentage of tank height, both in millimeters, e.g. level
        ' 1500 with TankHeight 3 in unit 45 (3000 mm) gives 50.
        l_value = ((level - l_minimumPercentage) * 100.0) / (l_maximumPercentage - l_minimumPercentage)
        ' Any percentage under MIN_VALUE, negative ones included, is raised to MIN_VALUE so the
        ' bar stays visible; there is no upper limit, while the value axis is fixed at 0 to 100.
        If Not (l_value < MIN_VALUE) Then
            Me.C1Chart1.ChartGroups.Group0.ChartData.SeriesList.Item(0).Y(0) = l_value
        Else
            Me.C1Chart1.ChartGroups.Group0.ChartData.SeriesList.Item(0).Y(0) = MIN_VALUE
        End If
        Me.C1Chart1.ChartLabels.LabelsCollection.Item(1).Text = m_DistanceTranslation.Replace("{$VALUE}", "[" + GetLengthValueString(distance, l_distanceUnit) + "]")
        l_value = ((distance - l_minimumMillimeters) * 100.0) / (l_maximumMillimeters - l_minimumMillimeters)
        If Not (l_value < MIN_VALUE) Then
            Me.C1Chart1.ChartGroups.Group0.ChartData.SeriesList.Item(0).Y(1) = l_value
        Else
            Me.C1Chart1.ChartGroups.Group0.ChartData.SeriesList.Item(0).Y(1) = MIN_VALUE
        End If
        Me.C1Chart1.ChartLabels.LabelsCollection.Item(2).Text = m_VolumeTranslation.Replace("{$VALUE}", "[" + GetVolumeValueString(LevelVolume, l_maximumVolumeUnit) + "]")
        l_value = ((LevelVolume - l_minimumLiters) * 100.0) / (l_maximumLiters - l_minimumLiters)
        If Not (l_value < MIN_VALUE) Then
            Me.C1Chart1.ChartGroups.Group0.ChartData.SeriesList.Item(0).Y(2) = l_value
        Else
            Me.C1Chart1.ChartGroups.Group0.ChartData.SeriesList.Item(0).Y(2) = MIN_VALUE
        End If
        Me.C1Chart1.ChartLabels.LabelsCollection.Item(3).Text = m_UllageTranslation.Replace("{$VALUE}", "[" + GetVolumeValueString(UllageVolume, l_GaugeMaximumUnit) + "]")
        l_value = ((UllageVolume - l_GaugeMinimumLiters) * 100.0) / (l_GaugeMaximumLiters - l_GaugeMinimumLiters)
        If Not (l_value < MIN_VALUE) Then
            Me.C1Chart1.ChartGroups.Group0.ChartData.SeriesList.Item(0).Y(3) = l_value
        Else
            Me.C1Chart1.ChartGroups.Group0.ChartData.SeriesList.Item(0).Y(3) = MIN_VALUE
        End If
        Me.C1Chart1.ChartLabels.LabelsCollection.Item(4).Text = m_EpsilonRTranslation.Replace("{$VALUE}", "[" + reflection.ToString("0.###;0.###;0.###") + "]")
        ' Reflection is plotted as its raw value on the 0 to 100 axis, not as a percentage of a
        ' range.
        l_value = reflection
        If Not (l_value < MIN_VALUE) Then
            Me.C1Chart1.ChartGroups.Group0.ChartData.SeriesList.Item(0).Y(4) = l_value
        Else
            Me.C1Chart1.ChartGroups.Group0.ChartData.SeriesList.Item(0).Y(4) = MIN_VALUE
        End If
        Me.C1Chart1.ChartLabels.LabelsCollection.Item(5).Text = m_CurrentOutputTranslation.Replace("{$VALUE}", "[" + current1.ToString("0.##;0.##;0.##") + " mA]")
        ' Maps the 4 to 20 mA loop current onto 0 to 100, e.g. 12 mA gives 50 and 4 mA gives 0.
        l_value = ((current1 - 4) * 100) / 16
        If Not (l_value < MIN_VALUE) Then
            Me.C1Chart1.ChartGroups.Group0.ChartData.SeriesList.Item(0).Y(5) = l_value
        Else
            Me.C1Chart1.ChartGroups.Group0.ChartData.SeriesList.Item(0).Y(5) = MIN_VALUE
        End If
    End Sub

    ''' <summary>
    ''' Any unit code not listed returns 0, which makes the level or distance range zero.
    ''' </summary>
    Private Function GetLengthValueInMillimeters(ByVal a_value As Double, ByVal a_unitCode As Integer) As Double
        Select Case a_unitCode

            Case 44  'feet
                Return a_value * 304.8
            Case METER_UNIT_CODE
                Return a_value * 1000.0
            Case 47  'inch
                Return a_value * 25.4
            Case 48  'centimeter
                Return a_value * 10.0
            Case 49  'millimeter
                Return a_value * 1.0

        End Select
    End Function

    ''' <summary>
    ''' Any unit code not listed returns 0.
    ''' </summary>
    Private Function GetVolumeValueInLiter(ByVal a_value As Double, ByVal a_unitCode As Integer) As Double
        Select Case a_unitCode

            Case 40  'US gallon
                Return a_value * 3.785411784
            Case 41  'liter
                Return a_value * 1.0
            Case 42  'UK gallon
                Return a_value * 4.54609
            Case 43  'cubic meter
                Return a_value * 1000.0
            Case 46  'barrel
                Return a_value * 158.98284
            Case 112  'cubic foot
                Return a_value * 28.3168466

            ' Length codes 44 to 49 return millimeters, using the same factors as
            ' GetLengthValueInMillimeters.
            Case 44
                Return a_value * 304.8
            Case METER_UNIT_CODE
                Return a_value * 1000.0
            Case 47
                Return a_value * 25.4
            Case 48
                Return a_value * 10.0
            Case 49
                Return a_value * 1.0

            Case 19
                Return a_value * 1000.0
            Case 130
                Return a_value * 28.3168466
            Case 61
                Return a_value * 1.0
            Case 62
                Return a_value * 1000.0
            Case 65
                Return a_value * 1016.0469
            Case 64
                Return a_value * 907.18

        End Select
    End Function

    ''' <summary>
    ''' This function will be called typically when the MenuEntry has been clicked and an update of the user interface has to be performed (e.g. new data
    ''' has arrived or the measurement configuration has been changed
    ''' </summary>
    ''' <seealso cref="IDtmControlBase.UpdateControl"></seealso>
    Public Sub UpdateControlSettings() Implements IDeviceTrendControl.UpdateControlSettings

    End Sub
#End Region
    Public Event ScaleChanged(ByVal a_XAxisData As CDeviceTrendStructures.SXAxisConfigData) Implements IDeviceTrendControl.ScaleChanged

End Class
