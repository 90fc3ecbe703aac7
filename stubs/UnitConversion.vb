' Stand-in for the maker's unit conversion, KROHNE.Conversion.CUnitConversion; the files also call it
' as JALDETO.Conversion.CUnitConversion, which is the same class under its other name.
'
' DoUnitConversion(a_args, a_env), worked out from its three callers:
' - a_args(1) holds the new unit code and a_args(2) the code of the unit the values are in (the old
'   one); a_args(0) and a_args(3) onward hold the values.
' - CExportImport_3.UpdateUnitDependentValues passes the first unit-dependent constant, the length
'   unit just imported (slot 5), the slot that records the unit of the constants (for service and
'   calibration data set to the file's length unit), then the other constants.
' - CUtils.SynchronizeUnits passes "VAL or PV", the "PV-UNIT", the old unit and the unit fields that
'   its mask lets through; DoUnitConversionIfFunctionConv and DoLengthUnitConversion pass the same
'   three first and the values after them.
' Every value that is a number is converted from the old unit to the new one, then a_args(2) is set
' to the new unit, so a second call changes nothing. Codes: length 44 ft, 45 m, 47 in, 48 cm, 49 mm;
' volume 40 US gal, 41 l, 42 UK gal, 43 m3, 46 bbl, 112 ft3. Fewer than three arguments, a code not
' known or a length and a volume code together give False and change nothing.
Namespace KROHNE.Conversion

    Public Class CUnitConversion

        ''' <summary>Metres or cubic metres per unit, with 1 for lengths and 3 for volumes.</summary>
        Private Shared Function UnitFactor(ByVal a_Code As Integer, ByRef a_Dimension As Integer) As Double
            a_Dimension = 1
            Select Case a_Code
                Case 44 : Return 0.3048
                Case 45 : Return 1.0
                Case 47 : Return 0.0254
                Case 48 : Return 0.01
                Case 49 : Return 0.001
            End Select
            a_Dimension = 3
            Select Case a_Code
                Case 40 : Return 0.003785411784
                Case 41 : Return 0.001
                Case 42 : Return 0.00454609
                Case 43 : Return 1.0
                Case 46 : Return 0.158987294928
                Case 112 : Return 0.028316846592
            End Select
            a_Dimension = 0
            Return 0
        End Function

        Public Shared Function DoUnitConversion(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            If a_args Is Nothing OrElse a_args.Length < 3 Then Return False
            Dim l_NewDimension, l_OldDimension As Integer
            Dim l_New As Double = UnitFactor(a_args(1).IntValue, l_NewDimension)
            Dim l_Old As Double = UnitFactor(a_args(2).IntValue, l_OldDimension)
            If l_NewDimension = 0 OrElse l_NewDimension <> l_OldDimension Then Return False

            For l_Index As Integer = 0 To a_args.Length - 1
                If l_Index <> 1 AndAlso l_Index <> 2 AndAlso IsNumeric(a_args(l_Index).Value) Then
                    a_args(l_Index).DoubleValue = a_args(l_Index).DoubleValue * l_Old / l_New
                End If
            Next
            a_args(2).IntValue = a_args(1).IntValue
            Return True
        End Function

    End Class

End Namespace

Namespace JALDETO.Conversion

    Public Class CUnitConversion
        Inherits KROHNE.Conversion.CUnitConversion
    End Class

End Namespace
