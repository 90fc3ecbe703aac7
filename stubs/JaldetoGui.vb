' Stand-in for the maker's GUI library (namespaces JALDETO.GUI and JALDETO.GUI.Controls): the base of
' the method wizards with its Back / Next / Finish / Cancel buttons and step progress, the dictionary
' translator, and the wizard button.
Imports System.IO

Namespace JALDETO.GUI.Controls

    Public Class CJaldetoButton
        Inherits Button
    End Class

    ''' <summary>The wizard's bottom bar: the step progress and the four buttons, each tagged with its name.</summary>
    Public Class CJaldetoProgressBar
        Inherits Panel

        Private ReadOnly m_Progress As New ProgressBar
        Private ReadOnly m_Buttons As New List(Of CJaldetoButton)

        Public Sub New()
            m_Progress.SetBounds(8, 14, 150, 22)
            Controls.Add(m_Progress)
            For Each l_Name As String In New String() {"Back", "Next", "Finish", "Cancel"}
                Dim l_Button As New CJaldetoButton
                l_Button.Tag = l_Name
                l_Button.Text = l_Name
                l_Button.Name = "btn" & l_Name
                l_Button.SetBounds(170 + 86 * m_Buttons.Count, 12, 80, 26)
                m_Buttons.Add(l_Button)
                Controls.Add(l_Button)
            Next
        End Sub

        Public ReadOnly Property Buttons() As List(Of CJaldetoButton)
            Get
                Return m_Buttons
            End Get
        End Property

        Public Property Steps() As Integer
            Get
                Return m_Progress.Maximum
            End Get
            Set(ByVal value As Integer)
                m_Progress.Maximum = value
            End Set
        End Property

        Public Property CurrentStep() As Integer
            Get
                Return m_Progress.Value
            End Get
            Set(ByVal value As Integer)
                m_Progress.Value = Math.Max(0, Math.Min(value, m_Progress.Maximum))
            End Set
        End Property
    End Class

End Namespace

Namespace JALDETO.GUI

    ''' <summary>
    ''' Reads a dictionary file of "key=text" lines. The file is named after the dictionary with the
    ''' ending .txt and lies beside the assembly of the same name (else in the program's folder).
    ''' </summary>
    Public Class CJaldetoPrivateGUITranslator
        Private ReadOnly m_Entries As New Dictionary(Of String, String)

        Public Sub AddDictionaryFile(ByVal a_Name As String)
            Dim l_Folder As String = AppDomain.CurrentDomain.BaseDirectory
            For Each l_Assembly As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                If l_Assembly.GetName().Name = a_Name Then l_Folder = Path.GetDirectoryName(New Uri(l_Assembly.CodeBase).LocalPath)
            Next
            Dim l_File As String = Path.Combine(l_Folder, a_Name & ".txt")
            If Not File.Exists(l_File) Then Exit Sub
            For Each l_Line As String In File.ReadAllLines(l_File, Text.Encoding.UTF8)
                Dim l_Sep As Integer = l_Line.IndexOf("="c)
                If l_Sep > 0 Then m_Entries(l_Line.Substring(0, l_Sep).Trim) = l_Line.Substring(l_Sep + 1)
            Next
        End Sub

        ''' <summary>The entry's text, or the key itself when no dictionary has it.</summary>
        Public Function GetEntry(ByVal a_Key As String) As String
            Dim l_Text As String = Nothing
            If m_Entries.TryGetValue(a_Key, l_Text) Then Return l_Text
            Return a_Key
        End Function
    End Class

    ''' <summary>
    ''' Base of the method wizards. Next passes State + 1 to StateChanged, Back the current State,
    ''' Finish and Cancel 0; State is set to the step the button leads to before StateChanged runs,
    ''' so the wizard may set it again to stay where it is.
    ''' </summary>
    Public Class CJaldetoAuxGUIMethod
        Inherits UserControl
        Implements IExternGUIControl

        Protected Friend WithEvents CJaldetoProgressBar1 As Controls.CJaldetoProgressBar
        Private ReadOnly m_Translator As New CJaldetoPrivateGUITranslator
        Private ReadOnly m_AppEnvironment As IAppEnvironment
        Private ReadOnly m_FunctionArguments() As IFunctionArgument
        Private m_State As Integer
        Private m_Steps As Integer
        Private m_TranslatorKey As String = ""

        Public Event UpdateData(ByVal a_Control As IExternGUIControl) Implements IExternGUIControl.UpdateData
        Public Event UpdateDataFromExternalControlFinished()
        Public Event UpdateDataToExternalControlFinished()

        Public Sub New()
            CJaldetoProgressBar1 = New Controls.CJaldetoProgressBar
            CJaldetoProgressBar1.Name = "CJaldetoProgressBar1"
            CJaldetoProgressBar1.Dock = DockStyle.Bottom
            CJaldetoProgressBar1.Height = 50
            Controls.Add(CJaldetoProgressBar1)
            For Each l_Button As Controls.CJaldetoButton In CJaldetoProgressBar1.Buttons
                AddHandler l_Button.Click, AddressOf Button_Click
            Next
            UpdateButtons()
        End Sub

        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            Me.New()
            m_FunctionArguments = a_args
            m_AppEnvironment = a_env
            If a_env.Communication IsNot Nothing Then AddHandler a_env.Communication.ErrorAsyncEvent, AddressOf ICommunication_ErrorAsyncEvent
        End Sub

        Public ReadOnly Property Translator() As CJaldetoPrivateGUITranslator
            Get
                Return m_Translator
            End Get
        End Property

        Public ReadOnly Property AppEnvironment() As IAppEnvironment
            Get
                Return m_AppEnvironment
            End Get
        End Property

        ''' <summary>The arguments as the frame handed them over.</summary>
        Public ReadOnly Property FunctionArguments() As IFunctionArgument()
            Get
                Return m_FunctionArguments
            End Get
        End Property

        ''' <summary>The current step, 0 to Steps.</summary>
        Public Property State() As Integer
            Get
                Return m_State
            End Get
            Set(ByVal value As Integer)
                m_State = value
                UpdateButtons()
            End Set
        End Property

        ''' <summary>The last step; Finish is offered there.</summary>
        Public Property Steps() As Integer
            Get
                Return m_Steps
            End Get
            Set(ByVal value As Integer)
                m_Steps = value
                CJaldetoProgressBar1.Steps = value
                UpdateButtons()
            End Set
        End Property

        ''' <summary>The dictionary key of the control's caption.</summary>
        Public Property TranslatorKey() As String
            Get
                Return m_TranslatorKey
            End Get
            Set(ByVal value As String)
                m_TranslatorKey = value
            End Set
        End Property

        Private Sub UpdateButtons()
            CJaldetoProgressBar1.CurrentStep = m_State
            For Each l_Button As Controls.CJaldetoButton In CJaldetoProgressBar1.Buttons
                Select Case CStr(l_Button.Tag)
                    Case "Back" : l_Button.Enabled = m_State > 0
                    Case "Next" : l_Button.Enabled = m_State < m_Steps
                    Case "Finish" : l_Button.Enabled = m_State = m_Steps
                End Select
            Next
        End Sub

        Private Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim l_Button As Controls.CJaldetoButton = CType(sender, Controls.CJaldetoButton)
            Dim l_NewState As Integer = 0
            Select Case CStr(l_Button.Tag)
                Case "Next"
                    l_NewState = m_State + 1
                    State = l_NewState
                Case "Back"
                    l_NewState = m_State
                    State = Math.Max(m_State - 1, 0)
                Case Else
                    State = 0
            End Select
            StateChanged(l_Button, l_NewState)
        End Sub

        ''' <summary>Called for every button; a_NewState as the class summary says.</summary>
        Protected Overridable Sub StateChanged(ByVal Sender As Controls.CJaldetoButton, ByVal a_NewState As Integer)
        End Sub

        ''' <summary>Tells the frame that the control has new values for it.</summary>
        Protected Sub RaiseUpdateDataEvent()
            RaiseEvent UpdateData(Me)
        End Sub

        Protected Overridable Sub ICommunication_ErrorAsyncEvent(ByVal a_args As IKS.Communication.ICommunicationItemEventArgs)
        End Sub

        Public Overridable Sub SetLanguage(ByVal a_lng As String) Implements IExternGUIControl.SetLanguage
            Text = m_Translator.GetEntry(m_TranslatorKey)
        End Sub

        Public Overridable Function Close() As Boolean Implements IExternGUIControl.Close
            If m_AppEnvironment IsNot Nothing AndAlso m_AppEnvironment.Communication IsNot Nothing Then
                RemoveHandler m_AppEnvironment.Communication.ErrorAsyncEvent, AddressOf ICommunication_ErrorAsyncEvent
            End If
            Return True
        End Function

        Public Overridable Sub UpdateDataFromExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        End Sub

        Public Overridable Sub UpdateDataToExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        End Sub

        Private Sub FrameTakesData(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment) Implements IExternGUIControl.UpdateDataFromExternalControl
            UpdateDataFromExternalControl(a_parameters, a_env)
            RaiseEvent UpdateDataFromExternalControlFinished()
        End Sub

        Private Sub FrameGivesData(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment) Implements IExternGUIControl.UpdateDataToExternalControl
            UpdateDataToExternalControl(a_parameters, a_env)
            RaiseEvent UpdateDataToExternalControlFinished()
        End Sub
    End Class

End Namespace
