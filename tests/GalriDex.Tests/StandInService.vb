Imports System.Net
Imports System.Net.Sockets
Imports System.IO

''' <summary>
''' Starts the cloud service stand-in (stubs/NorreLixService) on a free port and points the client at
''' it; the lines it prints, one per operation, are kept for the tests to read.
''' </summary>
Public Class StandInService
    Implements IDisposable

    Public ReadOnly Url As String
    Private ReadOnly proc As Process
    Private ReadOnly lines As New List(Of String)

    Public Sub New()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Url = "http://localhost:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/"
        probe.Stop()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NorreLixService.exe")
        proc = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & Url) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        AddHandler proc.OutputDataReceived, Sub(sender, e)
                                                 SyncLock lines
                                                     If e.Data IsNot Nothing Then lines.Add(e.Data)
                                                 End SyncLock
                                             End Sub
        proc.BeginOutputReadLine()
        WaitFor("listening on")
        Core.modstd.NorreLix_Url = Url
    End Sub

    ''' <summary>Waits up to ten seconds for a printed line starting with the text.</summary>
    Public Function WaitFor(start As String) As Boolean
        Dim until As DateTime = DateTime.Now.AddSeconds(10)
        While DateTime.Now < until
            If Received(start) Then Return True
            Threading.Thread.Sleep(50)
        End While
        Return False
    End Function

    Public Function Received(start As String) As Boolean
        SyncLock lines
            Return lines.Any(Function(l) l.StartsWith(start))
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        proc.Kill()
    End Sub
End Class
