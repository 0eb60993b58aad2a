''' <summary>
''' Runs the ISP adapter stand-in in a temporary folder of its own, where the programs' COM5 opens it.
''' </summary>
Public Class Adapter
    Implements IDisposable

    Public Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "isp" & Guid.NewGuid().ToString("N"))
    Private ReadOnly log As New Text.StringBuilder
    Private ReadOnly proc As Process

    Public Sub New(Optional chipcode As String = "69")
        Directory.CreateDirectory(Folder)
        proc = Start("IspAdapter.exe", "COM5 " & chipcode)
        AddHandler proc.OutputDataReceived, Sub(s, e)
                                               SyncLock log
                                                   log.AppendLine(e.Data)
                                               End SyncLock
                                           End Sub
        proc.BeginOutputReadLine()
        Do Until File.Exists(Path.Combine(Folder, "COM5"))
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>What the adapter printed so far, one line per command it handled.</summary>
    Public ReadOnly Property Received As String
        Get
            Threading.Thread.Sleep(300)
            SyncLock log
                Return log.ToString
            End SyncLock
        End Get
    End Property

    Public Function Start(exe As String, args As String) As Process
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(Bin, exe) & """ " & args)
        info.WorkingDirectory = Folder
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Return Process.Start(info)
    End Function

    ''' <summary>Runs the console program here as its users do; returns what it printed.</summary>
    Public Function Console(args As String, Optional ByRef exitcode As Integer = 0) As String
        Dim p As Process = Start("ISPconsole3c1.exe", args)
        Dim output As Threading.Tasks.Task(Of String) = p.StandardOutput.ReadToEndAsync()
        ' Ein hängendes Programm lässt den Test scheitern, statt ihn anzuhalten.
        If Not p.WaitForExit(60000) Then p.Kill()
        p.WaitForExit()
        exitcode = p.ExitCode
        Return output.Result
    End Function

    ''' <summary>Hält den Adapter an: er nimmt Zeichen an und antwortet nicht mehr.</summary>
    Public Sub Pause()
        Process.Start("kill", "-STOP " & proc.Id).WaitForExit()
    End Sub

    Public Function WriteFile(name As String, ParamArray lines As String()) As String
        File.WriteAllLines(Path.Combine(Folder, name), lines)
        Return name
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        proc.Kill()
        proc.WaitForExit()
        Directory.Delete(Folder, True)
    End Sub
End Class
