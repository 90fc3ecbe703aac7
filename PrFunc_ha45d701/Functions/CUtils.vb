' Static helpers that dialog functions call with an IFunctionArgument array and an
' IAppEnvironment. They fall into four groups: setting a bit, repacking arguments into a new array
' for CUnitConversion.DoUnitConversion, asking the user through the environment's message box, and
' turning numeric or seconds strings into display text. The class has no fields, so the only state
' it touches is in the arguments passed in, and some methods write results back into them.
' GetFormattedValue depends on SetDecimalSeparator rewriting its string in place before the string
' is parsed.
Option Strict On
Option Explicit On
Imports IKS.DTM.PrivateFunctions
Imports KROHNE.Conversion
Imports SAMSON.CommonTools2

Namespace Functions
    <CLSCompliant(False)> Public Class CUtils

        'SetBitToPrm is a shortcut to IOs of the dialog: Setting a Bit
        'a_args:
        '
        '0 - Maximum Number Parameter
        '1 - Parameter for Filter 4
        '2 - Parameter for Filter 8
        Public Shared Function SetBitToPrm(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            ' ORs one bit into a_args(0), using a_args(1) as the bit index; a_args(2) is not read.
            ' Bits already set are kept, so a repeated call changes nothing. Example: 5 (binary
            ' 101) with index 1 gives 5 Or 2 = 7. Integer shifts use only the low five bits of the
            ' count, so an index of 33 sets bit 1.
            a_args(0).IntValue = a_args(0).IntValue Or (1 << a_args(1).IntValue)
            Return True
        End Function

        'SynchronizeUnits is a shortcut to activate a Unit Conversion for FILT SYNCRON MODE 
        'a_args:
        '
        '0 - VAL or PV
        '1 - MAX or PV-UNIT
        'next entries are the Unit Fields -, 1 - Entries
        Public Shared Function SynchronizeUnits(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            ' Holds only the arguments that DoUnitConversion should see; it starts with three
            ' entries and grows by one for each unit field kept.
            Dim a_FunctionArg() As IFunctionArgument
            Dim Conv_MODE As Integer

            Try
                Dim i As Integer
                Dim y As Integer

                ' Entries 0 to 2 are always forwarded unchanged, in the same order, ahead of any
                ' unit fields.
                ReDim a_FunctionArg(2)
                a_FunctionArg(0) = a_args(0)
                a_FunctionArg(1) = a_args(1)
                a_FunctionArg(2) = a_args(2)

                ' a_args(3) is a mask over the unit fields from a_args(4) onward. A set bit i
                ' means a_args(i + 4) is left out of the conversion.
                Conv_MODE = a_args(3).IntValue
                y = 0
                ' The loop runs from a_args(4) to the last argument. Example with seven arguments
                ' and mask 2 (binary 10): i=0 has a clear bit, so a_args(4) goes to index 3; i=1
                ' is skipped; i=2 puts a_args(6) at index 4. The result has five entries.
                For i = 0 To a_args.Length - 5
                    If ((Conv_MODE And (1 << i)) = 0) Then
                        'Bit is not set then update
                        ReDim Preserve a_FunctionArg(a_FunctionArg.Length)
                        ' y counts only the fields kept, so they sit next to each other after the
                        ' three fixed entries, with no gaps for skipped ones.
                        a_FunctionArg(y + 3) = a_args(i + 4)
                        y += 1
                    End If
                Next i
                'Set Bit0 --> to convert
                a_args(3).IntValue = 0
            Catch ex As Exception
                ' Any failure here, for example fewer than four arguments, returns False without
                ' converting; the mask keeps its old value if the failure comes before it is
                ' cleared.
                Return False
            End Try

            ' By this point the mask in a_args(3) has already been set to 0, whatever the
            ' conversion then returns.
            Return CUnitConversion.DoUnitConversion(a_FunctionArg, a_env)
        End Function

        'Check Function Conv Mode and do unit conversion
        Public Shared Function DoUnitConversionIfFunctionConv(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            ' a_args(5) holds a mode that is never forwarded itself. It only decides whether
            ' a_args(3) and a_args(4) join the list sent to DoUnitConversion. At least 36
            ' arguments are needed.
            Dim a_FunctionArg() As IFunctionArgument

            ' Modes 3, 4, 8, 9 and 10 forward 35 entries: a_args(0..4) and then a_args(6..35). Any
            ' other mode forwards 33 entries: a_args(0..2) and then a_args(6..35).
            Try
                'Check Function Mode
                If a_args(5).DoubleValue = 3 Or a_args(5).DoubleValue = 4 Or _
                        a_args(5).DoubleValue = 8 Or a_args(5).DoubleValue = 9 Or _
                        a_args(5).DoubleValue = 10 Then
                    'Full scale
                    ReDim a_FunctionArg(34)
                    ' In this branch only a_args(5) is dropped, so from index 5 on each target
                    ' index is the source index minus one.
                    a_FunctionArg(0) = a_args(0)
                    a_FunctionArg(1) = a_args(1)
                    a_FunctionArg(2) = a_args(2)
                    a_FunctionArg(3) = a_args(3)
                    a_FunctionArg(4) = a_args(4)
                    a_FunctionArg(5) = a_args(6)
                    a_FunctionArg(6) = a_args(7)
                    a_FunctionArg(7) = a_args(8)
                    a_FunctionArg(8) = a_args(9)
                    a_FunctionArg(9) = a_args(10)
                    a_FunctionArg(10) = a_args(11)
                    a_FunctionArg(11) = a_args(12)
                    a_FunctionArg(12) = a_args(13)
                    a_FunctionArg(13) = a_args(14)
                    a_FunctionArg(14) = a_args(15)
                    a_FunctionArg(15) = a_args(16)
                    a_FunctionArg(16) = a_args(17)
                    a_FunctionArg(17) = a_args(18)
                    a_FunctionArg(18) = a_args(19)
                    a_FunctionArg(19) = a_args(20)
                    a_FunctionArg(20) = a_args(21)
                    a_FunctionArg(21) = a_args(22)
                    a_FunctionArg(22) = a_args(23)
                    a_FunctionArg(23) = a_args(24)
                    a_FunctionArg(24) = a_args(25)
                    a_FunctionArg(25) = a_args(26)
                    a_FunctionArg(26) = a_args(27)
                    a_FunctionArg(27) = a_args(28)
                    a_FunctionArg(28) = a_args(29)
                    a_FunctionArg(29) = a_args(30)
                    a_FunctionArg(30) = a_args(31)
                    a_FunctionArg(31) = a_args(32)
                    a_FunctionArg(32) = a_args(33)
                    a_FunctionArg(33) = a_args(34)
                    a_FunctionArg(34) = a_args(35)
                Else
                    ' Here a_args(3), a_args(4) and a_args(5) are all dropped, so a_args(6) lands
                    ' at index 3 and every later entry shifts down by three.
                    ReDim a_FunctionArg(32)
                    a_FunctionArg(0) = a_args(0)
                    a_FunctionArg(1) = a_args(1)
                    a_FunctionArg(2) = a_args(2)
                    a_FunctionArg(3) = a_args(6)
                    a_FunctionArg(4) = a_args(7)
                    a_FunctionArg(5) = a_args(8)
                    a_FunctionArg(6) = a_args(9)
                    a_FunctionArg(7) = a_args(10)
                    a_FunctionArg(8) = a_args(11)
                    a_FunctionArg(9) = a_args(12)
                    a_FunctionArg(10) = a_args(13)
                    a_FunctionArg(11) = a_args(14)
                    a_FunctionArg(12) = a_args(15)
                    a_FunctionArg(13) = a_args(16)
                    a_FunctionArg(14) = a_args(17)
                    a_FunctionArg(15) = a_args(18)
                    a_FunctionArg(16) = a_args(19)
                    a_FunctionArg(17) = a_args(20)
                    a_FunctionArg(18) = a_args(21)
                    a_FunctionArg(19) = a_args(22)
                    a_FunctionArg(20) = a_args(23)
                    a_FunctionArg(21) = a_args(24)
                    a_FunctionArg(22) = a_args(25)
                    a_FunctionArg(23) = a_args(26)
                    a_FunctionArg(24) = a_args(27)
                    a_FunctionArg(25) = a_args(28)
                    a_FunctionArg(26) = a_args(29)
                    a_FunctionArg(27) = a_args(30)
                    a_FunctionArg(28) = a_args(31)
                    a_FunctionArg(29) = a_args(32)
                    a_FunctionArg(30) = a_args(33)
                    a_FunctionArg(31) = a_args(34)
                    a_FunctionArg(32) = a_args(35)
                End If
            Catch
                ' Too few arguments or a failing DoubleValue read returns False, and no conversion
                ' is attempted.
                Return False
            End Try
            Return CUnitConversion.DoUnitConversion(a_FunctionArg, a_env)
        End Function

        ''' <summary>
        ''' The mode is read from a_args(45), so at least 48 arguments are needed. Unlike
        ''' DoUnitConversionIfFunctionConv, here modes 3, 4, 8, 9 and 10 remove a_args(3) and
        ''' a_args(4), giving 45 entries. Other modes remove only a_args(45), giving 47 entries.
        ''' </summary>
        Public Shared Function DoLengthUnitConversion(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            Dim a_FunctionArg() As IFunctionArgument

            Try
                'Check Function Mode
                If a_args(45).DoubleValue = 3 Or a_args(45).DoubleValue = 4 Or _
                        a_args(45).DoubleValue = 8 Or a_args(45).DoubleValue = 9 Or _
                        a_args(45).DoubleValue = 10 Then
                    'Full scale
                    ReDim a_FunctionArg(44)
                    ' Indices 0 to 2 map straight across; from a_args(5) to a_args(44) each value
                    ' shifts down by two, and a_args(46) and a_args(47) fill the last two slots.
                    a_FunctionArg(0) = a_args(0)
                    a_FunctionArg(1) = a_args(1)
                    a_FunctionArg(2) = a_args(2)
                    a_FunctionArg(3) = a_args(5)
                    a_FunctionArg(4) = a_args(6)
                    a_FunctionArg(5) = a_args(7)
                    a_FunctionArg(6) = a_args(8)
                    a_FunctionArg(7) = a_args(9)
                    a_FunctionArg(8) = a_args(10)
                    a_FunctionArg(9) = a_args(11)
                    a_FunctionArg(10) = a_args(12)
                    a_FunctionArg(11) = a_args(13)
                    a_FunctionArg(12) = a_args(14)
                    a_FunctionArg(13) = a_args(15)
                    a_FunctionArg(14) = a_args(16)
                    a_FunctionArg(15) = a_args(17)
                    a_FunctionArg(16) = a_args(18)
                    a_FunctionArg(17) = a_args(19)
                    a_FunctionArg(18) = a_args(20)
                    a_FunctionArg(19) = a_args(21)
                    a_FunctionArg(20) = a_args(22)
                    a_FunctionArg(21) = a_args(23)
                    a_FunctionArg(22) = a_args(24)
                    a_FunctionArg(23) = a_args(25)
                    a_FunctionArg(24) = a_args(26)
                    a_FunctionArg(25) = a_args(27)
                    a_FunctionArg(26) = a_args(28)
                    a_FunctionArg(27) = a_args(29)
                    a_FunctionArg(28) = a_args(30)
                    a_FunctionArg(29) = a_args(31)
                    a_FunctionArg(30) = a_args(32)
                    a_FunctionArg(31) = a_args(33)
                    a_FunctionArg(32) = a_args(34)
                    a_FunctionArg(33) = a_args(35)
                    a_FunctionArg(34) = a_args(36)
                    a_FunctionArg(35) = a_args(37)
                    a_FunctionArg(36) = a_args(38)
                    a_FunctionArg(37) = a_args(39)
                    a_FunctionArg(38) = a_args(40)
                    a_FunctionArg(39) = a_args(41)
                    a_FunctionArg(40) = a_args(42)
                    a_FunctionArg(41) = a_args(43)
                    a_FunctionArg(42) = a_args(44)
                    a_FunctionArg(43) = a_args(46)
                    a_FunctionArg(44) = a_args(47)
                Else
                    ' Identity mapping up to index 44; a_args(46) and a_args(47) move down one
                    ' place to fill the gap left by the mode argument.
                    ReDim a_FunctionArg(46)
                    a_FunctionArg(0) = a_args(0)
                    a_FunctionArg(1) = a_args(1)
                    a_FunctionArg(2) = a_args(2)
                    a_FunctionArg(3) = a_args(3)
                    a_FunctionArg(4) = a_args(4)
                    a_FunctionArg(5) = a_args(5)
                    a_FunctionArg(6) = a_args(6)
                    a_FunctionArg(7) = a_args(7)
                    a_FunctionArg(8) = a_args(8)
                    a_FunctionArg(9) = a_args(9)
                    a_FunctionArg(10) = a_args(10)
                    a_FunctionArg(11) = a_args(11)
                    a_FunctionArg(12) = a_args(12)
                    a_FunctionArg(13) = a_args(13)
                    a_FunctionArg(14) = a_args(14)
                    a_FunctionArg(15) = a_args(15)
                    a_FunctionArg(16) = a_args(16)
                    a_FunctionArg(17) = a_args(17)
                    a_FunctionArg(18) = a_args(18)
                    a_FunctionArg(19) = a_args(19)
                    a_FunctionArg(20) = a_args(20)
                    a_FunctionArg(21) = a_args(21)
                    a_FunctionArg(22) = a_args(22)
                    a_FunctionArg(23) = a_args(23)
                    a_FunctionArg(24) = a_args(24)
                    a_FunctionArg(25) = a_args(25)
                    a_FunctionArg(26) = a_args(26)
                    a_FunctionArg(27) = a_args(27)
                    a_FunctionArg(28) = a_args(28)
                    a_FunctionArg(29) = a_args(29)
                    a_FunctionArg(30) = a_args(30)
                    a_FunctionArg(31) = a_args(31)
                    a_FunctionArg(32) = a_args(32)
                    a_FunctionArg(33) = a_args(33)
                    a_FunctionArg(34) = a_args(34)
                    a_FunctionArg(35) = a_args(35)
                    a_FunctionArg(36) = a_args(36)
                    a_FunctionArg(37) = a_args(37)
                    a_FunctionArg(38) = a_args(38)
                    a_FunctionArg(39) = a_args(39)
                    a_FunctionArg(40) = a_args(40)
                    a_FunctionArg(41) = a_args(41)
                    a_FunctionArg(42) = a_args(42)
                    a_FunctionArg(43) = a_args(43)
                    a_FunctionArg(44) = a_args(44)
                    a_FunctionArg(45) = a_args(46)
                    a_FunctionArg(46) = a_args(47)
                End If
            Catch ex As Exception
                Return False
            End Try

            ' Reached only when the repacking finished; the caller gets DoUnitConversion's result
            ' unchanged.
            Return CUnitConversion.DoUnitConversion(a_FunctionArg, a_env)
        End Function

        ''' <summary>
        ''' Only a_args(1) is read; its text is the warning shown, with a blank caption, when the
        ''' environment has no Communication object. There is no Try here, so a short argument array
        ''' raises an exception to the caller.
        ''' </summary>
        Public Shared Function IsDeviceConnected(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            With a_env
                If .Communication Is Nothing Then
                    .ShowMessage(a_args(1).Value, " ", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                    Return False
                Else
                    Return True
                End If
            End With
        End Function

        ''' <summary>
        ''' a_args(0) is the caption and a_args(1) the question. Button2 (No) is the default, so
        ''' pressing Enter declines. Only an explicit Yes returns True, and any exception counts as
        ''' No.
        ''' </summary>
        Public Shared Function Show_AreYouSure(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            Try
                If a_env.ShowMessage(a_args(1).Value, a_args(0).Value, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Rewrites a_str in place into a number in the current culture and returns whether that
        ''' worked. Example with a comma culture: "3.5" becomes "3,5", parses as 3.5 and is written
        ''' back as "3,5". Empty or non-numeric text returns False, with dots already replaced. A
        ''' Nothing string throws at the first Replace.
        ''' </summary>
        Friend Shared Function SetDecimalSeparator(ByRef a_str As String) As Boolean
            Dim locSep As String
            Dim doubleValue As Double
            Dim isConverted As Boolean = True

            'get Current language Decimal Separator
            locSep = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

            ' This runs before any IsNumeric test, so a dot is always read as a decimal mark,
            ' never as a group separator.
            a_str = a_str.Replace(".", locSep)

            If IsNumeric(a_str) Then
                'nothing to do
            ElseIf IsNumeric(a_str.Replace(",", locSep)) Then
                a_str = a_str.Replace(",", locSep)
            ElseIf IsNumeric(a_str.Replace(".", locSep)) Then
                a_str = a_str.Replace(".", locSep)
            Else
                isConverted = False
            End If

            If isConverted Then
                ' Parsing and converting back to text puts the value in the culture's standard
                ' form, so trailing zeros such as in "3.50" are dropped.
                doubleValue = CDbl(a_str)
                a_str = CStr(doubleValue)
            End If

            Return isConverted

        End Function


        ''' <summary>
        ''' Numeric input is parsed and, when a_format is not empty, laid out with it as the format
        ''' specifier through CAnsiCFormatProvider. An empty format uses CStr instead. Text that
        ''' cannot be parsed is returned as SetDecimalSeparator left it. Spaces are removed from
        ''' every result.
        ''' </summary>
        Friend Shared Function GetFormattedValue(ByVal a_str As String, ByVal a_format As String) As String
            Dim result As String
            Dim doubleValue As Double

            If SetDecimalSeparator(a_str) Then
                doubleValue = CDbl(a_str)

                If a_format <> "" Then
                    result = String.Format(New CAnsiCFormatProvider(), "{0:" & a_format & "}", doubleValue)
                Else
                    result = CStr(doubleValue)
                End If
            Else
                result = a_str
            End If
            '' all this folowing formating thing was added in build 1274
            result = result.Replace(" ", "")
            ' Because spaces are stripped after formatting, any space from the format or the
            ' provider never reaches the caller.
            Return result

        End Function

        ''' <summary>
        ''' When a_args(0) is zero the raw value text is returned untouched. Otherwise the seconds
        ''' are split into days, hours, minutes and whole seconds, each found by flooring and then
        ''' subtracting. Example: 90061 gives 1 day, a remainder of 3661 gives 1 hour, 61 gives 1
        ''' minute, leaving 1 second, so the result is "1D  1H  1'  1'' ".
        ''' </summary>
        Public Shared Function ConvertSecondToDate(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
            'convert a second value to a duration value : d h m s
            ' input a_args(0) : autoseting, a_args(1) value to convert
            ' output : formated date string

            If (a_args(0).IntValue <> 0) Then

                Dim j, h, m, s As Integer
                Dim result As String
                Dim reste As Double
                Dim reste2 As Double
                Try
                    reste = Convert.ToDouble(a_args(1).Value)
                    reste2 = reste
                    reste = reste / 86400
                    j = CInt(Int(reste))
                    reste = reste2 - (j * 86400)
                    reste2 = reste
                    reste = reste / 3600
                    h = CInt(Int(reste))
                    reste = reste2 - (h * 3600)
                    reste2 = reste
                    reste = reste / 60
                    m = CInt(Int(reste))
                    reste = reste2 - (m * 60)

                    s = CInt(Int(reste))
                    result = j.ToString & "D  " & h.ToString & "H  " & m.ToString & "'  " & s.ToString & "'' "

                    Return result

                Catch e As Exception
                    ' A parse failure shows a MessageBox directly, not through a_env, and returns
                    ' a single space.
                    result = " "
                    System.Windows.Forms.MessageBox.Show("erreur dans fct convert ", "second to date")
                    Return result

                End Try
            Else
                Return a_args(1).Value
            End If

        End Function

        ''' <summary>
        ''' Whole-second text is read as an age: the value is subtracted from the current local
        ''' time, and that moment is returned as culture-formatted date text. Text that
        ''' Convert.ToInt32 rejects, such as "12.5" or anything above Int32.MaxValue, falls through
        ''' to the same day/hour/minute/second breakdown as ConvertSecondToDate.
        ''' </summary>
        Friend Shared Function GetValueAsDate(ByVal a_str As String) As String
            ' convert number of sec to a date
            Dim j, h, m, s As Integer
            Dim result As String
            Dim reste As Double
            Dim reste2 As Double


            result = " "
            Try

                Dim XDate As System.DateTime
                Dim deltaSeconds As Long
                Dim offset As System.DateTime

                ' Convert.ToInt32 rejects a decimal point here, which is what sends fractional
                ' input to the Catch branch.
                deltaSeconds = System.Convert.ToInt32(a_str)

                XDate = Now
                offset = XDate.AddSeconds(-deltaSeconds)

                result = offset.ToString

                Return result
            Catch

                ' This fallback is not guarded; text that is not numeric at all throws from here
                ' to the caller.
                reste = Convert.ToDouble(a_str)
                reste2 = reste
                reste = reste / 86400
                j = CInt(Int(reste))
                reste = reste2 - (j * 86400)
                reste2 = reste
                reste = reste / 3600
                h = CInt(Int(reste))
                reste = reste2 - (h * 3600)
                reste2 = reste
                reste = reste / 60
                m = CInt(Int(reste))
                reste = reste2 - (m * 60)
                s = CInt(Int(reste))
                result = j.ToString & "D  " & h.ToString & "H  " & m.ToString & "'  " & s.ToString & "'' "

                Return result
            End Try

        End Function

        ''' <summary>
        ''' Reduces seven status arguments to a single code. Later checks overwrite earlier ones, so
        ''' the precedence rises down the method: the fix statuses 5 and 6 give "7", measuring
        ''' status 4 gives "4" (or "7" when exactly 32), a_args(3) gives "1", and a_args(2),
        ''' a_args(1) or a_args(0) give "3". Example: a_args(5)=1 with a_args(4)=5 yields "4".
        ''' </summary>
        Public Shared Function CalculateDeviceNamurStatus(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
            'Param 0 MainMemoryFixStatus
            'Param 1 MainMemoryStatus
            'Param 2 FailSafeMemoryFixStatus
            'Param 3 FailSafeMemoryStatus
            'Param 4 MeasuringStatus
            'Param 5 PrimaryValueFixStatus
            'Param 6 SecondaryValueFixStatus
            Try

                Dim Status As String
                Status = "0"

                If a_args(5).IntValue <> 0 Then
                    Status = "7"
                End If
                If a_args(6).IntValue <> 0 Then
                    Status = "7"
                End If
                If a_args(4).IntValue <> 0 Then
                    Select Case a_args(4).IntValue
                        ' Both "Is < 32" and "Case Else" give "4", so only a value of exactly 32
                        ' maps to "7"; negative values also give "4".
                        Case Is < 32
                            Status = "4"
                        Case 32
                            Status = "7"
                        Case Else
                            Status = "4"
                    End Select
                End If

                If a_args(3).IntValue <> 0 Then
                    Status = "1"
                End If
                If a_args(2).IntValue <> 0 Then
                    Status = "3"
                End If
                If a_args(1).IntValue <> 0 Then
                    Status = "3"
                End If
                If a_args(0).IntValue <> 0 Then
                    Status = "3"
                End If


                Return Status


            Catch ex As Exception
                ' Any failure reading the arguments, such as too few of them, is reported as "255"
                ' rather than a status code.
                Return "255"
            End Try

        End Function

    End Class
End Namespace
