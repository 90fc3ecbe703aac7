''' <summary>A control of the device trend window; it reads its data from the trend container.</summary>
<CLSCompliant(False)> _
Public Interface IDeviceTrendControl
    Inherits IDtmControlBase

    Sub SetTrendContainer(ByVal a_Container As IDeviceTrendContainer)
    ''' <summary>The user has zoomed or scrolled the x axis of this control.</summary>
    Event ScaleChanged(ByVal a_XAxisData As CDeviceTrendStructures.SXAxisConfigData)
End Interface
