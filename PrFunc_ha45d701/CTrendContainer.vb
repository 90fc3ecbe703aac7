Imports IKS.DTM.PrivateFunctions

''' <summary>
''' The device trend window: the error trend and the measured values, each on a page under its
''' caption and listed in the menu under its menu entry. The user opens records files; each one
''' adds its configuration, its conversion table and its measurement blocks (one reading each, with
''' the block's time stamp) after the readings already there, and every control is updated. A
''' control's zoom or scroll becomes the common x axis, which the user can switch to time stamps.
''' </summary>
<CLSCompliant(False)> _
Public Class CTrendContainer
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod
    Implements IDeviceTrendContainer

    ''' <summary>
    ''' Controls that LoadRecords, the time-stamp check and any control's zoom or scroll notify, in
    ''' the order they were added; OnControlClosed drops every entry whose ControlName matches.
    ''' </summary>
    Private ReadOnly m_TrendControls As New List(Of IDeviceTrendControl)
    ''' <summary>
    ''' Kept parallel to m_TimeStamps: LoadRecords adds to both lists together, so index i of one
    ''' belongs to index i of the other and Count serves both. Neither list is ever cleared, so a
    ''' second file appends after the first.
    ''' </summary>
    Private ReadOnly m_Readings As New List(Of CDeviceTrendStructures.SNumericalData)
    Private ReadOnly m_TimeStamps As New List(Of Date)
    ''' <summary>
    ''' Holds one entry per loaded file, oldest first, while m_Conversion holds only the table of
    ''' the last file loaded.
    ''' </summary>
    Private ReadOnly m_Configurations As New List(Of CDeviceTrendStructures.SConfiguration)
    Private m_Conversion As CDeviceTrendStructures.SConversion
    ''' <summary>
    ''' A copy of the x axis that controls read through XAxisSettings. The time-stamp menu sets only
    ''' ShowTimeStamps; a control's ScaleChanged replaces the whole structure, ShowTimeStamps
    ''' included.
    ''' </summary>
    Private m_XAxis As CDeviceTrendStructures.SXAxisConfigData

    Private ReadOnly mnu_Main As New MenuStrip
    Private WithEvents mnu_Open As New ToolStripMenuItem
    Private WithEvents mnu_TimeStamps As New ToolStripMenuItem
    Private ReadOnly tab_Controls As New TabControl
    Private ReadOnly dlgOpenFile As New OpenFileDialog

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)
        TranslatorKey = "Ctrl_DeviceTrend"
        Translator.AddDictionaryFile("PrFunc_ha45d701")
        Size = New Size(760, 560)
        CJaldetoProgressBar1.Visible = False
        dlgOpenFile.Filter = "Record Files (*.dat)|*.dat|All Files|*.*"
        mnu_TimeStamps.CheckOnClick = True
        ' Open and the time-stamp switch must stay the first two menu items, because SetLanguage
        ' removes every item from index 2 on before rebuilding the control menus.
        mnu_Main.Items.Add(mnu_Open)
        mnu_Main.Items.Add(mnu_TimeStamps)
        tab_Controls.Dock = DockStyle.Fill
        Controls.Add(tab_Controls)
        Controls.Add(mnu_Main)

        ' The controls are added before SetLanguage, which needs each control's parent TabPage and
        ' its menu entry to set their texts.
        AddTrendControl(New CErrorTrend)
        AddTrendControl(New CMeasurementValues)
        SetLanguage(a_env.Language)
    End Sub

    ''' <summary>
    ''' Each control must also be a Control, or the CType below throws. The handler is attached
    ''' before SetTrendContainer, so a ScaleChanged raised during that call already reaches the
    ''' container.
    ''' </summary>
    Private Sub AddTrendControl(ByVal a_Control As IDeviceTrendControl)
        Dim l_Page As New TabPage
        Dim l_View As Control = CType(a_Control, Control)
        l_View.Dock = DockStyle.Fill
        l_Page.Controls.Add(l_View)
        tab_Controls.TabPages.Add(l_Page)
        m_TrendControls.Add(a_Control)
        AddHandler a_Control.ScaleChanged, AddressOf TrendControl_ScaleChanged
        a_Control.SetTrendContainer(Me)
    End Sub

    Public Overrides Sub SetLanguage(ByVal a_lng As String)
        MyBase.SetLanguage(a_lng)
        mnu_Open.Text = Translator.GetEntry("cpt_OpenRecords")
        mnu_TimeStamps.Text = Translator.GetEntry("cpt_ShowTimeStamps")
        ' Removing the menus built by an earlier call lets a language change rebuild them with the
        ' new texts instead of adding duplicates.
        While mnu_Main.Items.Count > 2
            mnu_Main.Items.RemoveAt(2)
        End While
        For Each l_Control As IDeviceTrendControl In m_TrendControls
            l_Control.SetLanguage(Translator)
            Dim l_Page As TabPage = CType(CType(l_Control, Control).Parent, TabPage)
            l_Page.Text = l_Control.Caption
            Dim l_Entry As ToolStripMenuItem = Nothing
            ' Menus are matched by text, so controls with the same MenuEntry share one top-level
            ' menu with one drop-down item each. For example, two controls with the entry "View"
            ' give one "View" menu with two items.
            For Each l_Item As ToolStripMenuItem In mnu_Main.Items
                If l_Item.Text = l_Control.MenuEntry Then l_Entry = l_Item
            Next
            If l_Entry Is Nothing Then
                l_Entry = New ToolStripMenuItem(l_Control.MenuEntry)
                mnu_Main.Items.Add(l_Entry)
            End If
            ' l_Page is declared inside the loop, so each lambda captures its own control's page.
            l_Entry.DropDownItems.Add(l_Control.Caption, Nothing, Sub() tab_Controls.SelectedTab = l_Page)
        Next
    End Sub

    ''' <summary>Adds the readings of a records file; False, with a message, for a file it can't read.</summary>
    Friend Function LoadRecords(ByVal a_FileName As String) As Boolean
        ' On failure nothing has been added yet, so the readings already loaded stay as they were.
        Dim l_File As New CRecordsFile
        If Not l_File.OpenRecords(a_FileName, AppEnvironment) Then
            AppEnvironment.ShowMessage(Translator.GetEntry("ExpImp_FileIsCorrupted"), Translator.GetEntry("Ctrl_DeviceTrend"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return False
        End If
        m_Configurations.Add(l_File.Configuration())
        m_Conversion = l_File.Conversion()
        Dim l_Reading As CDeviceTrendStructures.SNumericalData
        For Each l_Block As CRecordsDataBlock In l_File.Blocks
            ' A block whose data can't be read is skipped together with its time stamp, which
            ' keeps the two lists aligned.
            If l_Block.GetBlockData(l_Reading) Then
                m_Readings.Add(l_Reading)
                m_TimeStamps.Add(l_Block.TimeStamp)
            End If
        Next
        l_File.Close()
        ' Controls are told only after the whole file is in, so each redraws once with the
        ' complete set, even when no block gave a reading.
        For Each l_Control As IDeviceTrendControl In m_TrendControls
            l_Control.UpdateControl()
        Next
        Return True
    End Function

    Private Sub mnu_Open_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_Open.Click
        ' With private dialogs disabled, only the warning is shown and no file is opened.
        If Not AppEnvironment.PrivateDialogEnabled Then
            AppEnvironment.ShowMessage(Translator.GetEntry("msg_PrivateDialogDisabled"), Translator.GetEntry("Ctrl_DeviceTrend"), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        ElseIf dlgOpenFile.ShowDialog() = DialogResult.OK Then
            LoadRecords(dlgOpenFile.FileName)
        End If
    End Sub

    Private Sub mnu_TimeStamps_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_TimeStamps.CheckedChanged
        m_XAxis.ShowTimeStamps = mnu_TimeStamps.Checked
        UpdateControlSettings()
    End Sub

    ''' <summary>
    ''' The control that zoomed is notified too, along with every other control, so all of them
    ''' redraw from the same m_XAxis.
    ''' </summary>
    Private Sub TrendControl_ScaleChanged(ByVal a_XAxisData As CDeviceTrendStructures.SXAxisConfigData)
        m_XAxis = a_XAxisData
        UpdateControlSettings()
    End Sub

    Private Sub UpdateControlSettings()
        For Each l_Control As IDeviceTrendControl In m_TrendControls
            l_Control.UpdateControlSettings()
        Next
    End Sub

#Region "IDeviceTrendContainer"

    ''' <summary>
    ''' Valid indices for GetNumericalData and GetTimeStamp run from 0 to Count-1; any other index
    ''' throws from the List.
    ''' </summary>
    Public ReadOnly Property Count() As Integer Implements IDeviceTrendContainer.Count
        Get
            Return m_Readings.Count
        End Get
    End Property

    Public Function GetNumericalData(ByVal a_Index As Integer) As CDeviceTrendStructures.SNumericalData Implements IDeviceTrendContainer.GetNumericalData
        Return m_Readings(a_Index)
    End Function

    Public Function GetTimeStamp(ByVal a_Index As Integer) As Date Implements IDeviceTrendContainer.GetTimeStamp
        Return m_TimeStamps(a_Index)
    End Function

    Public ReadOnly Property Configuration() As CDeviceTrendStructures.SConfiguration() Implements IDeviceTrendContainer.Configuration
        Get
            ' ToArray returns a new array, so a caller can't add to or remove from the stored
            ' list.
            Return m_Configurations.ToArray
        End Get
    End Property

    Public ReadOnly Property Conversion() As CDeviceTrendStructures.SConversion Implements IDeviceTrendContainer.Conversion
        Get
            Return m_Conversion
        End Get
    End Property

    Public ReadOnly Property XAxisSettings() As CDeviceTrendStructures.SXAxisConfigData Implements IDeviceTrendContainer.XAxisSettings
        Get
            Return m_XAxis
        End Get
    End Property

    Public Sub OnControlClosed(ByVal a_ControlName As String) Implements IDeviceTrendContainer.OnControlClosed
        ' Only drops the control from the notification list; its page, its menu item and its
        ' ScaleChanged handler are left as they are.
        m_TrendControls.RemoveAll(Function(c) c.ControlName = a_ControlName)
    End Sub

#End Region

End Class
