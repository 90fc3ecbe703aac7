' Stand-in for the DTM framework's private-functions interface (namespace IKS.DTM.PrivateFunctions):
' the argument list and the application environment that the framework hands to every private
' function it calls by name, and the interface of the controls those functions return. The frame
' (example/) builds CFunctionArgument and CAppEnvironment as the framework does.
Imports System.Globalization

Namespace IKS.DTM.PrivateFunctions

    Public Enum TDataSource
        ConfigurationDefault = 0
    End Enum

    <Flags()> Public Enum TDirectoryFlags
        None = 0
    End Enum

    <Flags()> Public Enum TParameterFlags
        None = 0
    End Enum

    <Flags()> Public Enum TSeparatorFlags
        None = 0
    End Enum

    <Flags()> Public Enum TTreeItemFlags
        None = 0
        itfFunctEdited = 1
    End Enum

    ''' <summary>One argument of a private function call: a device parameter of the DTM.</summary>
    Public Interface IFunctionArgument
        ReadOnly Property Comment() As String
        ReadOnly Property CommunicationItem() As String
        ReadOnly Property DataSource() As TDataSource
        ReadOnly Property DefaultValue() As String
        Property DirectoryFlags() As TDirectoryFlags
        Property DoubleValue() As Double
        Property ErrorMessage() As String
        Property IconIndex() As Integer
        ReadOnly Property ID() As String
        Property IntValue() As Integer
        ReadOnly Property Name() As String
        Property ParameterFlags() As TParameterFlags
        ReadOnly Property Range() As String
        Property SeparatorFlags() As TSeparatorFlags
        ReadOnly Property ShortName() As String
        Property TreeItemFlags() As TTreeItemFlags
        ReadOnly Property Unit() As String
        Property Value() As String
    End Interface

    Public Interface IAppEnvironment
        ReadOnly Property Language() As String
        ReadOnly Property UserLevel() As Integer
        ReadOnly Property PrivateDialogEnabled() As Boolean
        ''' <summary>Nothing while the DTM is offline.</summary>
        ReadOnly Property Communication() As ICommunication
        Function ShowMessage(ByVal a_Text As String, ByVal a_Caption As String, ByVal a_Buttons As MessageBoxButtons, _
                             ByVal a_Icon As MessageBoxIcon, ByVal a_DefaultButton As MessageBoxDefaultButton) As DialogResult
    End Interface

    ''' <summary>A control returned by a private function; the frame shows it and exchanges the arguments.</summary>
    Public Interface IExternGUIControl
        ''' <summary>Raised when the control has new values for the frame.</summary>
        Event UpdateData(ByVal a_Control As IExternGUIControl)
        ''' <summary>The frame takes the control's values into its arguments.</summary>
        Sub UpdateDataFromExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        ''' <summary>The frame hands its current arguments to the control.</summary>
        Sub UpdateDataToExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        Sub SetLanguage(ByVal a_lng As String)
        ''' <summary>False refuses the close.</summary>
        Function Close() As Boolean
    End Interface

    ''' <summary>The framework's argument object. Numbers are kept as text with "." as decimal point.</summary>
    Public Class CFunctionArgument
        Implements IFunctionArgument

        Private ReadOnly m_Name As String
        Private ReadOnly m_Unit As String
        Private ReadOnly m_Range As String
        Private ReadOnly m_CommunicationItem As String
        Private m_Value As String
        Private m_DirectoryFlags As TDirectoryFlags
        Private m_ErrorMessage As String = ""
        Private m_IconIndex As Integer = -1
        Private m_ParameterFlags As TParameterFlags
        Private m_SeparatorFlags As TSeparatorFlags
        Private m_TreeItemFlags As TTreeItemFlags

        Public Sub New(ByVal a_Name As String, ByVal a_Value As String, Optional ByVal a_Unit As String = "", _
                       Optional ByVal a_Range As String = "", Optional ByVal a_CommunicationItem As String = "")
            m_Name = a_Name
            m_Value = a_Value
            m_Unit = a_Unit
            m_Range = a_Range
            m_CommunicationItem = a_CommunicationItem
        End Sub

        Public ReadOnly Property Comment() As String Implements IFunctionArgument.Comment
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property CommunicationItem() As String Implements IFunctionArgument.CommunicationItem
            Get
                Return m_CommunicationItem
            End Get
        End Property

        Public ReadOnly Property DataSource() As TDataSource Implements IFunctionArgument.DataSource
            Get
                Return TDataSource.ConfigurationDefault
            End Get
        End Property

        Public ReadOnly Property DefaultValue() As String Implements IFunctionArgument.DefaultValue
            Get
                Return ""
            End Get
        End Property

        Public Property DirectoryFlags() As TDirectoryFlags Implements IFunctionArgument.DirectoryFlags
            Get
                Return m_DirectoryFlags
            End Get
            Set(ByVal value As TDirectoryFlags)
                m_DirectoryFlags = value
            End Set
        End Property

        ''' <summary>Text that is no number reads as 0.</summary>
        Public Property DoubleValue() As Double Implements IFunctionArgument.DoubleValue
            Get
                Dim l_Result As Double
                Double.TryParse(m_Value.Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, l_Result)
                Return l_Result
            End Get
            Set(ByVal value As Double)
                m_Value = value.ToString("R", CultureInfo.InvariantCulture)
            End Set
        End Property

        Public Property ErrorMessage() As String Implements IFunctionArgument.ErrorMessage
            Get
                Return m_ErrorMessage
            End Get
            Set(ByVal value As String)
                m_ErrorMessage = value
            End Set
        End Property

        Public Property IconIndex() As Integer Implements IFunctionArgument.IconIndex
            Get
                Return m_IconIndex
            End Get
            Set(ByVal value As Integer)
                m_IconIndex = value
            End Set
        End Property

        Public ReadOnly Property ID() As String Implements IFunctionArgument.ID
            Get
                Return m_Name
            End Get
        End Property

        ''' <summary>The whole part of the number, cut toward zero.</summary>
        Public Property IntValue() As Integer Implements IFunctionArgument.IntValue
            Get
                Return CInt(Math.Truncate(DoubleValue))
            End Get
            Set(ByVal value As Integer)
                m_Value = value.ToString(CultureInfo.InvariantCulture)
            End Set
        End Property

        Public ReadOnly Property Name() As String Implements IFunctionArgument.Name
            Get
                Return m_Name
            End Get
        End Property

        Public Property ParameterFlags() As TParameterFlags Implements IFunctionArgument.ParameterFlags
            Get
                Return m_ParameterFlags
            End Get
            Set(ByVal value As TParameterFlags)
                m_ParameterFlags = value
            End Set
        End Property

        Public ReadOnly Property Range() As String Implements IFunctionArgument.Range
            Get
                Return m_Range
            End Get
        End Property

        Public Property SeparatorFlags() As TSeparatorFlags Implements IFunctionArgument.SeparatorFlags
            Get
                Return m_SeparatorFlags
            End Get
            Set(ByVal value As TSeparatorFlags)
                m_SeparatorFlags = value
            End Set
        End Property

        Public ReadOnly Property ShortName() As String Implements IFunctionArgument.ShortName
            Get
                Return m_Name
            End Get
        End Property

        Public Property TreeItemFlags() As TTreeItemFlags Implements IFunctionArgument.TreeItemFlags
            Get
                Return m_TreeItemFlags
            End Get
            Set(ByVal value As TTreeItemFlags)
                m_TreeItemFlags = value
            End Set
        End Property

        Public ReadOnly Property Unit() As String Implements IFunctionArgument.Unit
            Get
                Return m_Unit
            End Get
        End Property

        Public Property Value() As String Implements IFunctionArgument.Value
            Get
                Return m_Value
            End Get
            Set(ByVal value As String)
                m_Value = value
            End Set
        End Property
    End Class

    ''' <summary>The framework's application environment as the frame sets it up.</summary>
    Public Class CAppEnvironment
        Implements IAppEnvironment

        Public LanguageSetting As String = "en"
        Public UserLevelSetting As Integer = 1
        Public PrivateDialogSetting As Boolean = True
        Public CommunicationSetting As ICommunication

        Public ReadOnly Property Language() As String Implements IAppEnvironment.Language
            Get
                Return LanguageSetting
            End Get
        End Property

        Public ReadOnly Property UserLevel() As Integer Implements IAppEnvironment.UserLevel
            Get
                Return UserLevelSetting
            End Get
        End Property

        Public ReadOnly Property PrivateDialogEnabled() As Boolean Implements IAppEnvironment.PrivateDialogEnabled
            Get
                Return PrivateDialogSetting
            End Get
        End Property

        Public ReadOnly Property Communication() As ICommunication Implements IAppEnvironment.Communication
            Get
                Return CommunicationSetting
            End Get
        End Property

        ''' <summary>Shows the message box and returns the user's answer.</summary>
        Public Overridable Function ShowMessage(ByVal a_Text As String, ByVal a_Caption As String, ByVal a_Buttons As MessageBoxButtons, _
                                                ByVal a_Icon As MessageBoxIcon, ByVal a_DefaultButton As MessageBoxDefaultButton) As DialogResult Implements IAppEnvironment.ShowMessage
            Return MessageBox.Show(a_Text, a_Caption, a_Buttons, a_Icon, a_DefaultButton)
        End Function
    End Class

End Namespace
