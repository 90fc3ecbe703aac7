''' <summary>
''' Turns the text that the HART block transfer extracted from the device into the data of a block:
''' the text holds the bytes as hexadecimal pairs, blanks between them allowed.
''' </summary>
Friend Class CHBT_2

    ''' <summary>The smallest empty spectrum that a records file takes.</summary>
    Private Const MIN_ES_LENGTH As Integer = 20

    ''' <summary>False for text that is no empty spectrum.</summary>
    Friend Function GetES(ByRef a_Data() As Byte, ByVal a_Text As String) As Boolean
        Return GetBytes(a_Data, a_Text) AndAlso a_Data.Length >= MIN_ES_LENGTH
    End Function

    ''' <summary>False for text that is no analysis data, which starts with its own length (Int16).</summary>
    Friend Function GetAD(ByRef a_Data() As Byte, ByVal a_Text As String) As Boolean
        Return GetBytes(a_Data, a_Text) AndAlso a_Data.Length >= 2 AndAlso BitConverter.ToInt16(a_Data, 0) = a_Data.Length
    End Function

    Private Function GetBytes(ByRef a_Data() As Byte, ByVal a_Text As String) As Boolean
        Dim l_Hex As String = System.Text.RegularExpressions.Regex.Replace(a_Text, "\s", "")
        If l_Hex.Length Mod 2 <> 0 OrElse Not System.Text.RegularExpressions.Regex.IsMatch(l_Hex, "^[0-9A-Fa-f]*$") Then Return False
        ReDim a_Data(l_Hex.Length \ 2 - 1)
        For l_Index As Integer = 0 To a_Data.Length - 1
            a_Data(l_Index) = Convert.ToByte(l_Hex.Substring(2 * l_Index, 2), 16)
        Next
        Return True
    End Function

End Class
