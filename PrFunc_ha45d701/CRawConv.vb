''' <summary>Conversions between the numbers of the program and the raw values of the device.</summary>
Friend Class CRawConv

    ''' <summary>The low 16 bits of the value as an unsigned number.</summary>
    Friend Function IntToUInt16(ByVal a_Value As Integer) As UInt16
        Return CUShort(a_Value And &HFFFF)
    End Function

End Class
