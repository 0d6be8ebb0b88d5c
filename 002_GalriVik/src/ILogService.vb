' LogService.
Public Interface ILogService

    ''' <summary>
    ''' Takes one CNetLog entry per call; where and how it is recorded is left to each
    ''' implementation.
    ''' </summary>
    Sub WriteLog(ByVal log As CNetLog)

End Interface
