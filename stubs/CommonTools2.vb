' Stand-in for the maker's common tools library (namespace SAMSON.CommonTools2): the translated
' string of a dictionary, and a format provider that takes ANSI C (printf) format specifications.
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace SAMSON.CommonTools2

    Public Class CExtraction
        ''' <summary>The entry a_Key of the dictionary a_Dictionary, read as the GUI translator reads it.</summary>
        Public Shared Function GetTranslatedString(ByVal a_env As IAppEnvironment, ByVal a_Dictionary As String, ByVal a_Key As String) As String
            Dim l_Translator As New JALDETO.GUI.CJaldetoPrivateGUITranslator
            l_Translator.AddDictionaryFile(a_Dictionary)
            Return l_Translator.GetEntry(a_Key)
        End Function
    End Class

    ''' <summary>
    ''' Formats a number by a printf specification "%[flags][width][.precision]type" (the % may be
    ''' left out), flags - + space 0, types d i u x X f F e E g G; "." is the decimal point.
    ''' Any other format is handed to the number's own formatting.
    ''' </summary>
    Public Class CAnsiCFormatProvider
        Implements IFormatProvider, ICustomFormatter

        Public Function GetFormat(ByVal a_Type As Type) As Object Implements IFormatProvider.GetFormat
            Return If(a_Type Is GetType(ICustomFormatter), Me, Nothing)
        End Function

        Public Function Format(ByVal a_Format As String, ByVal a_Arg As Object, ByVal a_Provider As IFormatProvider) As String Implements ICustomFormatter.Format
            Dim l_Match As Match = Regex.Match(If(a_Format, ""), "^%?([-+ 0]*)(\d*)(?:\.(\d+))?([diuxXfFeEgG])$")
            If Not l_Match.Success Then
                Dim l_Formattable As IFormattable = TryCast(a_Arg, IFormattable)
                If l_Formattable IsNot Nothing Then Return l_Formattable.ToString(a_Format, CultureInfo.InvariantCulture)
                Return Convert.ToString(a_Arg, CultureInfo.InvariantCulture)
            End If
            Dim l_Flags As String = l_Match.Groups(1).Value
            Dim l_Width As Integer = If(l_Match.Groups(2).Value = "", 0, Integer.Parse(l_Match.Groups(2).Value))
            Dim l_Precision As Integer = If(l_Match.Groups(3).Value = "", 6, Integer.Parse(l_Match.Groups(3).Value))
            Dim l_Type As String = l_Match.Groups(4).Value
            Dim l_Value As Double = Convert.ToDouble(a_Arg, CultureInfo.InvariantCulture)
            Dim l_Text As String
            Select Case l_Type
                Case "d", "i", "u" : l_Text = Math.Abs(Math.Truncate(l_Value)).ToString("0", CultureInfo.InvariantCulture)
                Case "x", "X" : l_Text = CLng(Math.Abs(Math.Truncate(l_Value))).ToString(l_Type)
                Case "f", "F" : l_Text = Math.Abs(l_Value).ToString("F" & l_Precision, CultureInfo.InvariantCulture)
                Case "e", "E" : l_Text = Math.Abs(l_Value).ToString("0." & New String("0"c, l_Precision) & l_Type & "+00", CultureInfo.InvariantCulture)
                Case Else : l_Text = Math.Abs(l_Value).ToString("G" & Math.Max(l_Precision, 1), CultureInfo.InvariantCulture)
            End Select
            Dim l_Sign As String = If(l_Value < 0, "-", If(l_Flags.Contains("+"), "+", If(l_Flags.Contains(" "), " ", "")))
            If l_Flags.Contains("-") Then Return (l_Sign & l_Text).PadRight(l_Width)
            If l_Flags.Contains("0") Then Return l_Sign & l_Text.PadLeft(l_Width - l_Sign.Length, "0"c)
            Return (l_Sign & l_Text).PadLeft(l_Width)
        End Function
    End Class

End Namespace
