Imports IKS.DTM.PrivateFunctions

''' <summary>
''' A method screen on one page: each argument's name, value and unit, the value open to editing.
''' Finish hands the edited values to the frame (RaiseUpdateDataEvent, then the frame takes them
''' through UpdateDataFromExternalControl); Cancel shows the values the page had again.
''' a_CaptionKey is the dictionary entry of the screen's caption.
''' </summary>
<CLSCompliant(False)> _
Public Class CMethodPage
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod

    Private ReadOnly m_FunctionArguments() As IFunctionArgument
    Private ReadOnly m_ValueBoxes As New List(Of TextBox)
    Protected ReadOnly pnl_Page As New TableLayoutPanel

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment, ByVal a_CaptionKey As String)
        MyBase.New(a_args, a_env)
        TranslatorKey = a_CaptionKey
        Size = New Size(632, 440)
        ReDim m_FunctionArguments(a_args.Length - 1)
        pnl_Page.Dock = DockStyle.Fill
        pnl_Page.AutoScroll = True
        pnl_Page.ColumnCount = 3
        For l_Index As Integer = 0 To a_args.Length - 1
            m_FunctionArguments(l_Index) = New CMyFunctionArguments(a_args(l_Index))
            Dim l_Value As New TextBox
            l_Value.Name = "txtValue" & l_Index
            l_Value.Width = 200
            m_ValueBoxes.Add(l_Value)
            pnl_Page.Controls.Add(New Label With {.Text = a_args(l_Index).Name, .AutoSize = True})
            pnl_Page.Controls.Add(l_Value)
            pnl_Page.Controls.Add(New Label With {.Text = a_args(l_Index).Unit, .AutoSize = True})
        Next
        Controls.Add(pnl_Page)
        pnl_Page.BringToFront()
        ShowValues()
        Translator.AddDictionaryFile("PrFunc_ha45d701")
        SetLanguage(a_env.Language)
    End Sub

    ''' <summary>The page's own copies of the arguments.</summary>
    Protected ReadOnly Property PageArguments() As IFunctionArgument()
        Get
            Return m_FunctionArguments
        End Get
    End Property

    ''' <summary>Runs on Finish after the edited values are taken; False keeps them from the frame and from the page.</summary>
    Protected Overridable Function FinishAccepted() As Boolean
        Return True
    End Function

    Private Sub ShowValues()
        For l_Index As Integer = 0 To m_ValueBoxes.Count - 1
            m_ValueBoxes(l_Index).Text = m_FunctionArguments(l_Index).Value
        Next
    End Sub

    Protected Overrides Sub StateChanged(ByVal Sender As JALDETO.GUI.Controls.CJaldetoButton, ByVal a_NewState As Integer)
        Select Case CStr(Sender.Tag)
            Case "Finish"
                Dim l_OldValues(m_ValueBoxes.Count - 1) As String
                For l_Index As Integer = 0 To m_ValueBoxes.Count - 1
                    l_OldValues(l_Index) = m_FunctionArguments(l_Index).Value
                    m_FunctionArguments(l_Index).Value = m_ValueBoxes(l_Index).Text
                Next
                If Not FinishAccepted() Then
                    ' Refused: the page keeps its values, so that Cancel shows them again.
                    For l_Index As Integer = 0 To m_ValueBoxes.Count - 1
                        m_FunctionArguments(l_Index).Value = l_OldValues(l_Index)
                    Next
                    Exit Sub
                End If
                RaiseUpdateDataEvent()
        End Select
        ShowValues()
    End Sub

    Public Overrides Sub UpdateDataFromExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        For l_Index As Integer = 0 To m_FunctionArguments.Length - 1
            CType(m_FunctionArguments(l_Index), CMyFunctionArguments).UpdateFromMyArg(a_parameters(l_Index))
        Next
    End Sub

    Public Overrides Sub UpdateDataToExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        For l_Index As Integer = 0 To m_FunctionArguments.Length - 1
            CType(m_FunctionArguments(l_Index), CMyFunctionArguments).UpdateToMyArg(a_parameters(l_Index))
        Next
        ShowValues()
    End Sub

End Class
