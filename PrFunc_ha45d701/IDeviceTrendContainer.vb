''' <summary>
''' The device trend window as its controls see it: the readings with their time stamps, the
''' configurations and the conversion table they were taken with, and the common x axis.
''' </summary>
<CLSCompliant(False)> _
Public Interface IDeviceTrendContainer
    ReadOnly Property Count() As Integer
    Function GetNumericalData(ByVal a_Index As Integer) As CDeviceTrendStructures.SNumericalData
    Function GetTimeStamp(ByVal a_Index As Integer) As Date
    ''' <summary>Oldest first; the last one is in force.</summary>
    ReadOnly Property Configuration() As CDeviceTrendStructures.SConfiguration()
    ReadOnly Property Conversion() As CDeviceTrendStructures.SConversion
    ReadOnly Property XAxisSettings() As CDeviceTrendStructures.SXAxisConfigData
    ''' <summary>The control of this name has been closed.</summary>
    Sub OnControlClosed(ByVal a_ControlName As String)
End Interface
