''' <summary>
''' Appends lines to a named log file inside a caller-given folder. When the file grows past a size
''' limit, it is rotated to a "prev_" copy. The constructor fixes the file name and the limit in
''' kilobytes. Each write first checks the size and rotates if needed, then appends one line,
''' timestamped unless it is tagged as debug. Errors in either step are swallowed.
''' </summary>
Friend Class logFiles
    Private _LogFileName As String
    Private _LogFileMaxSize_Kb As Integer

    Public Sub New(LogFileName As String, LogFileMaxSize_Kb As Integer)
        _LogFileName = LogFileName
        _LogFileMaxSize_Kb = LogFileMaxSize_Kb
    End Sub

    ''' <summary>
    ''' Reads DateTime.Now once, so all parts come from one instant. For example, 9:04:07 and 35 ms
    ''' gives "09:04:07.035" after the date.
    ''' </summary>
    Private Function getTime() As String
        Dim sTime As String = ""
        Dim dNow As DateTime = DateTime.Now
        sTime = Format(dNow, "dd.MM.yyyy") & ", "
        sTime = sTime & Format(dNow.Hour, "00") & ":" & Format(dNow.Minute, "00") & ":" & Format(dNow.Second, "00") & "." & Format(dNow.Millisecond, "000")
        Return sTime
    End Function

    Protected Friend Sub WriteLogFile_V001(path As String, s As String)
        Dim sHeader As String = ""
        Dim logPath As String = path & "\" & _LogFileName
        Dim prevLogPath As String = path & "\prev_" & _LogFileName
        ' If the folder is missing, nothing is written and no folder is created.
        If System.IO.Directory.Exists(path) Then
            Try
                ' FileLen throws when the log does not exist yet. The Catch then skips rotation
                ' and the first write still happens.
                Dim fileSize As Long = FileLen(logPath)
                ' With a 100 KB limit, the threshold is 102400 bytes, so a 102401-byte file is
                ' rotated.
                If fileSize > 1024 * _LogFileMaxSize_Kb Then
                    ' Deleting the old copy first keeps File.Copy from failing on an existing
                    ' target.
                    System.IO.File.Delete(prevLogPath)
                    System.IO.File.Copy(logPath, prevLogPath)
                    System.IO.File.Delete(logPath)
                    sHeader = "Log file deleted, size was " & CStr(fileSize) & " bytes"
                End If
            Catch ex As Exception
                sHeader = ""
            End Try
            Try
                Dim sLine As String = ""
                ' Append mode creates the file if needed, and ReadWrite sharing lets other handles
                ' keep it open meanwhile.
                Dim fs As New System.IO.FileStream(logPath, System.IO.FileMode.Append, System.IO.FileAccess.Write, System.IO.FileShare.ReadWrite)
                Dim sw As New System.IO.StreamWriter(fs)
                If sHeader <> "" Then
                    sw.WriteLine(sHeader)
                End If
                ' Every "[DEBUG]" occurrence is removed, and such lines get no timestamp.
                If s.Contains("[DEBUG]") Then
                    s = s.Replace("[DEBUG]", "")
                    sLine = s
                Else
                    sLine = "[" & getTime() & "] " & s
                End If
                sw.WriteLine(sLine)
                sw.Close()
            Catch ex As Exception
                sHeader = ""
            End Try
        End If
    End Sub
End Class
