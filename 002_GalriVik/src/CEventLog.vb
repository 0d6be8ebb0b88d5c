Option Strict Off
Imports System.Diagnostics

''' <summary>
''' Writes entries to the Windows event log under the single source given at construction.
''' </summary>
Public Class CEventLog

    Protected p_sSrc As String
    Public Property sSrc() As String
        Get
            Return p_sSrc
        End Get
        Set(ByVal value As String)
            p_sSrc = value
        End Set
    End Property

    Sub New(ByVal wsSrc As String)
        sSrc = wsSrc

        If System.Diagnostics.EventLog.SourceExists(sSrc) = False Then
            ' An empty log name registers the source under the Application log. Creating a source
            ' needs administrative rights.
            System.Diagnostics.EventLog.CreateEventSource(sSrc, "")
        End If
    End Sub


    Sub WriteLog(ByVal sMsg As String, Optional ByVal weType As EventLogEntryType = EventLogEntryType.Information)
        ' Uses the shared EventLog.WriteEntry, so no EventLog instance is kept.
        System.Diagnostics.EventLog.WriteEntry(sSrc, sMsg, weType)
    End Sub

End Class
