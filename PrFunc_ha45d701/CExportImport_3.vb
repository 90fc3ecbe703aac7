' Runs a three-page wizard that exports the device parameters held in the argument array to a
' records file, or imports such a file back into that array. StateChanged handles the wizard
' buttons, and UpdateGUI redraws the page for m_ActualState after every move. On import, page 0
' picks the file and UploadDataFromFile loads it into m_Configuration, m_Conversion and
' m_HeaderDeviceID. Page 1 lets the user tick data groups, with service and calibration groups
' gated by access level or a typed code, and page 2 runs DoImport, then UpdateUnitDependentValues
' and RaiseUpdateDataEvent. On export, the block transfer control may first read the empty
' spectrum, and page 2 runs DoExport. All work happens on m_FunctionArguments, a local copy of the
' host arguments, which is synchronised through UpdateDataFromExternalControl and
' UpdateDataToExternalControl.
Imports JALDETO.Devices
Imports JALDETO.Devices.Conversion
Imports JALDETO.GUI
Imports JALDETO.GUI.Controls
Imports JALDETO.IO
Imports JALDETO.Language
Imports IKS.Communication
Imports IKS.DTM
Imports IKS.DTM.PrivateFunctions

<CLSCompliant(False)> _
Public Class CExportImport_3
	Inherits CJaldetoAuxGUIMethod

	''' <summary>
	''' Wizard pages. StateChanged assigns plain integers from the base class State to
	''' m_ActualState, so the values must stay 0, 1 and 2 in page order.
	''' </summary>
	Private Enum eState
		Step0 = 0
		Step1 = 1
		Step2 = 2
	End Enum

	''' <summary>
	''' Slot indexes into m_FunctionArguments. Slots 0 to 3 receive the firmware versions and serial
	''' number at the end of DoImport. The derived values are CONVERSION_PRMS_OFFSET = 4 + 60 = 64
	''' and ACTUAL_ACCESS_LEVEL = 64 + 63 = 127, so changing any count shifts every index that
	''' follows it.
	''' </summary>
	Private Const FIRMWARE_VERSION As Integer = 0
	Private Const CFG_PRMS_OFFSET As Integer = 4
	''' <summary>
	''' The configuration block covers slots 4 to 63, and DoImport addresses it as CFG_PRMS_OFFSET
	''' plus 0 through 59.
	''' </summary>
	Private Const CFG_PRMS_NUM As Integer = 60
	Private Const CONVERSION_PRMS_OFFSET As Integer = CFG_PRMS_OFFSET + CFG_PRMS_NUM
	''' <summary>
	''' The 63 slots hold three header values (count, length unit, volume unit), then levels from
	''' offset +3 and volumes from offset +33, leaving room for 30 points each: 3 + 30 + 30 = 63.
	''' </summary>
	Private Const CONVERSION_PRMS_NUM As Integer = 63
	''' <summary>
	''' Slot 127 is read as an integer access level in the constructor, and DoImport also ORs edited
	''' flags into it.
	''' </summary>
	Private Const ACTUAL_ACCESS_LEVEL As Integer = CONVERSION_PRMS_OFFSET + CONVERSION_PRMS_NUM
	''' <summary>
	''' This is a fixed absolute index, not derived from the blocks above. It gives previous length
	''' unit 134, previous conversion unit 135 and unit-dependent constants from 136.
	''' </summary>
	Private Const PREVIOUS_UNITS As Integer = 133
	Private Const PREVIOUS_LENGTH_UNIT_CODE As Integer = PREVIOUS_UNITS + 1
	Private Const PREVIOUS_CONVERSION_UNIT_CODE As Integer = PREVIOUS_LENGTH_UNIT_CODE + 1
	Private Const UNIT_DEPENDENT_CONSTANTS As Integer = PREVIOUS_CONVERSION_UNIT_CODE + 1
