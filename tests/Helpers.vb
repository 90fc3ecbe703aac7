Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The frame's environment, but its messages are recorded and answered instead of shown.</summary>
Friend Class CTestEnvironment
    Inherits CAppEnvironment

    Public ReadOnly Messages As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK

    Public Overrides Function ShowMessage(ByVal a_Text As String, ByVal a_Caption As String, ByVal a_Buttons As MessageBoxButtons, _
                                          ByVal a_Icon As MessageBoxIcon, ByVal a_DefaultButton As MessageBoxDefaultButton) As DialogResult
        Messages.Add(a_Text)
        Return Answer
    End Function
End Class

''' <summary>
''' While it lives, answers the modal boxes that the code under test opens (this is Mono's
''' WinForms): a message box is recorded and closed, a file dialog gets FileName.
''' </summary>
Friend Class CModalAnswers
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Public FileName As String
    Private WithEvents m_Timer As New System.Windows.Forms.Timer With {.Interval = 50}

    Public Sub New(Optional ByVal a_FileName As String = Nothing)
        FileName = a_FileName
        m_Timer.Start()
    End Sub

    Private Shared Function Field(ByVal a_Object As Object, ByVal a_Type As Type, ByVal a_Name As String) As Object
        Return a_Type.GetField(a_Name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(a_Object)
    End Function

    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        For Each l_Form As Form In Application.OpenForms.Cast(Of Form).ToList
            Select Case l_Form.GetType.Name
                Case "MessageBoxForm"
                    Messages.Add(CStr(Field(l_Form, l_Form.GetType, "msgbox_text")))
                    l_Form.Close()
                Case "DialogForm"
                    Dim l_Dialog As FileDialog = CType(Field(l_Form, l_Form.GetType, "owner"), FileDialog)
                    CType(Field(l_Dialog, GetType(FileDialog), "fileNameComboBox"), ComboBox).Text = FileName
                    GetType(FileDialog).GetMethod("OnClickOpenSaveButton", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(l_Dialog, New Object() {Nothing, EventArgs.Empty})
            End Select
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Timer.Dispose()
    End Sub
End Class

Friend Module Frame

    ''' <summary>Arguments named a0, a1, ... with the values given.</summary>
    Public Function Args(ByVal ParamArray a_Values() As String) As IFunctionArgument()
        Dim l_Args(a_Values.Length - 1) As IFunctionArgument
        For l_Index As Integer = 0 To a_Values.Length - 1
            l_Args(l_Index) = New CFunctionArgument("a" & l_Index, a_Values(l_Index))
        Next
        Return l_Args
    End Function

    ''' <summary>Shows the control in a window, as the frame does.</summary>
    Public Function Show(ByVal a_Control As Control) As Form
        Dim l_Form As New Form With {.ClientSize = a_Control.Size}
        l_Form.Controls.Add(a_Control)
        l_Form.Show()
        Application.DoEvents()
        Return l_Form
    End Function

    ''' <summary>Clicks the wizard button Back, Next, Finish or Cancel.</summary>
    Public Sub Click(ByVal a_Control As Control, ByVal a_Button As String)
        Dim l_Bar As JALDETO.GUI.Controls.CJaldetoProgressBar = a_Control.Controls.OfType(Of JALDETO.GUI.Controls.CJaldetoProgressBar).Single
        l_Bar.Buttons.Single(Function(b) CStr(b.Tag) = a_Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Takes the control's new values into a_Args whenever it raises its update event.</summary>
    Public Sub TakeUpdates(ByVal a_Control As IExternGUIControl, ByVal a_Args() As IFunctionArgument, ByVal a_Env As IAppEnvironment)
        AddHandler a_Control.UpdateData, Sub(c) c.UpdateDataFromExternalControl(a_Args, a_Env)
    End Sub

    ''' <summary>Lets the message loop run until a_Done or five seconds are over.</summary>
    Public Function WaitFor(ByVal a_Done As Func(Of Boolean)) As Boolean
        Dim l_End As Date = Date.Now.AddSeconds(5)
        While Not a_Done() AndAlso Date.Now < l_End
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Return a_Done()
    End Function

    Public Function TempFile(ByVal a_Name As String) As String
        Dim l_Folder As String = Path.Combine(Path.GetTempPath, "ha45d701-tests")
        Directory.CreateDirectory(l_Folder)
        Dim l_File As String = Path.Combine(l_Folder, a_Name)
        File.Delete(l_File)
        Return l_File
    End Function

End Module
