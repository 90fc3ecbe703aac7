Option Strict On
Option Explicit On
Imports IKS.DTM.PrivateFunctions
Imports SAMSON.CommonTools2

Namespace Functions
    <CLSCompliant(False)> Public Class CRanges


        ''' <summary>
        ''' Overload for callers that want the bounds as text. Each bound is formatted with the
        ''' current culture, and is "NaN" when parsing fails.
        ''' </summary>
        Public Shared Function SplitRange(ByVal a_Range As String, ByRef a_Range_0 As String, ByRef a_Range_100 As String) As Boolean
            Dim dblRange0 As Double
            Dim dblRange100 As Double

            ' The Boolean result passes through unchanged, so False still means the bounds are
            ' NaN.
            SplitRange = SplitRange(a_Range, dblRange0, dblRange100)
            a_Range_0 = dblRange0.ToString
            a_Range_100 = dblRange100.ToString
        End Function

        ''' <summary>
        ''' Parses text of the form "low..high", where "." is the decimal point in both bounds. For
        ''' example "4.5..20" gives 4.5 and 20.
        ''' </summary>
        Public Shared Function SplitRange(ByVal a_Range As String, ByRef a_Range_0 As Double, ByRef a_Range_100 As Double) As Boolean
            ' The "." in each bound is swapped for the culture's separator so that CDbl reads it
            ' the same way under any display language.
            Dim locSep As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            Dim sep As Integer

            Try
                ' With no ".." IndexOf gives -1, and the Substring below throws. That takes the
                ' NaN/False path, as does an empty or non-numeric bound.
                sep = a_Range.IndexOf("..")
                a_Range_0 = CDbl(a_Range.Substring(0, sep).Replace(".", locSep))
                a_Range_100 = CDbl(a_Range.Remove(0, sep + 2).Replace(".", locSep))
            Catch ex As Exception
                a_Range_0 = Double.NaN
                a_Range_100 = Double.NaN
                Return False
            End Try

            Return True
        End Function

