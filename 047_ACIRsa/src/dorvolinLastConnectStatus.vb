''' <summary>
''' Connect status.
''' </summary>
''' <remarks></remarks>
Public Enum dorvolinLastConnectStatus
    ''' <summary>
    ''' Never is 0, so it is the value of any unset status.
    ''' </summary>
    dorvolinLastConnectNever
    dorvolinLastConnectSuccess
    dorvolinLastConnectFail
End Enum
