Imports System.IO

''' <summary>Writes the module's log lines to a daily text file in LogDir.</summary>
Public Module modLogging
    Public Enum SeverityLvl
        DebugInfo
        Info
        AccessDetail
        Low
        Medium
        ErrorNotify
        ErrorNotifyUrgent
    End Enum

    Public LogDir As String = Path.GetTempPath()

    ''' <summary>
    ''' Appends one line "timestamp [Provider] Severity: text" to Log_yyyyMMdd.txt in LogDir, so
    ''' each day starts a new file; the last two options are not read here, and any write failure is
    ''' swallowed so that logging never throws to its caller.
    ''' </summary>
    Public Sub Log(Provider As String, strData As String, Optional NotifySeverityLevel As SeverityLvl = SeverityLvl.ErrorNotify, Optional ForceLogToTxtFile As Boolean = False, Optional ForceDoNotLogToDB As Boolean = False)
        Try
            File.AppendAllText(Path.Combine(LogDir, "Log_" & Format(Today, "yyyyMMdd") & ".txt"), Now & " [" & Provider & "] " & NotifySeverityLevel.ToString() & ": " & strData & ControlChars.NewLine)
        Catch
        End Try
    End Sub
End Module
