Imports System.Threading

''' <summary>What the Windows Forms tests share: the message loop and the caliper stand-in.</summary>
Friend Module Harness

    ''' <summary>Runs the thread's message loop until done.</summary>
    Sub Pump(done As Func(Of Boolean), seconds As Integer)
        Dim ending As Date = Date.Now.AddSeconds(seconds)
        Do Until done()
            Assert.True(Date.Now < ending, "timed out")
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' Starts the caliper stand-in (mode "" or "ptl ") on COM(port), its memory in work/memory,
    ''' linked in the working folder and registered in work/devices; returns the memory folder.
    ''' </summary>
    Function StartCaliper(mode As String, port As Integer, work As String, ByRef caliper As Process) As String
        Dim memory = Path.Combine(work, "memory")
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(dir, "stubs", "caliper", "caliper.sh"))
            dir = Path.GetDirectoryName(dir)
        Loop
        caliper = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(dir, "stubs", "caliper", "caliper.sh") & """ " & mode & port & " " & memory) With {.UseShellExecute = False})
        Pump(Function() File.Exists(Path.Combine(work, "devices", "COM" & port)) And File.Exists("/dev/ttyUSB" & port) And File.Exists("COM" & port), 10)
        Thread.Sleep(500)
        Return memory
    End Function
End Module
