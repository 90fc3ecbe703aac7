Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

''' <summary>
''' Does the part of the FDT frame application, and no more:
'''   register | unregister         calls the DTM's COM registration functions as regasm does
'''   dtm                           creates the DTM by its ProgId and shows its panel and About box
'''   Class.Function [file] [options] calls a private function of PrFunc_ha45d701 by name
''' The argument file has one argument a line: name|value|unit|range|communication item.
''' Options: --device FILE (online: the device answers with the bytes of FILE), --level N (user
''' level, default 1), --language L (default en), --no-dialogs (private dialogs disabled).
''' </summary>
Public Module Frame

    ''' <summary>
    ''' The first word picks the command; any word other than register, unregister or dtm is taken
    ''' as Class.Function. With no words the usage line is shown and 2 is returned; otherwise the
    ''' result is 0, and exceptions propagate to the caller.
    ''' </summary>
    Public Function Main(ByVal a_CommandLine() As String) As Integer
        If a_CommandLine.Length = 0 Then
            Console.WriteLine("usage: Frame register | unregister | dtm | Class.Function [argument file] [--device FILE] [--level N] [--language L] [--no-dialogs]")
            Return 2
        End If
        Select Case a_CommandLine(0)
            Case "register", "unregister"
                Register(a_CommandLine(0) = "register")
            Case "dtm"
                ShowDtm()
            Case Else
                CallFunction(a_CommandLine)
        End Select
        Return 0
    End Function

    ''' <summary>Runs the registration functions of every public class of the DTM, and of its base classes, for that class.</summary>
    Public Sub Register(ByVal a_Register As Boolean)
        Dim l_Attribute As Type = If(a_Register, GetType(ComRegisterFunctionAttribute), GetType(ComUnregisterFunctionAttribute))
        ' Each exported type is walked up through its base classes, because a registration
        ' function may be declared on a base. DeclaredOnly finds each method once, at its own
        ' level. The function is passed the exported type, not the class that declares it, so one
        ' base function registers every derived class in turn.
        For Each l_Type As Type In GetType(ha45d701_1_00.CDtmMain).Assembly.GetExportedTypes()
            Dim l_Class As Type = l_Type
            While l_Class IsNot Nothing
                For Each l_Method As MethodInfo In l_Class.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
                    ' The registry is printed after each function that was run, so a type with
                    ' such functions at two levels is printed twice.
                    If l_Method.IsDefined(l_Attribute, False) Then
                        l_Method.Invoke(Nothing, New Object() {l_Type})
                        PrintRegistration(l_Type)
                    End If
                Next
                l_Class = l_Class.BaseType
            End While
        Next
    End Sub

    Private Sub PrintRegistration(ByVal a_Type As Type)
        Dim l_Path As String = IKS.DTM.FDT.Runtime.CRTRegisterServices.KeyPath(a_Type)
        Using l_Key As RegistryKey = Registry.CurrentUser.OpenSubKey(l_Path)
            ' After unregister the key is expected to be gone, and a missing key is reported as
            ' "removed".
            If l_Key Is Nothing Then
                Console.WriteLine("HKEY_CURRENT_USER\" & l_Path & ": removed")
                Exit Sub
            End If
            Console.WriteLine("HKEY_CURRENT_USER\" & l_Path)
            For Each l_Name As String In l_Key.GetValueNames()
                ' An empty value name is the key's default value.
                Console.WriteLine("  " & If(l_Name = "", "(default)", l_Name) & " = " & CStr(l_Key.GetValue(l_Name)))
            Next
        End Using
    End Sub

    ''' <summary>Creates the DTM and shows its panel, with buttons for the About box and for initialising the DTM.</summary>
    Public Sub ShowDtm()
        ' CreateObject resolves the ProgId through the COM registry, so "register" must have run
        ' first. The cast throws if the object isn't that class.
        Dim l_Dtm As DtmMainLib.DtmMain.CDtmMainPrototypeHART = CType(CreateObject("ha45d701_1_00.CDtmMain"), DtmMainLib.DtmMain.CDtmMainPrototypeHART)
        Dim l_Panel As New ha45d701_1_00.CDtmGUIControl
        Dim l_Form As New Form
        Dim l_About As New Button With {.Text = "About", .Dock = DockStyle.Left}
        Dim l_Initialise As New Button With {.Text = "Initialise DTM", .Dock = DockStyle.Left, .Width = 120}
        Dim l_Bar As New Panel With {.Dock = DockStyle.Top, .Height = 30}
        AddHandler l_About.Click, Sub() l_Dtm.AboutDialog()
        ' Environment is called at most once, because the button disables itself after the first
        ' click.
        AddHandler l_Initialise.Click, Sub()
                                           l_Dtm.Environment("Frame")
                                           l_Initialise.Enabled = False
                                       End Sub
        l_Bar.Controls.Add(l_Initialise)
        l_Bar.Controls.Add(l_About)
        l_Panel.Dock = DockStyle.Fill
        l_Form.Text = l_Panel.AssemblyName
        ' The size is taken from the panel's own size before docking, with room added for the bar.
        l_Form.ClientSize = New Size(l_Panel.Width, l_Panel.Height + l_Bar.Height)
        ' The Fill panel is added before the Top bar. WinForms docks later-added controls first,
        ' so the bar takes the top strip and the panel fills what is left.
        l_Form.Controls.Add(l_Panel)
        l_Form.Controls.Add(l_Bar)
        Application.Run(l_Form)
    End Sub

    ''' <summary>Reads the argument file; communication items are kept only online.</summary>
    Public Function ReadArguments(ByVal a_File As String, ByVal a_Online As Boolean) As IFunctionArgument()
        Dim l_Args As New List(Of IFunctionArgument)
        If a_File IsNot Nothing Then
            For Each l_Line As String In File.ReadAllLines(a_File)
                ' The four extra separators give every line at least five fields. For example,
                ' "Pressure|1.5" splits into Pressure, 1.5 and three empty fields.
                Dim l_Fields() As String = (l_Line & "||||").Split("|"c)
                l_Args.Add(New CFunctionArgument(l_Fields(0), l_Fields(1), l_Fields(2), l_Fields(3), If(a_Online, l_Fields(4), "")))
            Next
        End If
        Return l_Args.ToArray
    End Function

    ''' <summary>
    ''' Only the value field is rewritten; name, unit, range and communication item come from the
    ''' file's old line at the same index. The file needs at least as many lines as a_Args, and any
    ''' lines beyond are dropped. TrimEnd shortens "Pressure|2|||" to "Pressure|2".
    ''' </summary>
    Public Sub WriteArguments(ByVal a_File As String, ByVal a_Args() As IFunctionArgument)
        Dim l_Lines As New List(Of String)
        Dim l_Old() As String = File.ReadAllLines(a_File)
        For l_Index As Integer = 0 To a_Args.Length - 1
            Dim l_Fields() As String = (l_Old(l_Index) & "||||").Split("|"c)
            l_Lines.Add(String.Join("|", l_Fields(0), a_Args(l_Index).Value, l_Fields(2), l_Fields(3), l_Fields(4)).TrimEnd("|"c))
        Next
        File.WriteAllLines(a_File, l_Lines)
    End Sub

    ''' <summary>Calls the public shared function Class.Function of PrFunc_ha45d701 as the DTM's framework does.</summary>
    Public Sub CallFunction(ByVal a_CommandLine() As String)
        Dim l_File As String = Nothing
        Dim l_Env As New CAppEnvironment
        Dim l_Device As String = Nothing
        ' Each option takes the following word as its value, and any other word names the argument
        ' file, the last one winning. An option at the end with no value throws
        ' IndexOutOfRangeException.
        Dim l_Index As Integer = 1
        While l_Index < a_CommandLine.Length
            Select Case a_CommandLine(l_Index)
                Case "--device" : l_Index += 1 : l_Device = a_CommandLine(l_Index)
                Case "--level" : l_Index += 1 : l_Env.UserLevelSetting = Integer.Parse(a_CommandLine(l_Index))
                Case "--language" : l_Index += 1 : l_Env.LanguageSetting = a_CommandLine(l_Index)
                Case "--no-dialogs" : l_Env.PrivateDialogSetting = False
                Case Else : l_File = a_CommandLine(l_Index)
            End Select
            l_Index += 1
        End While
        ' Naming a device is what makes the call online: communication is set, and ReadArguments
        ' keeps the communication items.
        If l_Device IsNot Nothing Then l_Env.CommunicationSetting = New IKS.Communication.CCommunication(l_Device)
        Dim l_Args() As IFunctionArgument = ReadArguments(l_File, l_Device IsNot Nothing)

        Dim l_Name As String = a_CommandLine(0)
        ' The class is everything before the last dot, under the PrFunc_ha45d701 namespace;
        ' "CMethods.Foo" gives class PrFunc_ha45d701.CMethods and method Foo. An unknown class
        ' throws, and a name without a dot makes Substring throw.
        Dim l_Class As Type = GetType(PrFunc_ha45d701.CMethods).Assembly.GetType("PrFunc_ha45d701." & l_Name.Substring(0, l_Name.LastIndexOf("."c)), True)
        ' Every public shared overload with that name is called in turn; if none matches, nothing
        ' happens and nothing is printed.
        For Each l_Method As MethodInfo In l_Class.GetMethods(BindingFlags.Public Or BindingFlags.Static)
            If l_Method.Name <> l_Name.Substring(l_Name.LastIndexOf("."c) + 1) Then Continue For
            Dim l_Parameters() As ParameterInfo = l_Method.GetParameters()
            Dim l_Result As Object
            If l_Parameters.Length = 2 AndAlso l_Parameters(1).ParameterType Is GetType(IAppEnvironment) Then
                l_Result = l_Method.Invoke(Nothing, New Object() {l_Args, l_Env})
            Else
                ' Another form, such as SplitRange: the arguments' values are its parameters, and
                ' what it gives back by reference goes into them.
                Dim l_Values(l_Parameters.Length - 1) As Object
                For l_Param As Integer = 0 To l_Parameters.Length - 1
                    ' A ByRef parameter's type is the reference type, so its element type is the
                    ' one converted to.
                    Dim l_Type As Type = If(l_Parameters(l_Param).ParameterType.IsByRef, l_Parameters(l_Param).ParameterType.GetElementType, l_Parameters(l_Param).ParameterType)
                    ' Arguments match parameters by position, and there must be at least as many
                    ' arguments as parameters. An empty value passes Nothing, which Invoke turns
                    ' into the default for a value type.
                    l_Values(l_Param) = If(l_Args(l_Param).Value = "", Nothing, Convert.ChangeType(l_Args(l_Param).Value, l_Type, CultureInfo.InvariantCulture))
                Next
                l_Result = l_Method.Invoke(Nothing, l_Values)
                For l_Param As Integer = 0 To l_Parameters.Length - 1
                    ' Invoke writes ByRef results back into l_Values, and from there they are
                    ' copied into the arguments as invariant-culture strings.
                    If l_Parameters(l_Param).ParameterType.IsByRef Then l_Args(l_Param).Value = Convert.ToString(l_Values(l_Param), CultureInfo.InvariantCulture)
                Next
            End If

            If TypeOf l_Result Is IExternGUIControl Then
                ShowControl(CType(l_Result, IExternGUIControl), l_Args, l_Env, l_File)
            Else
                ' Prints the result with the parameter type names, for example
                ' "CMethods.Foo(String, Double) = 3", then every argument with its index.
                Console.WriteLine(l_Name & "(" & String.Join(", ", Array.ConvertAll(l_Parameters, Function(p) p.ParameterType.Name)) & ") = " & Convert.ToString(l_Result, CultureInfo.InvariantCulture))
                For l_Arg As Integer = 0 To l_Args.Length - 1
                    Console.WriteLine("  " & l_Arg & " " & l_Args(l_Arg).Name & " = " & l_Args(l_Arg).Value)
                Next
            End If
        Next
    End Sub

    ''' <summary>Shows the control; when it has new values they go into the arguments and the argument file.</summary>
    Private Sub ShowControl(ByVal a_Control As IExternGUIControl, ByVal a_Args() As IFunctionArgument, ByVal a_Env As IAppEnvironment, ByVal a_File As String)
        ' The control must also be a ScrollableControl, or this cast throws.
        Dim l_View As ScrollableControl = CType(a_Control, ScrollableControl)
        Dim l_Form As New Form With {.Text = l_View.Text}
        ' The form is made large enough for either the control's size or its scroll area,
        ' whichever is larger in each direction.
        l_Form.ClientSize = New Size(Math.Max(l_View.Width, l_View.AutoScrollMinSize.Width), Math.Max(l_View.Height, l_View.AutoScrollMinSize.Height))
        l_View.Dock = DockStyle.Fill
        l_Form.Controls.Add(l_View)
        ' The event hands over the control, which writes its values into the arguments; only then
        ' is the argument file rewritten from them.
        AddHandler a_Control.UpdateData, Sub(c)
                                             c.UpdateDataFromExternalControl(a_Args, a_Env)
                                             If a_File IsNot Nothing Then WriteArguments(a_File, a_Args)
                                             Console.WriteLine("The frame took the new values" & If(a_File Is Nothing, ".", " into " & a_File & "."))
                                         End Sub
        ' A control that returns False from Close keeps the form open.
        AddHandler l_Form.FormClosing, Sub(s, e) e.Cancel = Not a_Control.Close()
        Application.Run(l_Form)
    End Sub

End Module
