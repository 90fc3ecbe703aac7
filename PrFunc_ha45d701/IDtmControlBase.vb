''' <summary>
''' A control that a DTM window hosts: it is shown under its Caption, listed under its MenuEntry and
''' told when its data or its settings have changed.
''' </summary>
<CLSCompliant(False)> _
Public Interface IDtmControlBase
    ReadOnly Property Caption() As String
    ReadOnly Property MenuEntry() As String
    ''' <summary>Unique among the controls of a window.</summary>
    ReadOnly Property ControlName() As String
    ''' <summary>Nothing when the control has no configuration dialog.</summary>
    ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl
    Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
    ''' <summary>The data have changed.</summary>
    Sub UpdateControl()
    ''' <summary>The settings, such as the x axis, have changed.</summary>
    Sub UpdateControlSettings()
    Sub Close()
End Interface
