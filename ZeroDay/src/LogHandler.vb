' Appends lines to log.txt in the application folder; InitialiseLog empties an oversized file,
' then writes a blank line and a header with game name, version and time.
Imports System.IO

Module LogHandler

    Private LogFilePath As String = ApplicationPath & "\log.txt"
    Private LogFile As TextWriter
    ''' <summary>
    ''' Limit in bytes, compared with FileInfo.Length, so a file over 25000 bytes starts empty.
    ''' </summary>
    Private MaxLogSize As Integer = 25000

    Public VerboseLog As Boolean = True

    Public Sub InitialiseLog()

        Dim logFs As FileStream
        Dim logFi As FileInfo = My.Computer.FileSystem.GetFileInfo(LogFilePath)
        If logFi.Exists Then
            If logFi.Length > MaxLogSize Then
                logFi.Delete()
                logFs = logFi.Create
                logFs.Close()
            End If
        Else
            logFs = logFi.Create
            logFs.Close()
        End If
        logFs = Nothing

        WriteToLog("")
        WriteToLog("--- " & m_gameName & " " & m_version.ToString & " [" & Now & "] ---")
        logFs = Nothing
        logFi = Nothing
    End Sub

    Public Sub WriteToLog(ByVal text As String)

        ' Opens in append mode and closes on every call, so each line reaches disk immediately.
        LogFile = My.Computer.FileSystem.OpenTextFileWriter(LogFilePath, True)
        LogFile.WriteLine(text)
        LogFile.Close()
        LogFile = Nothing
    End Sub

End Module
