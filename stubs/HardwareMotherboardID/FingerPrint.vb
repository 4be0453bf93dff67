' Stand-in for the outside library HardwareMotherboardID, which no registry serves: only the
' member that Core.modstd.GetMacCode calls, giving a short code computed from this machine.
Imports System.Security.Cryptography
Imports System.Text

Namespace Security
    Public Class FingerPrint
        ''' <summary>
        ''' 机器码（不含网卡地址）：本机名、处理器数与系统版本的散列，取前 8 字节。
        ''' </summary>
        Public Shared Function getShortValue_NoMac() As String
            Dim identity As String = Environment.MachineName & "|" & Environment.ProcessorCount & "|" & Environment.OSVersion.VersionString
            Using md5Hash As MD5 = MD5.Create()
                Dim hash As Byte() = md5Hash.ComputeHash(Encoding.UTF8.GetBytes(identity))
                Return BitConverter.ToString(hash, 0, 8).Replace("-", "")
            End Using
        End Function
    End Class
End Namespace
