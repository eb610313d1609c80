' Runs the connector from its build output as a user starts it (mono, MONO_IOMAP=all, the
' stand-ins of stubs/ on PATH, ALLUSERSPROFILE set to a folder of the test) and talks to it
' over its port.
Public Class Connector
    Implements IDisposable

    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(Connector).Assembly.Location), "..", "..", "..", ".."))
    Public Shared ReadOnly ProgramFolder As String = Path.Combine(Root, "001_selnoTorconnector4vx", "src", "bin", "Debug", "net48")

    Public ReadOnly AppData As String = NewFolder()
    Public ReadOnly IniFolder As String = Path.Combine(AppData, "selnoTor software GmbH", "TAPI")
    Public ReadOnly Port As Integer
    Public Program As Process
    Private ReadOnly sbOutput As New Text.StringBuilder

    Public Sub New(ByVal iPort As Integer)
        Port = iPort
        Directory.CreateDirectory(IniFolder)
    End Sub

    Public Shared Function NewFolder() As String
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "selnoTorTest", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sFolder)
        Return sFolder
    End Function

    'Starts the program; with bListen, waits until it answers on its port
    Public Function Start(Optional ByVal sArgument As String = Nothing, Optional ByVal sProgramFolder As String = Nothing, Optional ByVal bListen As Boolean = True) As Connector
        Program = Run("mono", """" & Path.Combine(If(sProgramFolder, ProgramFolder), "selnoTor.connector4vx.exe") & """ " & If(sArgument, Port.ToString))
        If bListen Then Assert.True(WaitFor(Function() Request("GET_VERSION") <> ""), "the connector does not answer on port " & Port)
        Return Me
    End Function

    'Runs a program in this test's environment; its output is collected
    Public Function Run(ByVal sFile As String, ByVal sArguments As String) As Process
        Dim psi As New ProcessStartInfo(sFile, sArguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        psi.EnvironmentVariables("ALLUSERSPROFILE") = AppData
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("PATH") = Path.Combine(Root, "stubs") & ":" & Environment.GetEnvironmentVariable("PATH")
        Dim p As Process = Process.Start(psi)
        AddHandler p.OutputDataReceived, Sub(s, e)
                                             SyncLock sbOutput
                                                 sbOutput.AppendLine(e.Data)
                                             End SyncLock
                                         End Sub
        p.BeginOutputReadLine()
        Return p
    End Function

    'What the connector and the programs it started printed
    Public ReadOnly Property Output As String
        Get
            SyncLock sbOutput
                Return sbOutput.ToString
            End SyncLock
        End Get
    End Property

    Public Shared Function WaitFor(ByVal bCondition As Func(Of Boolean), Optional ByVal iSeconds As Integer = 20) As Boolean
        Dim dEnd As Date = Now.AddSeconds(iSeconds)
        While Now < dEnd
            If bCondition() Then Return True
            Threading.Thread.Sleep(250)
        End While
        Return bCondition()
    End Function

    'GET /<sPath> on sHost: the whole answer, "" when nothing answers
    Public Function Request(ByVal sPath As String, Optional ByVal sHost As String = "127.0.0.1") As String
        Try
            Using client As New Net.Sockets.TcpClient(sHost, Port)
                client.ReceiveTimeout = 30000
                Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes("GET /" & sPath & " HTTP/1.0" & vbCrLf & vbCrLf)
                client.GetStream().Write(bytes, 0, bytes.Length)
                Return New StreamReader(client.GetStream(), Text.Encoding.ASCII).ReadToEnd()
            End Using
        Catch
            Return ""
        End Try
    End Function

    'PROCESS/<action>/<data>, each encrypted as DCPD expects it; the body of the answer
    Public Function Send(ByVal sAction As String, ByVal sData As String) As String
        Dim sAnswer As String = Request("PROCESS/" & Encrypt(sAction) & "/" & Encrypt(sData))
        Return sAnswer.Substring(sAnswer.IndexOf(vbCrLf & vbCrLf) + 4)
    End Function

    'Hex of AES-128-ECB (the key that DCPD holds, no padding) over base64 of the text
    Public Shared Function Encrypt(ByVal sText As String) As String
        Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(sText)))
        ReDim Preserve bytes(CInt(Math.Ceiling(bytes.Length / 16)) * 16 - 1)
        Using aes As New Security.Cryptography.RijndaelManaged With {.Mode = Security.Cryptography.CipherMode.ECB, .Padding = Security.Cryptography.PaddingMode.None, .Key = Text.Encoding.UTF8.GetBytes("YOUR-16-CHAR-KEY")}
            Return BitConverter.ToString(aes.CreateEncryptor().TransformFinalBlock(bytes, 0, bytes.Length)).Replace("-", "")
        End Using
    End Function

    Public Shared Sub KillAll(ByVal sName As String)
        For Each p As Process In Process.GetProcessesByName(sName)
            Try : p.Kill() : p.WaitForExit(5000) : Catch : End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try : Program.Kill() : Program.WaitForExit(5000) : Catch : End Try
        KillAll("telephony")
        KillAll("teamviewerqs")
    End Sub
End Class
