' Stand-in for the maker's private-functions constants (IksDtmPrivateFunctions.MConst): the
' alignment of the block numbers, the kinds of error-trend flags and the x-axis modes.
Namespace IksDtmPrivateFunctions

    Public Module MConst

        ''' <summary>Where a block number is written under its column.</summary>
        Public Enum eBlockAlign
            eba_AlignNumbersMiddle
        End Enum

        ''' <summary>The kind of an error-trend flag; it gives the colour of its row.</summary>
        Public Enum eFlagType
            eft_Error
            eft_Warning_OOR
            eft_Warning_Maintenance
            eft_Status_Info
        End Enum

        Public Enum eAxisMode
            eam_Blocknumber
            eam_Time
        End Enum

    End Module

End Namespace
