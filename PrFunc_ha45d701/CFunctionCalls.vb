Imports IKS.DTM.PrivateFunctions
Imports C1.Win.C1FlexGrid

<System.CLSCompliant(False)> _
Public Class CFunctionCalls



#Region " Functions "

    ''' <summary>
    ''' Every call builds a new container from the given arguments and environment.
    ''' </summary>
    Public Shared Function DeviceTrend(ByVal a_args() As IFunctionArgument, _
                                         ByVal a_env As IAppEnvironment) As IExternGUIControl

        Return New CTrendContainer(a_args, a_env)

    End Function

    ''' <summary>
    ''' Needs at least two arguments. It copies the second argument's value into the first and
    ''' returns True whenever it does not throw.
    ''' </summary>
    Public Shared Function SetResetSupressFrameMessages(ByVal a_args() As IFunctionArgument, _
                                         ByVal a_env As IAppEnvironment) As Boolean
        'The two following variables are used to complete an array of parameters in the XML file
        a_args(0).Value = a_args(1).Value

        Return True

    End Function

#End Region

End Class
