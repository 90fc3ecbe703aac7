''' <summary>
''' Holds a local copy of one function argument's fields behind the IFunctionArgument interface,
''' with the value kept as a single string. One constructor sets all sixteen fields to empty or
''' neutral defaults. The other copies every field from another IFunctionArgument through
''' UpdateToMyArg. Callers can change the value as text or through DoubleValue and IntValue, which
''' convert to and from that one stored string, and then write only the value back with
''' UpdateFromMyArg. Name, ID, Unit, Range and the other read-only fields change here only by
''' copying again from a source argument.
''' </summary>
Class CMyFunctionArguments
    Implements IKS.DTM.PrivateFunctions.IFunctionArgument
    Private m_Comment As String
    Private m_CommunicationItem As String
    Private m_DataSource As IKS.DTM.PrivateFunctions.TDataSource
    Private m_DefaultValue As String
    Private m_DirectoryFlags As IKS.DTM.PrivateFunctions.TDirectoryFlags
    Private m_ErrorMessage As String
    Private m_IconIndex As Integer
    Private m_ID As String
    Private m_Name As String
    Private m_ParameterFlags As IKS.DTM.PrivateFunctions.TParameterFlags
    Private m_Range As String
    Private m_SeparatorFlags As IKS.DTM.PrivateFunctions.TSeparatorFlags
    Private m_ShortName As String
    Private m_TreeItemFlags As IKS.DTM.PrivateFunctions.TTreeItemFlags
    Private m_Unit As String
    Private m_Value As String

    Public Sub New()
        m_Comment = ""
        m_CommunicationItem = ""
        ' A fresh argument reports ConfigurationDefault as its data source until UpdateToMyArg
        ' overwrites it.
        m_DataSource = IKS.DTM.PrivateFunctions.TDataSource.ConfigurationDefault
        m_DefaultValue = ""
        ' A flag enum set to 0 has no bits set.
        m_DirectoryFlags = 0
        m_ErrorMessage = ""
        ' IconIndex is the only numeric field that does not start at 0. It starts at -1, while the
        ' flag fields start at 0.
        m_IconIndex = -1
        m_ID = ""
        m_Name = ""
        m_ParameterFlags = 0
        m_Range = ""
        m_SeparatorFlags = 0
        m_ShortName = ""
        m_TreeItemFlags = 0
        m_Unit = ""
        m_Value = ""
    End Sub

    ''' <summary>
    ''' a_arg must not be Nothing, because UpdateToMyArg reads its members directly and would throw
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal a_arg As IKS.DTM.PrivateFunctions.IFunctionArgument)
        UpdateToMyArg(a_arg)
    End Sub

  Public ReadOnly Property Comment() As String Implements IKS.DTM.PrivateFunctions.IFunctionArgument.Comment
    Get
      Return m_Comment
    End Get
  End Property

  Public ReadOnly Property CommunicationItem() As String Implements IKS.DTM.PrivateFunctions.IFunctionArgument.CommunicationItem
    Get
      Return m_CommunicationItem
    End Get
  End Property

  Public ReadOnly Property DataSource() As IKS.DTM.PrivateFunctions.TDataSource Implements IKS.DTM.PrivateFunctions.IFunctionArgument.DataSource
    Get
      Return m_DataSource
    End Get
  End Property

  Public ReadOnly Property DefaultValue() As String Implements IKS.DTM.PrivateFunctions.IFunctionArgument.DefaultValue
    Get
      Return m_DefaultValue
    End Get
  End Property

  Public Property DirectoryFlags() As IKS.DTM.PrivateFunctions.TDirectoryFlags Implements IKS.DTM.PrivateFunctions.IFunctionArgument.DirectoryFlags
    Get
      Return m_DirectoryFlags
    End Get
    Set(ByVal Value As IKS.DTM.PrivateFunctions.TDirectoryFlags)
      m_DirectoryFlags = Value
    End Set
  End Property

  Public Property DoubleValue() As Double Implements IKS.DTM.PrivateFunctions.IFunctionArgument.DoubleValue
    Get
      Dim l_dblResult As Double
      ' IsNumeric uses the current culture. A non-numeric or empty value skips the parse, so the
      ' getter returns the Double default of 0.
      If IsNumeric(m_Value) Then
                Dim hstring As String = m_Value
                ' Commas and points are both mapped to the current culture's decimal separator. As
                ' a result, "3,5" and "3.5" both read as 3.5 whether the culture uses a comma or a
                ' point.
                hstring = hstring.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                hstring = hstring.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                ' Double.Parse also uses the current culture, so it accepts the separator
                ' substituted just above.
                l_dblResult = Double.Parse(hstring)
      End If
      Return l_dblResult
    End Get
    Set(ByVal Value As Double)
      ' ToString formats with the current culture, so 2.5 is stored as "2,5" under a comma-decimal
      ' culture. Either form reads back correctly through DoubleValue and IntValue.
      m_Value = Value.ToString
    End Set
  End Property

  Public Property ErrorMessage() As String Implements IKS.DTM.PrivateFunctions.IFunctionArgument.ErrorMessage
    Get
      Return m_ErrorMessage
    End Get
    Set(ByVal Value As String)
      m_ErrorMessage = Value
    End Set
  End Property

  ''' <summary>
  ''' The token is ignored and the result is always Nothing. This method carries no Implements
  ''' clause, so it is not part of the IFunctionArgument contract.
  ''' </summary>
  Public Function GetObjectFromToken(ByVal a_strToken As String) As Object
    Return Nothing
  End Function

  Public Property IconIndex() As Integer Implements IKS.DTM.PrivateFunctions.IFunctionArgument.IconIndex
    Get
      Return m_IconIndex
    End Get
    Set(ByVal Value As Integer)
      m_IconIndex = Value
    End Set
  End Property

  Public ReadOnly Property ID() As String Implements IKS.DTM.PrivateFunctions.IFunctionArgument.ID
    Get
      Return m_ID
    End Get
  End Property

  Public Property IntValue() As Integer Implements IKS.DTM.PrivateFunctions.IFunctionArgument.IntValue
    Get
      Dim l_strString As String
      Dim l_dblSeparatorString As String
      Dim l_intResult As Integer
      ' As in DoubleValue, a non-numeric or empty value leaves the result at the Integer default
      ' of 0.
      If IsNumeric(m_Value) Then
                l_strString = m_Value
                l_strString = l_strString.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                l_strString = l_strString.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                ' The split uses only the first character of this separator. Both commas and
                ' points have already been turned into it, so either one marks the start of the
                ' fraction.
                l_dblSeparatorString = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                ' Everything from the first separator character onward is dropped, which truncates
                ' toward zero. "7,9" gives 7, "-2.5" gives -2 and ".5" gives 0. An integer part
                ' outside the Integer range makes CInt throw OverflowException.
                l_intResult = CInt(Val(l_strString.Split(l_dblSeparatorString.Chars(0))(0)))
      End If
      Return l_intResult
    End Get
    Set(ByVal Value As Integer)
      ' An integer is stored as plain digits with no separator. IntValue then reads it back
      ' unchanged, for example 42 gives "42" and then 42.
      m_Value = Value.ToString
    End Set
  End Property

  Public ReadOnly Property Name() As String Implements IKS.DTM.PrivateFunctions.IFunctionArgument.Name
    Get
      Return m_Name
    End Get
  End Property

  Public Property ParameterFlags() As IKS.DTM.PrivateFunctions.TParameterFlags Implements IKS.DTM.PrivateFunctions.IFunctionArgument.ParameterFlags
    Get
      Return m_ParameterFlags
    End Get
    Set(ByVal Value As IKS.DTM.PrivateFunctions.TParameterFlags)
      m_ParameterFlags = Value
    End Set
  End Property

  Public ReadOnly Property Range() As String Implements IKS.DTM.PrivateFunctions.IFunctionArgument.Range
    Get
      Return m_Range
    End Get
  End Property

  Public Property SeparatorFlags() As IKS.DTM.PrivateFunctions.TSeparatorFlags Implements IKS.DTM.PrivateFunctions.IFunctionArgument.SeparatorFlags
    Get
      Return m_SeparatorFlags
    End Get
    Set(ByVal Value As IKS.DTM.PrivateFunctions.TSeparatorFlags)
      m_SeparatorFlags = Value
    End Set
  End Property

  Public ReadOnly Property ShortName() As String Implements IKS.DTM.PrivateFunctions.IFunctionArgument.ShortName
    Get
      Return m_ShortName
    End Get
  End Property

  Public Property TreeItemFlags() As IKS.DTM.PrivateFunctions.TTreeItemFlags Implements IKS.DTM.PrivateFunctions.IFunctionArgument.TreeItemFlags
    Get
      Return m_TreeItemFlags
    End Get
    Set(ByVal Value As IKS.DTM.PrivateFunctions.TTreeItemFlags)
      m_TreeItemFlags = Value
    End Set
  End Property

  Public ReadOnly Property Unit() As String Implements IKS.DTM.PrivateFunctions.IFunctionArgument.Unit
    Get
      Return m_Unit
    End Get
  End Property

  ''' <summary>
  ''' Text stored here is returned as-is. DoubleValue and IntValue parse it on every read, so those
  ''' two getters reflect any change made through this setter.
  ''' </summary>
  Public Property Value() As String Implements IKS.DTM.PrivateFunctions.IFunctionArgument.Value
    Get
      Return m_Value
    End Get
    Set(ByVal Value As String)
      ' Inside this setter, Value refers to the parameter, not to the property.
      m_Value = Value
    End Set
  End Property

    ''' <summary>
    ''' Every field is overwritten, including the read-only ones and any local edits to
    ''' ErrorMessage, flags or IconIndex. a_arg must not be Nothing.
    ''' </summary>
    Public Sub UpdateToMyArg(ByVal a_arg As IKS.DTM.PrivateFunctions.IFunctionArgument)
        m_Comment = a_arg.Comment
        m_CommunicationItem = a_arg.CommunicationItem
        m_DataSource = a_arg.DataSource
        m_DefaultValue = a_arg.DefaultValue
        m_DirectoryFlags = a_arg.DirectoryFlags
        m_ErrorMessage = a_arg.ErrorMessage
        m_IconIndex = a_arg.IconIndex
        m_ID = a_arg.ID
        m_Name = a_arg.Name
        m_ParameterFlags = a_arg.ParameterFlags
        m_Range = a_arg.Range
        m_SeparatorFlags = a_arg.SeparatorFlags
        m_ShortName = a_arg.ShortName
        m_TreeItemFlags = a_arg.TreeItemFlags
        m_Unit = a_arg.Unit
        m_Value = a_arg.Value
    End Sub

    ''' <summary>
    ''' Only the value is written back to a_arg. Local changes to ErrorMessage, IconIndex or the
    ''' flag properties stay in this copy. The target receives the stored string exactly, including
    ''' whatever decimal separator the DoubleValue setter produced.
    ''' </summary>
    Public Sub UpdateFromMyArg(ByVal a_arg As IKS.DTM.PrivateFunctions.IFunctionArgument)
        a_arg.Value = m_Value
    End Sub

End Class
