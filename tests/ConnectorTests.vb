' The connector's jobs, run through the program as a user starts it.
Public Class ConnectorTests
    Private Shared Function WithIni(ByVal c As Connector, ByVal sFile As String, ByVal sText As String) As Connector
        ' Writes the ini file into IniFolder before Start, so the program finds it at startup;
        ' empty text still creates the file.
        File.WriteAllText(Path.Combine(c.IniFolder, sFile), sText)
        Return c
    End Function

    'Start without a port argument, the page, the version and the 404s, on this machine alone
    <Fact>
    Public Sub Start_AnswersTheBrowser()
        ' Start("") passes an empty argument in place of the port. The program must still listen
        ' on 17342 and write a Client section with Dialer_Port=9295 into the empty TAPI.ini.
        Using c As Connector = WithIni(New Connector(17342), "TAPI.ini", "").Start("")
            Assert.Contains("[Client]" & vbCrLf & "Dialer_Port=9295", File.ReadAllText(Path.Combine(c.IniFolder, "TAPI.ini")))
            Assert.Single(Windows("Port: 17342"))
            ' Windows matches whole titles, so exactly one window must carry the full assembly
            ' version, while GET_VERSION answers only 20.
            Assert.Single(Windows("Version 20.0.0.0"))
            Assert.EndsWith(vbCrLf & vbCrLf & "20", c.Request("GET_VERSION"))
            Dim sPage As String = c.Request("")
            Assert.StartsWith("HTTP/1.0 200 OK", sPage)
            Assert.Contains("(Version 20)", sPage)
            ' The page is a template whose version placeholder must have been replaced.
            Assert.DoesNotContain("#VERSION#", sPage)
            Assert.StartsWith("HTTP/1.0 200 OK", c.Request("START"))
            Assert.StartsWith("HTTP/1.0 404", c.Request("JS"))
            Assert.StartsWith("HTTP/1.0 404", c.Request("UNKNOWN"))
            ' USVERSION and USVERSIONJS answer with the status line and an empty body.
            Assert.Equal("HTTP/1.0 200 OK" & vbCrLf & vbCrLf, c.Request("USVERSION/13.0"))
            Assert.Equal("HTTP/1.0 200 OK" & vbCrLf & vbCrLf, c.Request("USVERSIONJS/13.0"))
            'only this machine's browser: the machine's network addresses get no answer
            For Each ni As Net.NetworkInformation.NetworkInterface In Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                For Each ua As Net.NetworkInformation.UnicastIPAddressInformation In ni.GetIPProperties().UnicastAddresses
                    ' Request gives "" on any connect or read failure, so every non-loopback
                    ' address of this machine must be refused or left unanswered.
                    If Not Net.IPAddress.IsLoopback(ua.Address) Then Assert.Equal("", c.Request("GET_VERSION", ua.Address.ToString))
                Next
            Next
        End Using
    End Sub

    'Outside the program folder and with a port over 65535 an error box, no listener
    <Theory>
    <InlineData("70000", "selnoTor Connector 4VX")>
    <InlineData("17411", "Fehler")>
    Public Sub Start_RefusesBadPortAndForeignFolder(ByVal sArgument As String, ByVal sBoxTitle As String)
        Dim sFolder As String = Connector.ProgramFolder
        If sBoxTitle = "Fehler" Then
            sFolder = Connector.NewFolder()
            For Each sFile As String In Directory.GetFiles(Connector.ProgramFolder)
                ' Every file except usInterfaces.dll is copied, so the program starts from a
                ' folder that lacks that library.
                If Not sFile.EndsWith("usInterfaces.dll") Then File.Copy(sFile, Path.Combine(sFolder, Path.GetFileName(sFile)))
            Next
        End If
        ' With bListen False, Start does not wait for the port, which must stay closed here.
        Using c As Connector = New Connector(17411).Start(sArgument, sFolder, False)
            ' With 70000 the program's own window and the error box share one title, hence more
            ' than 1; the copied folder needs just one Fehler box.
            Assert.True(Connector.WaitFor(Function() Windows(sBoxTitle).Length > If(sBoxTitle = "Fehler", 0, 1)), "no error box")
            Assert.Equal("", c.Request("GET_VERSION"))
            For Each sWindow As String In Windows(sBoxTitle)
                ' Return confirms each box; the program must then exit on its own within 20
                ' seconds.
                Xdotool("key --window " & sWindow & " Return")
            Next
            Assert.True(c.Program.WaitForExit(20000), "the program does not end")
        End Using
    End Sub

    'The notice before USVERSION, FOLDERINFO's pairs, OPEN, OPENFOLDER, fail:<payload>, PROCESSJS
    <Fact>
    Public Sub Process_OpensFilesThroughFolderPairs()
        Dim sServer As String = Connector.NewFolder(), sLocal As String = Connector.NewFolder()
        Dim sMissing As String = Path.Combine(sServer, "missing.txt")
        File.WriteAllText(Path.Combine(sLocal, "a.txt"), "a")
        Using c As Connector = New Connector(17413).Start()
            ' Before USVERSION, even a missing file answers ok; after it, the answer is fail:
            ' followed by the request's encrypted action and data.
            Assert.Equal("ok", c.Send("OPEN", sMissing))
            c.Request("USVERSION/13.0")
            Assert.Equal("fail:" & Connector.Encrypt("OPEN") & "/" & Connector.Encrypt(sMissing), c.Send("OPEN", sMissing))
            ' The server folder is sent in upper case while OPEN uses the original case, so the
            ' pair must match regardless of case, as GetWindowsFile's text comparison allows.
            Assert.Equal("ok", c.Send("FOLDERINFO", "WIN>" & sServer.ToUpper & ">" & sLocal & "|1>2"))
            Assert.Equal("ok", c.Send("OPEN", Path.Combine(sServer, "a.txt")))
            Assert.True(Connector.WaitFor(Function() c.Output.Contains("explorer.exe " & Path.Combine(sLocal, "a.txt").Replace("/", "\"))), c.Output)
            Assert.Equal("ok", c.Send("OPENFOLDER", Path.Combine(sServer, "a.txt")))
            Assert.True(Connector.WaitFor(Function() c.Output.Contains("explorer.exe /select," & Path.Combine(sLocal, "a.txt").Replace("/", "\"))), c.Output)
            ' PROCESSJS takes a third part, a callback id (7); the answer is a reply_msg call that
            ' echoes the fail payload with the id, and then the id again.
            Dim sAnswer As String = c.Request("PROCESSJS/" & Connector.Encrypt("OPENFOLDER") & "/" & Connector.Encrypt(sMissing) & "/7")
            Assert.EndsWith("reply_msg('fail:" & Connector.Encrypt("OPENFOLDER") & "/" & Connector.Encrypt(sMissing) & "/7', '7');", sAnswer)
        End Using
    End Sub

    'What is no valid hex, base64 or module answers "failed"; an unknown module only shows its notice
    <Fact>
    Public Sub Process_RefusesBadPayloads()
        Using c As Connector = New Connector(17414).Start()
            ' zz is no hex; the second request has valid hex that does not decrypt to base64.
            Assert.EndsWith(vbCrLf & "failed", c.Request("PROCESS/zz/zz"))
            Assert.EndsWith(vbCrLf & "failed", c.Request("PROCESS/00112233445566778899AABBCCDDEEFF/" & Connector.Encrypt("x")))
            ' The third MODULE field is the module number; a non-numeric first field fails, while
            ' the unknown module 999 still answers ok.
            Assert.Equal("failed", c.Send("MODULE", "a|1|0"))
            Assert.Equal("ok", c.Send("MODULE", "1|1|999"))
        End Using
    End Sub

    'A protected document opens through a local copy; saved changes reach the server file
    'unless that changed since it was opened
    <Fact>
    Public Sub OpenSec_SavesTheLocalCopyBack()
        Dim sServerFile As String = Path.Combine(Connector.NewFolder(), "doc.txt")
        File.WriteAllText(sServerFile, "v1")
        Using c As Connector = New Connector(17415).Start()
            c.Request("USVERSION/13.0")
            ' The local copy must appear under IniFolder\Temp\Documents, so here the folder behind
            ' cIO.GetPath is IniFolder.
            Assert.Equal("ok", c.Send("OPENSEC1", sServerFile))
            Dim sLocalFile As String = Path.Combine(c.IniFolder, "Temp", "Documents", "doc.txt")
            Assert.True(Connector.WaitFor(Function() c.Output.Contains("doc.txt")), c.Output)
            Assert.Equal("v1", File.ReadAllText(sLocalFile))

            File.WriteAllText(sLocalFile, "v2")
            ' Pushing the write time a minute ahead makes the once-a-second comparison see a
            ' change, even if the write lands in the same clock tick.
            File.SetLastWriteTime(sLocalFile, Now.AddMinutes(1))
            Assert.True(Connector.WaitFor(Function() File.ReadAllText(sServerFile) = "v2"), "the change does not reach the server")

            ' The server file changes behind the connector's back, with times increasing by a
            ' minute each. The next local save must raise the Hinweis box and leave v3 on the
            ' server.
            File.WriteAllText(sServerFile, "v3")
            File.SetLastWriteTime(sServerFile, Now.AddMinutes(2))
            File.WriteAllText(sLocalFile, "v4")
            File.SetLastWriteTime(sLocalFile, Now.AddMinutes(3))
            Assert.True(Connector.WaitFor(Function() Windows("Hinweis").Length > 0), "no notice of the server's change")
            Assert.Equal("v3", File.ReadAllText(sServerFile))
        End Using
    End Sub

    '.doc through Word, .xls through Excel, saved as READONLY_<name> and opened from there
    <Fact>
    Public Sub OpenSecReadonly_OpensACopy()
        Dim sFolder As String = Connector.NewFolder()
        File.WriteAllText(Path.Combine(sFolder, "a.doc"), "doc")
        File.WriteAllText(Path.Combine(sFolder, "b.xls"), "xls")
        Using c As Connector = New Connector(17416).Start()
            c.Request("USVERSION/13.0")
            Assert.Equal("ok", c.Send("OPENSEC1READONLY", Path.Combine(sFolder, "a.doc")))
            Assert.Equal("ok", c.Send("OPENSEC2READONLY", Path.Combine(sFolder, "b.xls")))
            Dim sReadonly As String = Path.Combine(c.IniFolder, "Temp", "Readonly")
            Assert.True(Connector.WaitFor(Function() c.Output.Contains("READONLY_a.doc") AndAlso c.Output.Contains("READONLY_b.xls")), c.Output)
            Assert.Equal("doc", File.ReadAllText(Path.Combine(sReadonly, "READONLY_a.doc")))
            Assert.Equal("xls", File.ReadAllText(Path.Combine(sReadonly, "READONLY_b.xls")))
        End Using
    End Sub

    'Starts the connector with its dialer port at Port + 1000 and the TAPI client stand-in on it
    Private Shared Function WithTapiClient(ByVal iPort As Integer) As Connector
        Dim c As Connector = WithIni(New Connector(iPort), "TAPI.ini", "[Client]" & vbCrLf & "IncrementPortValue=1000" & vbCrLf)
        c.Run(Path.Combine(Connector.ProgramFolder, "telephony.exe"), "0|" & (iPort + 1000))
        Assert.True(Connector.WaitFor(Function() c.Output.Contains("listening")), c.Output)
        c.Start()
        Assert.True(Connector.WaitFor(Function() c.Output.Contains("received REGISTER_CONNECTOR")), c.Output)
        Return c
    End Function

    'A new user deletes old temp files, closes the running TAPI client and starts it anew
    'with the module's fields
    <Fact>
    Public Sub Module0_StartsTelephony()
        Using c As Connector = WithTapiClient(17417)
            ' The first client process is kept so the test can check that it is closed and
            ' replaced.
            Dim oFirst As Process = Process.GetProcessesByName("telephony")(0)
            Dim sTemp As String = Path.Combine(c.IniFolder, "Temp")
            Directory.CreateDirectory(sTemp)
            File.WriteAllText(Path.Combine(sTemp, "old.txt"), "")
            ' A file 15 days old must be removed while a fresh one stays.
            File.SetLastWriteTime(Path.Combine(sTemp, "old.txt"), Now.AddDays(-15))
            File.WriteAllText(Path.Combine(sTemp, "new.txt"), "")
            ' From 5|1|0|18417|4|5|6|f7…f13, the new client must get 17417|18417|5|f7…f13: the
            ' connector's port, 18417, a 5, and the fields from f7 on.
            Assert.Equal("ok", c.Send("MODULE", "5|1|0|18417|4|5|6|f7|f8|f9|f10|f11|f12|f13"))
            Assert.False(File.Exists(Path.Combine(sTemp, "old.txt")), "the old temp file is kept")
            Assert.True(File.Exists(Path.Combine(sTemp, "new.txt")))
            Assert.True(oFirst.WaitForExit(10000), "the running TAPI client is not closed")
            Assert.True(Connector.WaitFor(Function() c.Output.Contains("telephony.exe 17417|18417|5|f7|f8|f9|f10|f11|f12|f13 listening")), c.Output)
        End Using
    End Sub

    'DIAL reaches the registered TAPI client, also after the link dropped
    <Fact>
    Public Sub Module100_DialsThroughTheTapiClient()
        Using c As Connector = WithTapiClient(17418)
            Assert.Equal("ok", c.Send("MODULE", "5|1|100|0301234"))
            Assert.True(Connector.WaitFor(Function() c.Output.Contains("received DIAL|0301234")), c.Output)

            ' The client is killed and restarted on the dialer port 18418. Three split parts mean
            ' two REGISTER_CONNECTOR lines, so the connector must have registered again.
            Connector.KillAll("telephony")
            c.Run(Path.Combine(Connector.ProgramFolder, "telephony.exe"), "0|18418")
            Assert.True(Connector.WaitFor(Function() c.Output.Split(New String() {"received REGISTER_CONNECTOR"}, StringSplitOptions.None).Length = 3), c.Output)
        End Using
    End Sub

    'A port argument gets its own section in TAPI.ini
    <Fact>
    Public Sub PortArgument_WritesItsSection()
        Using c As Connector = New Connector(17419).Start()
            Dim sIni As String = File.ReadAllText(Path.Combine(c.IniFolder, "TAPI.ini"))
            ' With no IncrementPortValue given, the connector writes 0 and a section named after
            ' the port argument.
            Assert.Contains("[Client]" & vbCrLf & "IncrementPortValue=0", sIni)
            Assert.Contains("[17419]" & vbCrLf & "Dialer_Port=0", sIni)
        End Using
    End Sub

    'Ctrl+Shift+Alt+F12 shows and hides the status log; Beenden asks, then ends
    <Fact>
    Public Sub Window_ShowsStatusLogAndEndsOnRequest()
        Using c As Connector = New Connector(17422).Start()
            Dim sWindow As String = Windows("selnoTor Connector 4VX")(0)
            ' Splits xdotool's "Geometry: WxH" line into width and height; index 1 is the height.
            Dim Size As Func(Of String()) = Function() Xdotool("getwindowgeometry " & sWindow).Split(New String() {"Geometry: "}, StringSplitOptions.None)(1).Trim.Split("x"c)
            Xdotool("windowfocus " & sWindow)
            Xdotool("key --window " & sWindow & " ctrl+shift+alt+F12")
            ' A height of 420 means the status log is shown.
            Assert.True(Connector.WaitFor(Function() Size()(1) = "420"), "the status log is not shown")
            Xdotool("key --window " & sWindow & " ctrl+shift+alt+F12")
            Assert.True(Connector.WaitFor(Function() Size()(1) <> "420"), "the status log is not hidden")

            Click("Beenden")
            Assert.True(Connector.WaitFor(Function() Windows("selnotor Connector 4VX beenden").Length > 0), "Beenden does not ask")
            Dim sBox As String = Windows("selnotor Connector 4VX beenden")(0)
            Xdotool("windowfocus " & sBox)
            ' shift+Tab moves focus back one button and space presses it; the program must then
            ' exit.
            Xdotool("key --window " & sBox & " shift+Tab space")
            Assert.True(c.Program.WaitForExit(20000), "the connector does not end")
        End Using
    End Sub

    'MODULE 200 ends a running Online-Viewer and starts it anew; so does the button
    <Fact>
    Public Sub Module200_StartsTheOnlineViewer()
        Using c As Connector = New Connector(17420).Start()
            Dim oRunning As Process = c.Run(Path.Combine(Connector.ProgramFolder, "teamviewerqs.exe"), "")
            Assert.True(Connector.WaitFor(Function() c.Output.Contains("teamviewerqs.exe ran")))
            Assert.Equal("ok", c.Send("MODULE", "5|1|200"))
            Assert.True(oRunning.HasExited)
            ' Three split parts mean two "ran" lines: the test's own viewer and the one the
            ' connector starts after ending it.
            Assert.Equal(3, c.Output.Split(New String() {"teamviewerqs.exe ran"}, StringSplitOptions.None).Length)

            Click("Online-Viewer")
            ' Four parts: the button starts one more viewer.
            Assert.True(Connector.WaitFor(Function() c.Output.Split(New String() {"teamviewerqs.exe ran"}, StringSplitOptions.None).Length = 4), "the button does not start the Online-Viewer")
        End Using
    End Sub

    'A newer usInterfaces.dll in the data folder's updates_v7: on yes the update client starts
    'from the local ini folder with the start arguments, and the connector ends
    <Fact>
    Public Sub Update_StartsTheUpdateClient()
        Dim sData As String = Connector.NewFolder()
        Dim sUpdates As String = Path.Combine(sData, "updates_v7")
        Directory.CreateDirectory(sUpdates)
        File.WriteAllText(Path.Combine(sUpdates, "usInterfaces.dll"), "")
        ' A write time a day ahead makes this copy newer than the installed library.
        File.SetLastWriteTime(Path.Combine(sUpdates, "usInterfaces.dll"), Now.AddDays(1))
        File.Copy(Path.Combine(Connector.Root, "stubs", "explorer.exe"), Path.Combine(sUpdates, "update_client.exe"))
        ' DataPath in ustrich.ini is what cAllgemein.ReadSettings reads; the folder exists, so
        ' m_DataPath gets set.
        Using c As Connector = WithIni(New Connector(17421), "ustrich.ini", "[Path]" & vbCrLf & "DataPath=" & sData & vbCrLf).Start()
            Assert.True(Connector.WaitFor(Function() Windows("selnoTor Connector 4VX Update").Length > 0), "no question")
            Xdotool("key --window " & Windows("selnoTor Connector 4VX Update")(0) & " Return")
            ' The client must get the port and AUTOMATIC, joined by |.
            Assert.True(Connector.WaitFor(Function() c.Output.Contains("update_client.exe 17421|AUTOMATIC")), c.Output)
            ' The client must have been copied into the ini folder and run from there.
            Assert.True(File.Exists(Path.Combine(c.IniFolder, "update_client.exe")))
            Assert.True(c.Program.WaitForExit(20000), "the connector does not end")
        End Using
    End Sub

    Private Shared Function Windows(ByVal sTitle As String) As String()
        ' xdotool prints one window id per line; the pattern is anchored with ^ and $, and empty
        ' lines are dropped, so no match gives an empty array.
        Return Xdotool("search --name ""^" & sTitle & "$""").Split(New Char() {ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    'Under Mono each control is an X window named by its text; the top row of a button is the part
    'that the connector's short window always shows
    Private Shared Sub Click(ByVal sControl As String)
        ' Offsets 5 and 1 hit the top row of the first window named after the control.
        Xdotool("mousemove --window " & Windows(sControl)(0) & " 5 1 click 1")
    End Sub

    Private Shared Function Xdotool(ByVal sArguments As String) As String
        ' All output is read before WaitForExit, so a full pipe cannot stall xdotool.
        Dim p As Process = Process.Start(New ProcessStartInfo("xdotool", sArguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim sOutput As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return sOutput
    End Function
End Class
