Imports IksDtmPrivateFunctions.MConst

''' <summary>The data of the error trend: one row of flags a kind of error, one value a reading.</summary>
<CLSCompliant(False)> _
Public Interface IErrorTrend

    Structure st_ErrorTrend
        Dim Name As String
        Dim Type As eFlagType
        ''' <summary>One entry a reading, at the index of its time stamp.</summary>
        Dim Values() As Boolean
    End Structure

    Structure st_ErrorTrendCollection
        Dim TimeStamps() As Date
        Dim ErrorTrends() As st_ErrorTrend
    End Structure

End Interface