#Region "RADAR specific constant comparaison"
	''' <summary>
	''' UploadDataFromFile treats C_FILE_IDENTIFICATION and C_JALDETO_IDENTIFICATION as the current
	''' format, treats C_FILE_IDENTIFICATION_OLD_VERSION as the old format, and rejects any other
	''' FileId. DoExport always writes C_FILE_IDENTIFICATION, whatever the text box shows.
	''' </summary>
	Private Const C_JALDETO_IDENTIFICATION As String = "OF2200 DATA 1.10"
	Private Const C_FILE_IDENTIFICATION As String = "TDR    DATA 1.10"
	Private Const C_DEVICE_DESCRIPTION As String = "TDR DEVICE"
	Private Const C_FILE_IDENTIFICATION_OLD_VERSION As String = "OF2200 DATA 1.00"
#End Region

	''' <summary>
	''' Current page, read by Close, UpdateGUI and StateChanged, and written by StateChanged and
	''' JobFinished.
	''' </summary>
	Dim m_ActualState As eState
	''' <summary>
	''' Filled only by a successful UploadDataFromFile and consumed by DoImport on page 2, so the
	''' values persist from the last file opened.
	''' </summary>
	Dim m_HeaderDeviceID As CDeviceTrendStructures.SDeviceID
	Dim m_Configuration As CDeviceTrendStructures.SConfiguration
	Dim m_Conversion As CDeviceTrendStructures.SConversion
	Dim m_TelDataLen As Byte
	''' <summary>
	''' Path chosen on page 0. Import reads it at once; export writes to it on page 2.
	''' </summary>
	Dim m_FileName As String
	''' <summary>
	''' Set from the access level argument in the constructor or by a typed code. UpdateGUI enables
	''' the service and calibration checkboxes from these flags, and no shown code clears them.
	''' </summary>
	Dim m_ServicePasswordEntered As Boolean
	Dim m_MasterPasswordEntered As Boolean
	''' <summary>
	''' True when the opened file has the old identification. DoImport then skips the block from
	''' offset +34, and UpdateUnitDependentValues passes ten arguments instead of eight.
	''' </summary>
	Dim m_IsThisConfigAnOldVersion As Boolean
	''' <summary>
	''' Raw empty-spectrum text stored by JobFinished. It is cleared on every page-0 pass and handed
	''' to CRecordsFile by DoExport, and stays Nothing when no spectrum was read.
	''' </summary>
	Dim m_ESRawData As String
	''' <summary>
	''' Wrappers around the host arguments, in the same order, so every index constant addresses
	''' this array.
	''' </summary>
	Private m_FunctionArguments As IFunctionArgument()

	''' <summary>
	''' Created in the constructor and placed on the page-1 panel. Its JobFinished event decides
	''' whether an export continues to page 2.
	''' </summary>
	Friend WithEvents HBT_1 As CHartBlockTransfer

	''' <summary>
	''' Order matters here. InitializeComponent must build pnl_Step1 before HBT_1 is added to it,
	''' and MyInitialize must fill m_FunctionArguments before SetLanguage, because SetLanguage calls
	''' UpdateGUI, which can read argument 0.
	''' </summary>
	Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
		MyBase.New(a_args, a_env)

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		' The block transfer control is built in code, so its layout and text are set here rather
		' than by the designer.
		HBT_1 = New CHartBlockTransfer(a_args, a_env)
		Me.HBT_1.BackColor = System.Drawing.Color.White
		Me.HBT_1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.HBT_1.ForeColor = System.Drawing.Color.Black
		Me.HBT_1.Location = New System.Drawing.Point(25, 24)
		Me.HBT_1.Name = "HBT_1"
		Me.HBT_1.Size = New System.Drawing.Size(408, 64)
		Me.HBT_1.TabIndex = 28
		Me.HBT_1.TransferText = "Something in progress"
		Me.pnl_Step1.Controls.Add(Me.HBT_1)

		Me.AutoScroll = True
		Me.AutoScrollMinSize = New System.Drawing.Size(650, 470)

		MyInitialize(a_args, a_env)

		' The dictionary must be registered before SetLanguage looks up any entry.
		Translator.AddDictionaryFile("PrFunc_ha45d701")
		SetLanguage(a_env.Language)

		m_TelDataLen = 32

		txtFileIdentification.Text = C_FILE_IDENTIFICATION
		txtDeviceDescr.Text = C_DEVICE_DESCRIPTION

		Me.lbl_ExportInfo.BackColor = System.Drawing.Color.Transparent
		Me.lbl_Step0_Header.BackColor = System.Drawing.Color.Transparent
		Me.lbl_Step1_Bottom.BackColor = System.Drawing.Color.Transparent
		Me.lbl_Step1_Header.BackColor = System.Drawing.Color.Transparent
		Me.lbl_Step2_Bottom.BackColor = System.Drawing.Color.Transparent
		Me.lbl_Step2_Header.BackColor = System.Drawing.Color.Transparent
		Me.lblCommentBlock.BackColor = System.Drawing.Color.Transparent
		Me.lblDeviceDescr.BackColor = System.Drawing.Color.Transparent
		Me.lblFileComment.BackColor = System.Drawing.Color.Transparent
		Me.lblFileIdentification.BackColor = System.Drawing.Color.Transparent
		Me.lblSelectCalibData.BackColor = System.Drawing.Color.Transparent

		' Users below level 2 start with these three groups disabled. UpdateGUI can re-enable
		' service and calibration on page 1 once a password flag is set, but cbEmptySpectrum stays
		' disabled.
		If a_env.UserLevel < 2 Then
			cbEmptySpectrum.Enabled = False
			cbServiceData.Enabled = False
			cbCalibData.Enabled = False
		End If

		' Import is the default action; setting it raises CheckedChanged, which redraws page 0.
		rbActionImport.Checked = True

		' Access level 2 grants service data only, and any level above 2 grants service and
		' calibration. For example, 3 sets both flags, while 0 or 1 leaves both false, so page 1
		' shows the password box.
		If a_args(ACTUAL_ACCESS_LEVEL).IntValue = 2 Then
			m_ServicePasswordEntered = True
		ElseIf a_args(ACTUAL_ACCESS_LEVEL).IntValue > 2 Then
			m_ServicePasswordEntered = True
			m_MasterPasswordEntered = True
		End If
	End Sub

	''' <summary>
	''' Wraps each host argument in CMyFunctionArguments, so edits stay local until
	''' UpdateDataToExternalControl copies them back. The array has the same length and order as
	''' a_args, which all slot constants rely on.
	''' </summary>
	Private Sub MyInitialize(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
		Dim i As Integer
		ReDim m_FunctionArguments(a_args.Length - 1)
		For i = 0 To a_args.Length - 1
			m_FunctionArguments(i) = New CMyFunctionArguments(a_args(i))
		Next
	End Sub

	''' <summary>
	''' Designer constructor: it builds the controls only, leaving m_FunctionArguments and HBT_1 as
	''' Nothing.
	''' </summary>
	Public Sub New()
		InitializeComponent()
	End Sub

	''' <summary>
	''' Closing is allowed only on page 0. It drops the argument copy and disposes the control
	''' before the base Close. On any other page it warns and returns False, so the host keeps the
	''' wizard open.
	''' </summary>
	Public Overrides Function Close() As Boolean
		If m_ActualState = eState.Step0 Then
			m_FunctionArguments = Nothing
			Dispose(True)
			Return MyBase.Close()
		Else
			With Translator
				AppEnvironment.ShowMessage(.GetEntry("msg_MethodInProgress"), .GetEntry("Ctrl_ExportImport"), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
			End With
			Return False
		End If
	End Function

	''' <summary>
	''' The Nothing check makes a call before the controls exist stop after the base translation.
	''' Any exception ends the method silently and skips the remaining texts and the UpdateGUI call.
	''' </summary>
	Public Overrides Sub SetLanguage(ByVal a_lng As String)
		Try
			MyBase.SetLanguage(a_lng)

			If IsNothing(rbActionImport) Then Exit Sub

			With Translator
				rbActionImport.Text = .GetEntry("ExpImp_Import")
				rbActionExport.Text = .GetEntry("ExpImp_Export")
				cbxExportES.Text = .GetEntry("ExpImp_WithEmptySpectrum")
				lbl_ExportInfo.Text = .GetEntry("ExpImp_ExportInfo")

				lblFileIdentification.Text = .GetEntry("ExpImp_FileID")
				lblDeviceDescr.Text = .GetEntry("ExpImp_DeviceDescr")
				lblFileComment.Text = .GetEntry("ExpImp_FileComment")

				cbSelectAll.Text = .GetEntry("ExpImp_SelectAll")
				cbConfigData.Text = .GetEntry("ExpImp_ConfigData")
				cbConversionData.Text = .GetEntry("ExpImp_ConversionData")
				cbEmptySpectrum.Text = .GetEntry("ExpImp_EmptySpectrum")
				cbServiceData.Text = .GetEntry("ExpImp_ServiceData")
				cbCalibData.Text = .GetEntry("ExpImp_CalibData")
				lblSelectCalibData.Text = .GetEntry("ExpImp_SelectCalibData")

				HBT_1.TransferText = .GetEntry("txt_ES_ReadSpectrumCmpx")
			End With

			UpdateGUI()
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' Hides all three panels, then shows and labels only the one for m_ActualState, choosing texts
	''' and visibility by the selected action.
	''' </summary>
	Private Sub UpdateGUI()
		pnl_Step0.Visible = False
		pnl_Step1.Visible = False
		pnl_Step2.Visible = False

		Select Case m_ActualState
			Case eState.Step0
				lbl_Step0_Header.Text = Translator.GetEntry("ExpImp_StartText")
				If rbActionImport.Checked = True Then
					cbxExportES.Visible = False
					lbl_ExportInfo.Visible = False
				Else
					cbxExportES.Visible = True
					' Reading the empty spectrum needs a communication item on argument 0. With an
					' empty item the option is disabled and unchecked, so StateChanged sends an
					' export straight to page 2.
					cbxExportES.Enabled = m_FunctionArguments(0).CommunicationItem <> ""
					If cbxExportES.Enabled = False Then cbxExportES.Checked = False
					lbl_ExportInfo.Visible = True
				End If
				pnl_Step0.Visible = True

			Case eState.Step1
				' Export uses page 1 only as a progress page for the spectrum read, while import
				' uses it for choosing data groups.
				If rbActionExport.Checked = True Then
					lbl_Step1_Header.Visible = False
					lbl_Step1_Bottom.Visible = False
					pnl_DataSelector.Visible = False
					HBT_1.Visible = True
				Else
					lbl_Step1_Header.Text = Translator.GetEntry("ExpImp_SelectData")
					lbl_Step1_Bottom.Text = Translator.GetEntry("ExpImp_PressNextToContinue")
					' The master code implies service rights. With neither flag set, the password
					' box is cleared and shown and both restricted groups are locked.
					If m_MasterPasswordEntered = True Then
						cbServiceData.Enabled = True
						cbCalibData.Enabled = True
						txtEnterPassword.Visible = False
						lblSelectCalibData.Visible = False
					ElseIf m_ServicePasswordEntered = True Then
						cbServiceData.Enabled = True
						cbCalibData.Enabled = False
						txtEnterPassword.Visible = False
						lblSelectCalibData.Visible = False
					Else
						cbServiceData.Enabled = False
						cbCalibData.Enabled = False
						txtEnterPassword.Text = ""
						txtEnterPassword.Visible = True
						lblSelectCalibData.Visible = True
					End If

					lbl_Step1_Header.Visible = True
					lbl_Step1_Bottom.Visible = True
					pnl_DataSelector.Visible = True
					HBT_1.Visible = False
				End If
				pnl_Step1.Visible = True

			Case eState.Step2
				If rbActionExport.Checked = True Then
					lbl_Step2_Header.Text = Translator.GetEntry("ExpImp_ExportFileInfo")
					lbl_Step2_Bottom.Text = Translator.GetEntry("ExpImp_PressFinishForExport")
					lblCommentBlock.Text = Translator.GetEntry("ExpImp_ExportCommentBlock")

					txtFileComment.Enabled = True
					txtCommentBlock.Enabled = True
					lblFileIdentification.Visible = True
					txtFileIdentification.Visible = True
					' Export shows the file identification row at the top, so the remaining rows
					' start at 40 pixels; import hides that row and starts them at 0.
					AdjustControls(40)
				Else
					lbl_Step2_Header.Text = Translator.GetEntry("ExpImp_ImportFileInfo")
					lbl_Step2_Bottom.Text = Translator.GetEntry("ExpImp_PressFinishForImport")
					lblCommentBlock.Text = Translator.GetEntry("ExpImp_ImportCommentBlock")

					txtFileComment.Enabled = False
					txtCommentBlock.Enabled = False
					lblFileIdentification.Visible = False
					txtFileIdentification.Visible = False
					AdjustControls(0)
				End If
				pnl_Step2.Visible = True

		End Select
	End Sub

	''' <summary>
	''' Stacks three label and text box pairs at 40-pixel steps from a_Top, each box directly under
	''' its label. For example, a_Top = 40 puts the labels at 40, 80 and 120.
	''' </summary>
	Private Sub AdjustControls(ByVal a_Top As Integer)
		lblDeviceDescr.Top = a_Top
		txtDeviceDescr.Top = lblDeviceDescr.Top + lblDeviceDescr.Height
		lblFileComment.Top = lblDeviceDescr.Top + 40
		txtFileComment.Top = lblFileComment.Top + lblFileComment.Height
		lblCommentBlock.Top = lblFileComment.Top + 40
		txtCommentBlock.Top = lblCommentBlock.Top + lblCommentBlock.Height
	End Sub

	''' <summary>
	''' Returns the chosen path, or "" when the dialog is cancelled, private dialogs are disabled,
	''' or the opened file does not exist. StateChanged treats "" as a reason to stay on page 0.
	''' Both dialogs start in the user's Documents folder.
	''' </summary>
	Private Function SelectFileName() As String
		Dim l_FileName As String = ""

		If AppEnvironment.PrivateDialogEnabled = True Then
			If rbActionExport.Checked = True Then
				dlgSaveFile.InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
				If dlgSaveFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
					l_FileName = dlgSaveFile.FileName
				End If
			Else
				dlgOpenFile.InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
				If dlgOpenFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
					l_FileName = dlgOpenFile.FileName
					' The existence check runs after the open dialog, and a missing file clears
					' the result so the import is not attempted.
					If System.IO.File.Exists(l_FileName) = False Then
						AppEnvironment.ShowMessage("File not found.", Translator.GetEntry("Ctrl_ExportImport"), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
						l_FileName = ""
					End If
				End If
			End If
		Else
			AppEnvironment.ShowMessage(Translator.GetEntry("msg_PrivateDialogDisabled"), Translator.GetEntry("Ctrl_ExportImport"), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
		End If

		Return l_FileName
	End Function

	''' <summary>
	''' Builds the three-line header in a fixed order (identification, comment, description) and
	''' writes it with the comment block, the empty spectrum and the whole argument array. Any
	''' exception from ExportData turns into a False result.
	''' </summary>
	Private Function DoExport(ByVal a_FileName As String) As Boolean
		Dim l_Dev As CRecordsFile = New CRecordsFile()
		Dim myFileIdentification(2) As String
		Dim l_result As Boolean

		myFileIdentification(0) = C_FILE_IDENTIFICATION
		myFileIdentification(1) = txtFileComment.Text
		myFileIdentification(2) = txtDeviceDescr.Text
		' m_ESRawData is Nothing here unless JobFinished stored a spectrum during this run.
		l_Dev.EmptySpectrum = m_ESRawData
		Try
			l_Dev.ExportData(a_FileName, myFileIdentification, txtCommentBlock.Text, m_FunctionArguments)
			l_result = True
		Catch ex As Exception
			l_result = False
		End Try

		Return l_result
	End Function

	''' <summary>
	''' Opens the file, classifies its FileId and copies header texts into the page-2 boxes and data
	''' into the fields. It returns False when the open fails, the identifier is unknown, or either
	''' data block is Nothing. Fields set before that last check keep their new values when it
	''' fails.
	''' </summary>
	Private Function UploadDataFromFile(ByVal a_FileName As String) As Boolean
		Dim l_Dev As New CRecordsFile()

		If l_Dev.OpenRecords(a_FileName, AppEnvironment) = True Then
			' A FileId equal to either current identifier takes the Else branch as current format.
			' The old identifier sets m_IsThisConfigAnOldVersion and loads the same data, and
			' anything else is rejected.
			If l_Dev.FileId <> C_FILE_IDENTIFICATION And l_Dev.FileId <> C_JALDETO_IDENTIFICATION Then
				If l_Dev.FileId = C_FILE_IDENTIFICATION_OLD_VERSION Then
					m_IsThisConfigAnOldVersion = True
					txtFileComment.Text = l_Dev.FileComment
					txtDeviceDescr.Text = l_Dev.DeviceDescription
					txtCommentBlock.Text = l_Dev.CommentData
					m_Configuration = l_Dev.Configuration()
					m_Conversion = l_Dev.Conversion()
					m_HeaderDeviceID.FirmwareVersionConverter = l_Dev.ReadFirmwareVersionConverter
					m_HeaderDeviceID.FirmwareVersionSensor = l_Dev.ReadFirmwareVersionSensor
					m_HeaderDeviceID.FirmwareVersionHMI = l_Dev.ReadFirmwareVersionHMI
					m_HeaderDeviceID.ConvertSerNum = l_Dev.ReadDeviceSerialNumber
				Else
					Return False
				End If
			Else
				m_IsThisConfigAnOldVersion = False
				txtFileComment.Text = l_Dev.FileComment
				txtDeviceDescr.Text = l_Dev.DeviceDescription
				txtCommentBlock.Text = l_Dev.CommentData
				m_Configuration = l_Dev.Configuration()
				m_Conversion = l_Dev.Conversion()
				m_HeaderDeviceID.FirmwareVersionConverter = l_Dev.ReadFirmwareVersionConverter
				m_HeaderDeviceID.FirmwareVersionSensor = l_Dev.ReadFirmwareVersionSensor
				m_HeaderDeviceID.FirmwareVersionHMI = l_Dev.ReadFirmwareVersionHMI
				m_HeaderDeviceID.ConvertSerNum = l_Dev.ReadDeviceSerialNumber
			End If
			l_Dev.Close()
		Else
			Return False
		End If

		' A configuration or conversion block that comes back as Nothing makes the file count as
		' corrupt, and StateChanged then stays on page 0.
		If IsNothing(m_Configuration) Or IsNothing(m_Conversion) Then
			Return False
		End If

		Return True
	End Function

	''' <summary>
	''' Copies the groups ticked on page 1 from the loaded structures into argument slots.
	''' Configuration uses offsets +0 to +10, +15 to +25 and, for current-format files, +34 to +59;
	''' service uses +11 and +26; calibration uses +12 to +14 and +27 to +33. The previous-unit and
	''' firmware slots are written whatever is ticked. An exception returns False, but writes made
	''' before it remain.
	''' </summary>
	Private Function DoImport(ByVal a_Cfg As CDeviceTrendStructures.SConfiguration, _
							ByVal a_Conv As CDeviceTrendStructures.SConversion, _
							ByVal a_DevId As CDeviceTrendStructures.SDeviceID) As Boolean
		Dim l_PointIndex As Integer

		Try
			If cbConfigData.Checked = True Then
				'the length of tag should be less than 9
				If a_Cfg.Tag.Length > 8 Then
					' Tags are cut to their first 8 characters; a 10-character tag keeps
					' characters 1 to 8.
					a_Cfg.Tag = a_Cfg.Tag.Substring(0, 8)
				End If
				m_FunctionArguments(CFG_PRMS_OFFSET).Value = a_Cfg.Tag
				m_FunctionArguments(CFG_PRMS_OFFSET + 1).IntValue = a_Cfg.LengthUnit
				m_FunctionArguments(CFG_PRMS_OFFSET + 2).IntValue = a_Cfg.ConversionUnit

				m_FunctionArguments(CFG_PRMS_OFFSET + 3).IntValue = a_Cfg.DisplayLanguage
				m_FunctionArguments(CFG_PRMS_OFFSET + 4).IntValue = a_Cfg.DisplayLengthUnit
				m_FunctionArguments(CFG_PRMS_OFFSET + 5).IntValue = a_Cfg.DisplayVolumeUnit

				m_FunctionArguments(CFG_PRMS_OFFSET + 6).IntValue = a_Cfg.OutputFct
				m_FunctionArguments(CFG_PRMS_OFFSET + 7).IntValue = a_Cfg.OutputRange
				m_FunctionArguments(CFG_PRMS_OFFSET + 8).IntValue = a_Cfg.OutputErrorDelay

				m_FunctionArguments(CFG_PRMS_OFFSET + 9).IntValue = a_Cfg.ApplicationMode
				m_FunctionArguments(CFG_PRMS_OFFSET + 10).IntValue = a_Cfg.AutoProductEpsilonR

				' These two values are stored as text through Value, while the other numeric
				' fields use DoubleValue.
				m_FunctionArguments(CFG_PRMS_OFFSET + 15).Value = a_Cfg.TankHeight.ToString
				m_FunctionArguments(CFG_PRMS_OFFSET + 16).Value = a_Cfg.TimeConstant.ToString
				m_FunctionArguments(CFG_PRMS_OFFSET + 17).DoubleValue = a_Cfg.CurrentScale_Min
				m_FunctionArguments(CFG_PRMS_OFFSET + 18).DoubleValue = a_Cfg.CurrentScale_Max
				m_FunctionArguments(CFG_PRMS_OFFSET + 19).DoubleValue = a_Cfg.ProbeLength
				m_FunctionArguments(CFG_PRMS_OFFSET + 20).DoubleValue = a_Cfg.BlockingDistance
				m_FunctionArguments(CFG_PRMS_OFFSET + 21).DoubleValue = a_Cfg.MeasurementThreshold
				m_FunctionArguments(CFG_PRMS_OFFSET + 22).DoubleValue = a_Cfg.ProbeEndThreshold
				m_FunctionArguments(CFG_PRMS_OFFSET + 23).DoubleValue = a_Cfg.EpsilonRGas
				m_FunctionArguments(CFG_PRMS_OFFSET + 24).DoubleValue = a_Cfg.EpsilonRProduct
				m_FunctionArguments(CFG_PRMS_OFFSET + 25).DoubleValue = a_Cfg.TracingVelocity
				' Old-format files carry no values for these slots, so the slots keep whatever
				' they held before the import.
				If Not m_IsThisConfigAnOldVersion Then
					'TFT005 specific parameters
					m_FunctionArguments(CFG_PRMS_OFFSET + 34).DoubleValue = a_Cfg.DetectionDelay
					m_FunctionArguments(CFG_PRMS_OFFSET + 35).DoubleValue = a_Cfg.DynamicSnapshotSize
					m_FunctionArguments(CFG_PRMS_OFFSET + 36).IntValue = a_Cfg.SnapshotMode
					m_FunctionArguments(CFG_PRMS_OFFSET + 37).IntValue = a_Cfg.AutoProbeEnable
					m_FunctionArguments(CFG_PRMS_OFFSET + 38).IntValue = a_Cfg.ProbeType
					m_FunctionArguments(CFG_PRMS_OFFSET + 39).IntValue = a_Cfg.EntireSearchMode
					m_FunctionArguments(CFG_PRMS_OFFSET + 40).DoubleValue = a_Cfg.MinimumWindow
					m_FunctionArguments(CFG_PRMS_OFFSET + 41).IntValue = a_Cfg.EmptyAlarm
					m_FunctionArguments(CFG_PRMS_OFFSET + 42).IntValue = a_Cfg.Option1
					m_FunctionArguments(CFG_PRMS_OFFSET + 43).DoubleValue = a_Cfg.Option2
					m_FunctionArguments(CFG_PRMS_OFFSET + 44).DoubleValue = a_Cfg.Option3
					m_FunctionArguments(CFG_PRMS_OFFSET + 45).DoubleValue = a_Cfg.Option4
					m_FunctionArguments(CFG_PRMS_OFFSET + 46).DoubleValue = a_Cfg.Option5
					m_FunctionArguments(CFG_PRMS_OFFSET + 47).IntValue = a_Cfg.Option6
					m_FunctionArguments(CFG_PRMS_OFFSET + 48).IntValue = a_Cfg.Option7
					m_FunctionArguments(CFG_PRMS_OFFSET + 49).IntValue = a_Cfg.Option8
					m_FunctionArguments(CFG_PRMS_OFFSET + 50).IntValue = a_Cfg.Option9
					m_FunctionArguments(CFG_PRMS_OFFSET + 51).IntValue = a_Cfg.Option10
					m_FunctionArguments(CFG_PRMS_OFFSET + 52).IntValue = a_Cfg.LinearityPt1_ref
					m_FunctionArguments(CFG_PRMS_OFFSET + 53).IntValue = a_Cfg.LinearityPt1_corr
					m_FunctionArguments(CFG_PRMS_OFFSET + 54).IntValue = a_Cfg.LinearityPt2_ref
					m_FunctionArguments(CFG_PRMS_OFFSET + 55).IntValue = a_Cfg.LinearityPt2_corr
					m_FunctionArguments(CFG_PRMS_OFFSET + 56).IntValue = a_Cfg.LinearityPt3_ref
					m_FunctionArguments(CFG_PRMS_OFFSET + 57).IntValue = a_Cfg.LinearityPt3_corr
					m_FunctionArguments(CFG_PRMS_OFFSET + 58).IntValue = a_Cfg.LinearityPt4_ref
					m_FunctionArguments(CFG_PRMS_OFFSET + 59).IntValue = a_Cfg.LinearityPt4_corr
				End If
			End If

			If cbConversionData.Checked = True Then
				m_FunctionArguments(CONVERSION_PRMS_OFFSET).IntValue = a_Conv.PointsNum
				m_FunctionArguments(CONVERSION_PRMS_OFFSET + 1).IntValue = a_Conv.LengthUnit
				m_FunctionArguments(CONVERSION_PRMS_OFFSET + 2).IntValue = a_Conv.VolumeUnit

				' Points are copied only when the count is at least 2. With 0 or 1 the count and
				' units are still written, but the level and volume slots keep their old values.
				' With PointsNum = 5, levels go to slots 67 to 71 and volumes to slots 97 to 101.
				If a_Conv.PointsNum >= 2 Then
					For l_PointIndex = 0 To a_Conv.PointsNum - 1
						m_FunctionArguments(CONVERSION_PRMS_OFFSET + 3 + l_PointIndex).DoubleValue = a_Conv.Level(l_PointIndex)
						m_FunctionArguments(CONVERSION_PRMS_OFFSET + 33 + l_PointIndex).DoubleValue = a_Conv.Volume(l_PointIndex)
					Next
				End If
			End If

			If cbServiceData.Checked Then
				m_FunctionArguments(CFG_PRMS_OFFSET + 11).IntValue = a_Cfg.ProbeEndPulseType
				m_FunctionArguments(CFG_PRMS_OFFSET + 26).DoubleValue = a_Cfg.CounterweightHeight
				' OR-ing in the edited flag keeps the other flag bits of slots 127 and 128.
				m_FunctionArguments(ACTUAL_ACCESS_LEVEL).TreeItemFlags = m_FunctionArguments(ACTUAL_ACCESS_LEVEL).TreeItemFlags Or TTreeItemFlags.itfFunctEdited        'Set Structure loaded flag
				m_FunctionArguments(ACTUAL_ACCESS_LEVEL + 1).TreeItemFlags = m_FunctionArguments(ACTUAL_ACCESS_LEVEL + 1).TreeItemFlags Or TTreeItemFlags.itfFunctEdited        'Set Structure loaded flag
			End If

			If cbCalibData.Checked Then
				' Calibration marks slots 130, 132, 131, 127 and 128 as edited, ORing the flag as
				' in the service group.
				m_FunctionArguments(ACTUAL_ACCESS_LEVEL + 3).TreeItemFlags = m_FunctionArguments(ACTUAL_ACCESS_LEVEL + 3).TreeItemFlags Or TTreeItemFlags.itfFunctEdited        'Set Structure loaded flag
				m_FunctionArguments(ACTUAL_ACCESS_LEVEL + 5).TreeItemFlags = m_FunctionArguments(ACTUAL_ACCESS_LEVEL + 5).TreeItemFlags Or TTreeItemFlags.itfFunctEdited        'Set Structure loaded flag
				m_FunctionArguments(ACTUAL_ACCESS_LEVEL + 4).TreeItemFlags = m_FunctionArguments(ACTUAL_ACCESS_LEVEL + 4).TreeItemFlags Or TTreeItemFlags.itfFunctEdited        'Set Structure loaded flag
				m_FunctionArguments(ACTUAL_ACCESS_LEVEL).TreeItemFlags = m_FunctionArguments(ACTUAL_ACCESS_LEVEL).TreeItemFlags Or TTreeItemFlags.itfFunctEdited      'Set Structure loaded flag
				m_FunctionArguments(ACTUAL_ACCESS_LEVEL + 1).TreeItemFlags = m_FunctionArguments(ACTUAL_ACCESS_LEVEL + 1).TreeItemFlags Or TTreeItemFlags.itfFunctEdited  'Set Structure loaded flag

				m_FunctionArguments(CFG_PRMS_OFFSET + 12).IntValue = a_Cfg.LevelLostAlarm
				m_FunctionArguments(CFG_PRMS_OFFSET + 13).IntValue = a_Cfg.InterfaceLostAlarm
				m_FunctionArguments(CFG_PRMS_OFFSET + 14).IntValue = a_Cfg.OverfillAlarm

				m_FunctionArguments(CFG_PRMS_OFFSET + 27).DoubleValue = a_Cfg.OffsetMeasurement
				m_FunctionArguments(CFG_PRMS_OFFSET + 28).DoubleValue = a_Cfg.CalspeedElec
				m_FunctionArguments(CFG_PRMS_OFFSET + 29).DoubleValue = a_Cfg.CalspeedMeca
				m_FunctionArguments(CFG_PRMS_OFFSET + 30).DoubleValue = a_Cfg.AttenuationFactor
				m_FunctionArguments(CFG_PRMS_OFFSET + 31).DoubleValue = a_Cfg.FullArea
				m_FunctionArguments(CFG_PRMS_OFFSET + 32).DoubleValue = a_Cfg.EmptyArea
				m_FunctionArguments(CFG_PRMS_OFFSET + 33).DoubleValue = a_Cfg.InterfaceMiniLayer
			End If

			' The length and conversion units are copied after the imports above, so the
			' "previous" slots receive any unit just loaded from the file.
			m_FunctionArguments(PREVIOUS_LENGTH_UNIT_CODE).IntValue = m_FunctionArguments(CFG_PRMS_OFFSET + 1).IntValue
			m_FunctionArguments(PREVIOUS_CONVERSION_UNIT_CODE).IntValue = m_FunctionArguments(CFG_PRMS_OFFSET + 2).IntValue

			' The firmware versions and serial number from the file header always overwrite slots
			' 0 to 3, whatever is ticked.
			m_FunctionArguments(FIRMWARE_VERSION).Value = a_DevId.FirmwareVersionConverter
			m_FunctionArguments(FIRMWARE_VERSION + 1).Value = a_DevId.FirmwareVersionSensor
			m_FunctionArguments(FIRMWARE_VERSION + 2).Value = a_DevId.FirmwareVersionHMI
			m_FunctionArguments(FIRMWARE_VERSION + 3).Value = a_DevId.ConvertSerNum

		Catch ex As Exception
			Return False
		End Try

		Return True
	End Function
	''' <summary>
	''' Uses the same slot mapping as DoImport, but writes through the base FunctionArguments
	''' property instead of m_FunctionArguments, and stores TankHeight and TimeConstant through
	''' DoubleValue.
	''' </summary>
	Private Function DoImportOldFunction(ByVal a_Cfg As CDeviceTrendStructures.SConfiguration, _
							ByVal a_Conv As CDeviceTrendStructures.SConversion, _
							ByVal a_DevId As CDeviceTrendStructures.SDeviceID) As Boolean
		Dim l_PointIndex As Integer

		Try
			If cbConfigData.Checked = True Then
				'the length of tag should be less than 9
				If a_Cfg.Tag.Length > 8 Then
					a_Cfg.Tag = a_Cfg.Tag.Substring(0, 8)
				End If
				Me.FunctionArguments(CFG_PRMS_OFFSET).Value = a_Cfg.Tag
				Me.FunctionArguments(CFG_PRMS_OFFSET + 1).IntValue = a_Cfg.LengthUnit
				Me.FunctionArguments(CFG_PRMS_OFFSET + 2).IntValue = a_Cfg.ConversionUnit

				Me.FunctionArguments(CFG_PRMS_OFFSET + 3).IntValue = a_Cfg.DisplayLanguage
				Me.FunctionArguments(CFG_PRMS_OFFSET + 4).IntValue = a_Cfg.DisplayLengthUnit
				Me.FunctionArguments(CFG_PRMS_OFFSET + 5).IntValue = a_Cfg.DisplayVolumeUnit

				Me.FunctionArguments(CFG_PRMS_OFFSET + 6).IntValue = a_Cfg.OutputFct
				Me.FunctionArguments(CFG_PRMS_OFFSET + 7).IntValue = a_Cfg.OutputRange
				Me.FunctionArguments(CFG_PRMS_OFFSET + 8).IntValue = a_Cfg.OutputErrorDelay

				Me.FunctionArguments(CFG_PRMS_OFFSET + 9).IntValue = a_Cfg.ApplicationMode
				Me.FunctionArguments(CFG_PRMS_OFFSET + 10).IntValue = a_Cfg.AutoProductEpsilonR

				Me.FunctionArguments(CFG_PRMS_OFFSET + 15).DoubleValue = a_Cfg.TankHeight
				Me.FunctionArguments(CFG_PRMS_OFFSET + 16).DoubleValue = a_Cfg.TimeConstant
				Me.FunctionArguments(CFG_PRMS_OFFSET + 17).DoubleValue = a_Cfg.CurrentScale_Min
				Me.FunctionArguments(CFG_PRMS_OFFSET + 18).DoubleValue = a_Cfg.CurrentScale_Max
				Me.FunctionArguments(CFG_PRMS_OFFSET + 19).DoubleValue = a_Cfg.ProbeLength
				Me.FunctionArguments(CFG_PRMS_OFFSET + 20).DoubleValue = a_Cfg.BlockingDistance
				Me.FunctionArguments(CFG_PRMS_OFFSET + 21).DoubleValue = a_Cfg.MeasurementThreshold
				Me.FunctionArguments(CFG_PRMS_OFFSET + 22).DoubleValue = a_Cfg.ProbeEndThreshold
				Me.FunctionArguments(CFG_PRMS_OFFSET + 23).DoubleValue = a_Cfg.EpsilonRGas
				Me.FunctionArguments(CFG_PRMS_OFFSET + 24).DoubleValue = a_Cfg.EpsilonRProduct
				Me.FunctionArguments(CFG_PRMS_OFFSET + 25).DoubleValue = a_Cfg.TracingVelocity
				If Not m_IsThisConfigAnOldVersion Then
					'TFT005 specific parameters
					Me.FunctionArguments(CFG_PRMS_OFFSET + 34).DoubleValue = a_Cfg.DetectionDelay
					Me.FunctionArguments(CFG_PRMS_OFFSET + 35).DoubleValue = a_Cfg.DynamicSnapshotSize
					Me.FunctionArguments(CFG_PRMS_OFFSET + 36).IntValue = a_Cfg.SnapshotMode
					Me.FunctionArguments(CFG_PRMS_OFFSET + 37).IntValue = a_Cfg.AutoProbeEnable
					Me.FunctionArguments(CFG_PRMS_OFFSET + 38).IntValue = a_Cfg.ProbeType
					Me.FunctionArguments(CFG_PRMS_OFFSET + 39).IntValue = a_Cfg.EntireSearchMode
					Me.FunctionArguments(CFG_PRMS_OFFSET + 40).DoubleValue = a_Cfg.MinimumWindow
					Me.FunctionArguments(CFG_PRMS_OFFSET + 41).IntValue = a_Cfg.EmptyAlarm
					Me.FunctionArguments(CFG_PRMS_OFFSET + 42).IntValue = a_Cfg.Option1
					Me.FunctionArguments(CFG_PRMS_OFFSET + 43).DoubleValue = a_Cfg.Option2
					Me.FunctionArguments(CFG_PRMS_OFFSET + 44).DoubleValue = a_Cfg.Option3
					Me.FunctionArguments(CFG_PRMS_OFFSET + 45).DoubleValue = a_Cfg.Option4
					Me.FunctionArguments(CFG_PRMS_OFFSET + 46).DoubleValue = a_Cfg.Option5
					Me.FunctionArguments(CFG_PRMS_OFFSET + 47).IntValue = a_Cfg.Option6
					Me.FunctionArguments(CFG_PRMS_OFFSET + 48).IntValue = a_Cfg.Option7
					Me.FunctionArguments(CFG_PRMS_OFFSET + 49).IntValue = a_Cfg.Option8
					Me.FunctionArguments(CFG_PRMS_OFFSET + 50).IntValue = a_Cfg.Option9
					Me.FunctionArguments(CFG_PRMS_OFFSET + 51).IntValue = a_Cfg.Option10
					Me.FunctionArguments(CFG_PRMS_OFFSET + 52).IntValue = a_Cfg.LinearityPt1_ref
					Me.FunctionArguments(CFG_PRMS_OFFSET + 53).IntValue = a_Cfg.LinearityPt1_corr
					Me.FunctionArguments(CFG_PRMS_OFFSET + 54).IntValue = a_Cfg.LinearityPt2_ref
					Me.FunctionArguments(CFG_PRMS_OFFSET + 55).IntValue = a_Cfg.LinearityPt2_corr
					Me.FunctionArguments(CFG_PRMS_OFFSET + 56).IntValue = a_Cfg.LinearityPt3_ref
					Me.FunctionArguments(CFG_PRMS_OFFSET + 57).IntValue = a_Cfg.LinearityPt3_corr
					Me.FunctionArguments(CFG_PRMS_OFFSET + 58).IntValue = a_Cfg.LinearityPt4_ref
					Me.FunctionArguments(CFG_PRMS_OFFSET + 59).IntValue = a_Cfg.LinearityPt4_corr
				End If
			End If

			If cbConversionData.Checked = True Then
				Me.FunctionArguments(CONVERSION_PRMS_OFFSET).IntValue = a_Conv.PointsNum
				Me.FunctionArguments(CONVERSION_PRMS_OFFSET + 1).IntValue = a_Conv.LengthUnit
				Me.FunctionArguments(CONVERSION_PRMS_OFFSET + 2).IntValue = a_Conv.VolumeUnit

				If a_Conv.PointsNum >= 2 Then
					For l_PointIndex = 0 To a_Conv.PointsNum - 1
						Me.FunctionArguments(CONVERSION_PRMS_OFFSET + 3 + l_PointIndex).DoubleValue = a_Conv.Level(l_PointIndex)
						Me.FunctionArguments(CONVERSION_PRMS_OFFSET + 33 + l_PointIndex).DoubleValue = a_Conv.Volume(l_PointIndex)
					Next
				End If
			End If

			If cbServiceData.Checked Then
				Me.FunctionArguments(CFG_PRMS_OFFSET + 11).IntValue = a_Cfg.ProbeEndPulseType
				Me.FunctionArguments(CFG_PRMS_OFFSET + 26).DoubleValue = a_Cfg.CounterweightHeight
				Me.FunctionArguments(ACTUAL_ACCESS_LEVEL).TreeItemFlags = Me.FunctionArguments(ACTUAL_ACCESS_LEVEL).TreeItemFlags Or TTreeItemFlags.itfFunctEdited        'Set Structure loaded flag
				Me.FunctionArguments(ACTUAL_ACCESS_LEVEL + 1).TreeItemFlags = Me.FunctionArguments(ACTUAL_ACCESS_LEVEL + 1).TreeItemFlags Or TTreeItemFlags.itfFunctEdited        'Set Structure loaded flag
			End If

			If cbCalibData.Checked Then
				Me.FunctionArguments(ACTUAL_ACCESS_LEVEL + 3).TreeItemFlags = Me.FunctionArguments(ACTUAL_ACCESS_LEVEL + 3).TreeItemFlags Or TTreeItemFlags.itfFunctEdited        'Set Structure loaded flag
				Me.FunctionArguments(ACTUAL_ACCESS_LEVEL + 5).TreeItemFlags = Me.FunctionArguments(ACTUAL_ACCESS_LEVEL + 5).TreeItemFlags Or TTreeItemFlags.itfFunctEdited        'Set Structure loaded flag
				Me.FunctionArguments(ACTUAL_ACCESS_LEVEL + 4).TreeItemFlags = Me.FunctionArguments(ACTUAL_ACCESS_LEVEL + 4).TreeItemFlags Or TTreeItemFlags.itfFunctEdited        'Set Structure loaded flag
				Me.FunctionArguments(ACTUAL_ACCESS_LEVEL).TreeItemFlags = Me.FunctionArguments(ACTUAL_ACCESS_LEVEL).TreeItemFlags Or TTreeItemFlags.itfFunctEdited      'Set Structure loaded flag
				Me.FunctionArguments(ACTUAL_ACCESS_LEVEL + 1).TreeItemFlags = Me.FunctionArguments(ACTUAL_ACCESS_LEVEL + 1).TreeItemFlags Or TTreeItemFlags.itfFunctEdited  'Set Structure loaded flag

				Me.FunctionArguments(CFG_PRMS_OFFSET + 12).IntValue = a_Cfg.LevelLostAlarm
				Me.FunctionArguments(CFG_PRMS_OFFSET + 13).IntValue = a_Cfg.InterfaceLostAlarm
				Me.FunctionArguments(CFG_PRMS_OFFSET + 14).IntValue = a_Cfg.OverfillAlarm

				Me.FunctionArguments(CFG_PRMS_OFFSET + 27).DoubleValue = a_Cfg.OffsetMeasurement
				Me.FunctionArguments(CFG_PRMS_OFFSET + 28).DoubleValue = a_Cfg.CalspeedElec
				Me.FunctionArguments(CFG_PRMS_OFFSET + 29).DoubleValue = a_Cfg.CalspeedMeca
				Me.FunctionArguments(CFG_PRMS_OFFSET + 30).DoubleValue = a_Cfg.AttenuationFactor
				Me.FunctionArguments(CFG_PRMS_OFFSET + 31).DoubleValue = a_Cfg.FullArea
				Me.FunctionArguments(CFG_PRMS_OFFSET + 32).DoubleValue = a_Cfg.EmptyArea
				Me.FunctionArguments(CFG_PRMS_OFFSET + 33).DoubleValue = a_Cfg.InterfaceMiniLayer
			End If

			Me.FunctionArguments(PREVIOUS_LENGTH_UNIT_CODE).IntValue = Me.FunctionArguments(CFG_PRMS_OFFSET + 1).IntValue
			Me.FunctionArguments(PREVIOUS_CONVERSION_UNIT_CODE).IntValue = Me.FunctionArguments(CFG_PRMS_OFFSET + 2).IntValue

			Me.FunctionArguments(FIRMWARE_VERSION).Value = a_DevId.FirmwareVersionConverter
			Me.FunctionArguments(FIRMWARE_VERSION + 1).Value = a_DevId.FirmwareVersionSensor
			Me.FunctionArguments(FIRMWARE_VERSION + 2).Value = a_DevId.FirmwareVersionHMI
			Me.FunctionArguments(FIRMWARE_VERSION + 3).Value = a_DevId.ConvertSerNum

		Catch ex As Exception
			Return False
		End Try

		Return True
	End Function

	''' <summary>
	''' Builds the argument list for CUnitConversion.DoUnitConversion from the constants at slot 136
	''' onward plus the length unit in slot 5. When none of configuration, service or calibration is
	''' ticked, l_args stays a zero-length array rather than Nothing, so the conversion is still
	''' called with an empty list.
	''' </summary>
	Private Sub UpdateUnitDependentValues()
		Dim l_args(-1) As IFunctionArgument

		If cbConfigData.Checked = True Then
			' Old-format files pass 10 arguments to the unit conversion and current files pass 8.
			' Both lists start with the constant and the length unit.
			If m_IsThisConfigAnOldVersion Then
				ReDim l_args(9)
				' For current-format files the list is slot 136, slot 5, then slots 137 to 142.
				l_args(0) = m_FunctionArguments(UNIT_DEPENDENT_CONSTANTS)
				l_args(1) = m_FunctionArguments(CFG_PRMS_OFFSET + 1)
				l_args(2) = m_FunctionArguments(UNIT_DEPENDENT_CONSTANTS + 1)
				l_args(3) = m_FunctionArguments(UNIT_DEPENDENT_CONSTANTS + 2)
				l_args(4) = m_FunctionArguments(UNIT_DEPENDENT_CONSTANTS + 3)
				l_args(5) = m_FunctionArguments(UNIT_DEPENDENT_CONSTANTS + 4)
				l_args(6) = m_FunctionArguments(UNIT_DEPENDENT_CONSTANTS + 5)
				l_args(7) = m_FunctionArguments(UNIT_DEPENDENT_CONSTANTS + 6)
				' The first two of the block that DoImport writes only for current-format files.
				l_args(8) = m_FunctionArguments(CFG_PRMS_OFFSET + 34)
				l_args(9) = m_FunctionArguments(CFG_PRMS_OFFSET + 35)
			Else
				ReDim l_args(7)
				l_args(0) = m_FunctionArguments(UNIT_DEPENDENT_CONSTANTS)
				l_args(1) = m_FunctionArguments(CFG_PRMS_OFFSET + 1)
				l_args(2) = m_FunctionArguments(UNIT_DEPENDENT_CONSTANTS + 1)
				l_args(3) = m_FunctionArguments(UNIT_DEPENDENT_CONSTANTS + 2)
				l_args(4) = m_FunctionArguments(UNIT_DEPENDENT_CONSTANTS + 3)
				l_args(5) = m_FunctionArguments(UNIT_DEPENDENT_CONSTANTS + 4)
				l_args(6) = m_FunctionArguments(UNIT_DEPENDENT_CONSTANTS + 5)
				l_args(7) = m_FunctionArguments(UNIT_DEPENDENT_CONSTANTS + 6)
			End If
		ElseIf (cbServiceData.Checked Or cbCalibData.Checked) Then
			' A service- or calibration-only import passes three entries, and the third is given
			' the length unit read from the file.
			ReDim l_args(2)
			l_args(0) = m_FunctionArguments(UNIT_DEPENDENT_CONSTANTS)
			l_args(1) = m_FunctionArguments(CFG_PRMS_OFFSET + 1)

			l_args(2) = m_FunctionArguments(UNIT_DEPENDENT_CONSTANTS + 1)
			l_args(2).IntValue = m_Configuration.LengthUnit
		End If

		If IsNothing(l_args) = False Then JALDETO.Conversion.CUnitConversion.DoUnitConversion(l_args, Me.AppEnvironment)
	End Sub

	''' <summary>
	''' Sender.Tag names the button. Cancel and Back are handled first and exit early; any other tag
	''' acts on the current page. a_NewState arrives as the proposed page and may be overridden,
	''' with State set to match. At the end m_ActualState takes a_NewState and the page is redrawn.
	''' Any exception is swallowed, leaving the page unchanged.
	''' </summary>
	Protected Overrides Sub StateChanged(ByVal Sender As JALDETO.GUI.Controls.CJaldetoButton, ByVal a_NewState As Integer)
		Try
			Dim l_Tag As String = Sender.Tag

			If l_Tag = "Cancel" Then
				' Cancel stops a spectrum read still in progress before returning to page 0.
				If HBT_1.IsInProgress Then HBT_1.TerminateJob()
				m_ActualState = eState.Step0
				UpdateGUI()
				Exit Sub

			ElseIf l_Tag = "Back" Then
				' Back lowers the incoming page by one, never below 0; for example, 2 becomes 1.
				If a_NewState > 0 Then
					a_NewState -= 1                              'Go to pevious state
				End If
				m_ActualState = a_NewState
				UpdateGUI()
				Exit Sub
			End If

			Select Case m_ActualState
				Case eState.Step0
					' Every pass through page 0 resets the selections, comments and stored
					' spectrum, so each run starts from a clean state.
					cbSelectAll.Checked = False
					cbConfigData.Checked = False
					cbConversionData.Checked = False
					cbEmptySpectrum.Visible = False
					cbEmptySpectrum.Checked = False
					cbServiceData.Checked = False
					cbCalibData.Checked = False
					txtFileComment.Text = ""
					txtCommentBlock.Text = ""
					m_ESRawData = Nothing

					' Only Next opens a file dialog; other tags still reach the final assignment
					' of a_NewState.
					If l_Tag = "Next" Then
						If AppEnvironment.PrivateDialogEnabled = True Then
							m_FileName = SelectFileName()
							If m_FileName = "" Then
								a_NewState = eState.Step0             'Stay on the same state
								State = a_NewState
							Else
								If rbActionImport.Checked = True Then
									txtDeviceDescr.Text = ""
									' A failed load keeps the wizard on page 0. On success
									' a_NewState stays as proposed, which leads to data selection.
									If UploadDataFromFile(m_FileName) = False Then
										AppEnvironment.ShowMessage(Translator.GetEntry("ExpImp_FileIsCorrupted"), Translator.GetEntry("ExpImp_Header"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
										a_NewState = eState.Step0             'Stay on the same state
										State = a_NewState
									End If
								Else
									' Export skips the data selection and goes straight to the
									' file header step, unless step 1 first reads the empty spectrum.
									a_NewState = If(cbxExportES.Checked, eState.Step1, eState.Step2)
									State = a_NewState
									' StartJob begins the read, and JobFinished later moves to
									' page 2 only when the spectrum is usable.
									If cbxExportES.Checked Then HBT_1.StartJob()
								End If
							End If
						Else
							AppEnvironment.ShowMessage(Translator.GetEntry("msg_PrivateDialogDisabled"), Translator.GetEntry("ExpImp_Header"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
							a_NewState = eState.Step0             'Stay on the same state
							State = a_NewState
						End If
					End If

				Case eState.Step1
					If rbActionImport.Checked = True Then
						' An import needs at least one group ticked before it can leave page 1.
						If (cbConfigData.Checked = False And cbConversionData.Checked = False And cbEmptySpectrum.Checked = False And cbServiceData.Checked = False And cbCalibData.Checked = False) Then
							AppEnvironment.ShowMessage(Translator.GetEntry("ExpImp_PleaseSelectData"), Translator.GetEntry("ExpImp_Header"), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
							a_NewState = eState.Step1
							State = eState.Step1
						End If
					End If

				Case eState.Step2
					If rbActionExport.Checked = True Then
						' DoExport returns False when ExportData throws, for example on a file
						' write error.
						If DoExport(m_FileName) = False Then
							AppEnvironment.ShowMessage(Translator.GetEntry("ExpImp_ExportError"), Translator.GetEntry("ExpImp_Header"), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
						End If
					Else            'Import to DTM
						If DoImport(m_Configuration, m_Conversion, m_HeaderDeviceID) = False Then
							AppEnvironment.ShowMessage(Translator.GetEntry("ExpImp_ImportError"), Translator.GetEntry("ExpImp_Header"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
						Else
							' Unit conversion runs on the imported slots before
							' RaiseUpdateDataEvent, so the host receives converted values. Neither
							' runs when DoImport fails.
							UpdateUnitDependentValues()
							RaiseUpdateDataEvent()
						End If
					End If
			End Select

			m_ActualState = a_NewState
			UpdateGUI()
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' Config and conversion always follow Select all. Service and calibration follow it only when
	''' enabled, so locked groups cannot be ticked this way.
	''' </summary>
	Private Sub cbSelectAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSelectAll.CheckedChanged
		With cbSelectAll
			cbConfigData.Checked = .Checked
			cbConversionData.Checked = .Checked
			If cbServiceData.Enabled Then cbServiceData.Checked = .Checked
			If cbCalibData.Enabled Then cbCalibData.Checked = .Checked
		End With
	End Sub

	''' <summary>
	''' Ticks every enabled group and unticks the disabled ones, since each box takes its own
	''' Enabled value.
	''' </summary>
	Private Sub btnSelectAllAllowed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectAllAllowed.Click
		cbConfigData.Checked = True
		cbConversionData.Checked = True
		cbEmptySpectrum.Checked = cbEmptySpectrum.Enabled
		cbServiceData.Checked = cbServiceData.Enabled
		cbCalibData.Checked = cbCalibData.Enabled
	End Sub

	Private Sub txtEnterPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEnterPassword.TextChanged
		' The codes are the appSettings ServicePassword and MasterPassword of the frame
		' application's configuration file. The check runs only at exactly 6 characters, the box's
		' MaxLength, so shorter input does nothing. After a wrong code the text stays, and deleting
		' and retyping a character repeats the check.
		If txtEnterPassword.Text.Length = 6 Then
			If txtEnterPassword.Text = ConfigurationManager.AppSettings("ServicePassword") Then               'service password
				m_ServicePasswordEntered = True
				AppEnvironment.ShowMessage(Translator.GetEntry("ExpImp_PasswordAccepted"), Translator.GetEntry("ExpImp_Header"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
				txtEnterPassword.Text = ""
				UpdateGUI()
			ElseIf txtEnterPassword.Text = ConfigurationManager.AppSettings("MasterPassword") Then           'master password
				' The master code sets both flags, and UpdateGUI then unlocks calibration and
				' hides the password box.
				m_ServicePasswordEntered = True
				m_MasterPasswordEntered = True
				AppEnvironment.ShowMessage(Translator.GetEntry("ExpImp_PasswordAccepted"), Translator.GetEntry("ExpImp_Header"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
				txtEnterPassword.Text = ""
				UpdateGUI()
			Else
				AppEnvironment.ShowMessage(Translator.GetEntry("ExpImp_PasswordIncorrect"), Translator.GetEntry("ExpImp_Header"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
			End If
		End If
	End Sub

	''' <summary>
	''' Switching to export also unchecks this button, so this one handler redraws page 0 for both
	''' radio buttons.
	''' </summary>
	Private Sub rbActionImport_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbActionImport.CheckedChanged
		UpdateGUI()
	End Sub

	Private Sub DataFromExternalControlUpdated() Handles MyBase.UpdateDataFromExternalControlFinished
	End Sub

	''' <summary>
	''' Redraws the page after the host has received the updated arguments.
	''' </summary>
	Private Sub DataToExternalControlUpdated() Handles MyBase.UpdateDataToExternalControlFinished
		UpdateGUI()
	End Sub

	''' <summary>
	''' Re-enables the wizard after an asynchronous communication error.
	''' </summary>
	Protected Overrides Sub ICommunication_ErrorAsyncEvent(ByVal a_args As ICommunicationItemEventArgs)
		Me.Enabled = True
	End Sub

	''' <summary>
	''' Every outcome first returns the wizard to page 0. Only a successful transfer whose GetES
	''' result is ES_Correct or ES_NotExist stores the raw data and moves on to page 2. Any other
	''' GetES result leaves page 0 with no spectrum stored, and a failed transfer aborts all pending
	''' asynchronous communication.
	''' </summary>
	Private Sub JobFinished(ByVal a_Reason As CHartBlockTransfer.eJobFinishedReason) Handles HBT_1.JobFinished
		HBT_1.Visible = False
		m_ActualState = eState.Step0
		Me.State = eState.Step0

		Dim l_RawData As String

		Select Case a_Reason
			Case CHartBlockTransfer.eJobFinishedReason.Success
				l_RawData = HBT_1.ExtractedData

				Dim l_ESData As New CHartBlockTransfer.T_EmptySpectrum
				Select Case HBT_1.GetES(l_ESData, l_RawData)
					Case CHartBlockTransfer.eESDataTest.ES_Correct, _
						 CHartBlockTransfer.eESDataTest.ES_NotExist

						m_ESRawData = l_RawData
						m_ActualState = eState.Step2
						Me.State = eState.Step2
				End Select
			Case Else
				Me.AppEnvironment.Communication.abortAllAsync()
		End Select

		UpdateGUI()
	End Sub

	''' <summary>
	''' Copies host values into each local wrapper by index. An exception, for example from a
	''' shorter a_parameters array, ends the loop silently and keeps the slots already updated.
	''' </summary>
	Public Overrides Sub UpdateDataFromExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment)
		Dim i As Integer
		Try
			For i = 0 To m_FunctionArguments.Length - 1
				CType(m_FunctionArguments(i), CMyFunctionArguments).UpdateFromMyArg(a_parameters(i))
			Next
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Copies each local wrapper back to the host argument at the same index, stopping silently on
	''' the first exception.
	''' </summary>
	Public Overrides Sub UpdateDataToExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment)
		Dim i As Integer

		Try
			For i = 0 To m_FunctionArguments.Length - 1
				CType(m_FunctionArguments(i), CMyFunctionArguments).UpdateToMyArg(a_parameters(i))
			Next
		Catch ex As Exception
		End Try
	End Sub
End Class
