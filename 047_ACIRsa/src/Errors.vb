''' <summary>
''' Defines integer error code constants, numbered consecutively from 20000 to 20003, for use
''' elsewhere in the program.
''' </summary>
Module Errors

#Region " Public Constants "

    Public Const absErrorUnattendedClient As Integer = 20000
    Public Const absErrorInvalidSettings As Integer = 20001
    Public Const absErrorInvalidPeriod As Integer = 20002
    Public Const absErrorRunRSAOnCentralSite As Integer = 20003

#End Region 'Public Constants

End Module