#Region "Range calculation"
        Public Shared Function GetRange_AE(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
            Dim strResult As String = ""
            Try
                Dim value As Double = a_args(0).DoubleValue
                ' The upper bound is the smaller of the two arguments. For example 12.5 and 10
                ' give "0..10".
                If value > a_args(1).DoubleValue Then value = a_args(1).DoubleValue
                '18.09.2007: Set strResult dependent to the display setting (English def. with "." not ",")
                strResult = "0.." & value.ToString.Replace(",", ".")
            Catch ex As Exception
            End Try
            ' Any failure, such as too few arguments, returns an empty string rather than
            ' throwing.
            Return strResult
        End Function

#Region "Frequency Range caclulation (according TO the Measuring Range)"

        'Changing Frequency MinValue or MaxValue has a spezial dependencies to the Measuring Range:
        ' . The Range for Frequency must NOT include the current selected Measuring Range
        ' . If the new value is identical to one of the boundaries of the existing Measuring Range,
        '   then the Measuring Range have to changed automatically too
        Public Shared Function GetRange_Frequency(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String

            Dim dblMin As Double
            Dim dblMax As Double

            ' Selector 0 bounds the minimum and 1 bounds the maximum. Any other value leaves both
            ' at 0, so the result is "0..0". Only the argument used by the chosen case is read.
            Select Case a_args(0).IntValue
                Case 0
                    dblMin = 8.525
                    ' The minimum must stay 0.5 below the current maximum. For example a maximum
                    ' of 10 gives "8.525..9.5".
                    dblMax = a_args(2).DoubleValue - 0.5
                Case 1
                    dblMin = a_args(1).DoubleValue + 0.5
                    dblMax = 10.475
            End Select

            ' Commas are turned into points so the range string always uses "." whatever the
            ' current culture.
            Return dblMin.ToString.Replace(",", ".") & ".." & dblMax.ToString.Replace(",", ".")

        End Function

#End Region

#Region "Block Distance calculation (according TO the Block Distance Modus)"

        'Changing the Block Distance VALUE has a spezial dependencies to 
        'the Mode and Block Distance MINIMUM VALUE:
        '. Depending of mode either the intern block distance or the minimum
        '  or no limitation
        '
        Public Shared Function GetRange_BD(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
            'a_args:
            '
            '0 - BlockDistance Value
            '1 - BlockDistance Max
            '2 - Block Distance Mode
            '3 - BlockDistance Minimum

            Dim strResult As String = ""
            Try
                'the maximum of min block distance is the block distance value, which
                'must be also valid
                Dim max As Double = a_args(3).DoubleValue
                ' The lower bound is raised to the block distance value only in mode 0. For
                ' example minimum 2, value 3, mode 0 and max 8 give "3..8"; in any other mode the
                ' result is "2..8".
                If (a_args(2).IntValue = 0) AndAlso _
                    (a_args(0).DoubleValue > max) Then max = a_args(0).DoubleValue

                '18.09.2007: Use of "." (for ENLISH displaying language)
                strResult = max.ToString.Replace(",", ".") & ".." & a_args(1).DoubleValue.ToString.Replace(",", ".")
            Catch ex As Exception
            End Try
            Return strResult
        End Function

        Public Shared Function GetDefault_BD(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
            'a_args:
            '
            '0 - BlockDistance Mindestabstand
            '1 - Block Distance Mode
            '2 - Block Distance Value

            Dim strResult As String = ""
            Try
                'the value of blockdistance value is eventually the
                'blockdistance mindest. value, which must be also valid
                Dim value As Double = a_args(0).DoubleValue
                ' The default is the larger of minimum and value, but only in mode 0. In other
                ' modes the minimum is returned as is.
                If (a_args(1).IntValue = 0) AndAlso _
                    (value < a_args(2).DoubleValue) Then value = a_args(2).DoubleValue
                strResult = value.ToString.Replace(",", ".")
            Catch ex As Exception
            End Try
            Return strResult
        End Function

        Public Shared Function SetValue_BD(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            'SetValue_BD is a shortcut to IOs of the dialog: For BlockDistance
            'MinimalValue there are conditions, that the value has to be set to a nearest
            'value, if a non fit value is choosen
            '
            'case 1: the actual minimum of Block Distance is larger as the measuring range  
            '        between 0 and 100%
            '       --> the actual measuring range has to be extended, that it fit to the minimum
            '           of Block Distance
            'case 2: set the Values smaller mode depending on minimum of block distance
            'a_args:
            '0 - Mindestabstand
            '1 - BlockDistance Mode
            '2 - Block Distance Value

            Try
                ' The message and the correction happen only in mode 0 with minimum < value. The
                ' minimum is then overwritten with the value, after the user has acknowledged the
                ' message.
                If a_args(1).IntValue = 0 AndAlso _
                    (a_args(0).DoubleValue < a_args(2).DoubleValue) Then
                    a_env.ShowMessage(CExtraction.GetTranslatedString(a_env, "PrFunc_ha45d701", "msg_BD_SetToNearestValue"), _
                     "Block Distance", _
                     System.Windows.Forms.MessageBoxButtons.OK, _
                     System.Windows.Forms.MessageBoxIcon.Exclamation, _
                     System.Windows.Forms.MessageBoxDefaultButton.Button1)
                    a_args(0).DoubleValue = a_args(2).DoubleValue
                End If
            Catch ex As Exception
            End Try

            ' Always True, even when an argument is missing and the exception is swallowed, so the
            ' dialog never blocks on this check.
            Return True

        End Function

#End Region

        Public Shared Function GetOutputFunctions(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
            Try
                ' Argument 1 chooses the short or long list, and argument 0 >= 2 chooses the wider
                ' list within it.
                If a_args(1).IntValue = 0 Then
                    If (a_args(0).IntValue >= 2) Then
                        Return "1..4"
                    Else

                        Return "1..2" ' "Off,FQ"
                    End If
                Else
                    If (a_args(0).IntValue >= 2) Then
                        Return "1..10" '"Off,FQ,OP%,TS,OF,SN,FP,OP,SG,VL"
                    Else
                        Return "1..2,5..10" '"Off,FQ,OF,SN,FP,OP,SG,VL"
                    End If
                End If
            Catch ex As Exception
                ' A failure, such as a missing argument, falls back to this fixed selection.
                Return "1..2,4"
            End Try
        End Function

        Public Shared Function JoinSpectrumType(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            'a_args
            '0: Return Value
            '1: PV
            '2: SV
            a_args(0).IntValue = a_args(1).IntValue + a_args(2).IntValue
            ' No error handling here, so a missing argument throws to the caller.
            Return True
        End Function

        Public Shared Function CheckIsInsideTable(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            Try
                'a_args
                '0: Control Name always char+number like: e12 or r4
                '1: Variation_Modes.Count
                If CInt(a_args(0).Name.Remove(0, 1)) < a_args(1).IntValue Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Shared Function ConvertToUpperCase(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            a_args(0).Value = a_args(0).Value.ToUpper
            Return True
        End Function

        Public Shared Function GetOutputRange(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
            Try
                Dim BmSupported As Boolean = False
                ' The length check keeps Substring(9, 3) from throwing. The marker is compared at
                ' characters 10 to 12, case-sensitively.
                If a_args(0).Value.Length >= 12 Then
                    If a_args(0).Value.Substring(9, 3) = "WHG" Then BmSupported = True
                End If

                ' When the marker is present, value 1 is left out of the allowed list.
                If BmSupported Then  'No Bridge mode for WHG devices
                    Return "2,4,8,16" '	<item ivalue="2" value="OP" />
                    '<item ivalue="4" value="TS" />
                    '<item ivalue="8" value="OF" />
                    '<item ivalue="16" value="SN" />

                Else
                    Return "1,2,4,8,16" '<item ivalue="1" value="FQ" />
                    '<item ivalue="2" value="OP" />
                    '<item ivalue="4" value="TS" />
                    '<item ivalue="8" value="OF" />
                    '<item ivalue="16" value="SN" />

                End If
            Catch ex As Exception
                Return "1,2,4,8,16"
            End Try
        End Function

        Public Shared Function GetRange_DD(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
            Dim strResult As String = ""
            Try
                Dim BmSupported As Boolean = False
                If a_args(4).Value.Length >= 12 Then
                    If a_args(4).Value.Substring(9, 3) = "WHG" Then BmSupported = True
                End If

                If BmSupported Then
                    Dim V_Max, V_Min As Double
                    V_Min = 0.0

                    ' For marked devices the upper limit is the difference of arguments 2 and 3,
                    ' never negative. For example 5 and 2 give "0..3", and 2 and 5 give "0..0".
                    If a_args(2).DoubleValue > a_args(3).DoubleValue Then
                        V_Max = a_args(2).DoubleValue - a_args(3).DoubleValue  'CH1 must >= CH2 + Damping Depth
                    Else
                        V_Max = 0
                    End If

                    strResult = V_Min.ToString.Replace(",", ".") & ".." & V_Max.ToString.Replace(",", ".")

                Else
                    Dim V_Min As Double
                    V_Min = 0.0
                    ' Unmarked devices use argument 1 as the upper limit directly.
                    strResult = V_Min.ToString.Replace(",", ".") & ".." & a_args(1).DoubleValue.ToString.Replace(",", ".")

                End If
            Catch ex As Exception
            End Try
            Return strResult
        End Function
#End Region

#Region "Snapshot Mode Calculations"

        Public Shared Function GetRange_SnapshotMode(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
            Try

                Dim BmSupported As Boolean = False
                If a_args(0).Value.Length >= 12 Then
                    If a_args(0).Value.Substring(9, 3) = "WHG" Then BmSupported = True
                End If

                ' Marked devices allow only values 0 and 2. The same marker test as above is used.
                If BmSupported Then  'BM 0:Inactive, 2:Cyclic
                    Return "0,2" '	<item ivalue="0" value="Inactive" />
                    '<item ivalue="2" value="Cyclic" />

                Else
                    Return "0,1,2,3" '	<item ivalue="0" value="Inactive" />
                    '<item ivalue="1" value="User Defined" />
                    '<item ivalue="2" value="Cyclic" />
                    '<item ivalue="3" value="Interesting Points" />
                End If

            Catch ex As Exception
                ' A failure falls back to the full list of four values.
                Return "0,1,2,3"
            End Try
        End Function
#End Region


    End Class
End Namespace
