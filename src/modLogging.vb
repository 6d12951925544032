Imports System.IO

''' <summary>The module's log: one text file a day in LogDir.</summary>
Public Module modLogging

    Public Enum SeverityLvl
        DebugInfo
        InfoOnly
        ErrorNotify
        ErrorNotifyUrgent
    End Enum

    ''' <summary>
    ''' Each call appends one line to the AppName's file for the current day, for example AppName
    ''' plus "_" plus the day as eight digits and ".txt". Each line holds the local time in sortable
    ''' form, then the Severity name in brackets, then Data.
    ''' </summary>
    Public Sub Log(ByVal AppName As String, ByVal Data As String, Optional ByVal Severity As SeverityLvl = SeverityLvl.ErrorNotify, Optional ByVal ForceLogToTxtFile As Boolean = False, Optional ByVal ForceDoNotLogToDB As Boolean = False)
        ' Only IO and access failures are swallowed, so a log that cannot be written never breaks
        ' the caller's request. Any other exception still reaches the caller.
        Try
            ' CreateDirectory does nothing when the folder already exists, so the first entry on a
            ' fresh site also creates LogDir.
            Directory.CreateDirectory(LogDir)
            File.AppendAllText(Path.Combine(LogDir, AppName & "_" & Today.ToString("yyyyMMdd") & ".txt"), Now.ToString("s") & " [" & Severity.ToString() & "] " & Data & vbCrLf)
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

End Module
