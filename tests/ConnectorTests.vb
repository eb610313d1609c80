' The connector's jobs (C1-C11 of JOBS.md), run through the program as a user starts it.
Public Class ConnectorTests
    Private Shared Function WithIni(ByVal c As Connector, ByVal sFile As String, ByVal sText As String) As Connector
        File.WriteAllText(Path.Combine(c.IniFolder, sFile), sText)
        Return c
    End Function

    'C1, C2: start without a port argument, the page, the version and the 404s
    <Fact>
    Public Sub Start_AnswersTheBrowser()
        Using c As Connector = New Connector(17342).Start("")
            Assert.EndsWith(vbCrLf & vbCrLf & "20", c.Request("GET_VERSION"))
            Dim sPage As String = c.Request("")
            Assert.StartsWith("HTTP/1.0 200 OK", sPage)
            Assert.Contains("(Version 20)", sPage)
            Assert.DoesNotContain("#VERSION#", sPage)
            Assert.StartsWith("HTTP/1.0 200 OK", c.Request("START"))
            Assert.StartsWith("HTTP/1.0 404", c.Request("JS"))
            Assert.StartsWith("HTTP/1.0 404", c.Request("UNKNOWN"))
            Assert.Equal("HTTP/1.0 200 OK" & vbCrLf & vbCrLf, c.Request("USVERSION/13.0"))
            Assert.Equal("HTTP/1.0 200 OK" & vbCrLf & vbCrLf, c.Request("USVERSIONJS/13.0"))
        End Using
    End Sub

    'C1: outside the program folder and with a port over 65535 an error box, no listener
    <Theory>
    <InlineData("70000", "selnoTor Connector 4VX")>
    <InlineData("17411", "Fehler")>
    Public Sub Start_RefusesBadPortAndForeignFolder(ByVal sArgument As String, ByVal sBoxTitle As String)
        Dim sFolder As String = Connector.ProgramFolder
        If sBoxTitle = "Fehler" Then
            sFolder = Connector.NewFolder()
            For Each sFile As String In Directory.GetFiles(Connector.ProgramFolder)
                If Not sFile.EndsWith("usInterfaces.dll") Then File.Copy(sFile, Path.Combine(sFolder, Path.GetFileName(sFile)))
            Next
        End If
        Using c As Connector = New Connector(17411).Start(sArgument, sFolder, False)
            Assert.True(Connector.WaitFor(Function() Windows(sBoxTitle).Length > If(sBoxTitle = "Fehler", 0, 1)), "no error box")
            Assert.Equal("", c.Request("GET_VERSION"))
            For Each sWindow As String In Windows(sBoxTitle)
                Xdotool("key --window " & sWindow & " Return")
            Next
            Assert.True(c.Program.WaitForExit(20000), "the program does not end")
        End Using
    End Sub

    Private Shared Function Windows(ByVal sTitle As String) As String()
        Return Xdotool("search --name ""^" & sTitle & "$""").Split(New Char() {ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Private Shared Function Xdotool(ByVal sArguments As String) As String
        Dim p As Process = Process.Start(New ProcessStartInfo("xdotool", sArguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim sOutput As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return sOutput
    End Function
End Class
