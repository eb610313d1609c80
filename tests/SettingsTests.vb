Imports System.Reflection
Imports System.Windows.Forms
Imports selnoTor.settings

' The settings dialog's jobs, its form driven in this process under Xvfb, and
' the rules of the connector's own settings and texts.
Public Class SettingsTests
    Private ReadOnly sIniFolder As String
    Private ReadOnly sIniFile As String
    Private ReadOnly sDataFolder As String = Connector.NewFolder()

    Public Sub New()
        Dim sAppData As String = Connector.NewFolder()
        ' Only the process environment is changed here, and the ini below is built under this
        ' folder, so the form's assertions about the data path and timeout depend on the form
        ' reading this ini. xUnit builds a new instance for each test, so each test gets its own
        ' ini and data folder.
        Environment.SetEnvironmentVariable("ALLUSERSPROFILE", sAppData)
        sIniFolder = Path.Combine(sAppData, "selnoTor software GmbH", "TAPI")
        Directory.CreateDirectory(sIniFolder)
        sIniFile = Path.Combine(sIniFolder, "ustrich.ini")
        ' An empty usystem.ini is enough to make a folder count as a data folder.
        ' DataPath_IsChecked shows that a folder without one is rejected.
        File.WriteAllText(Path.Combine(sDataFolder, "usystem.ini"), "")
        ' ConTimeOut=5 is the value Start_ShowsTheSettings expects, and the value the cancel path
        ' must leave untouched.
        File.WriteAllText(sIniFile, "[Path]" & vbCrLf & "DataPath=" & sDataFolder & vbCrLf & "[System]" & vbCrLf & "ConTimeOut=5" & vbCrLf)
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal frm As Form, ByVal sName As String) As T
        ' The search is recursive through nested containers. A missing name fails at index 0, and
        ' a control of another type fails the cast, so a renamed control breaks the test loudly.
        Return CType(frm.Controls.Find(sName, True)(0), T)
    End Function

    Private Shared Sub Raise(ByVal frm As Form, ByVal sHandler As String, ByVal e As EventArgs)
        ' Handlers are private instance methods taking (sender, e), so they are invoked by name
        ' with a Nothing sender. A misspelt name makes GetMethod return Nothing, and the Invoke
        ' then throws.
        GetType(frmMain).GetMethod(sHandler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, New Object() {Nothing, e})
    End Sub

    Private Shared Function Shown() As frmMain
        Dim frm As New frmMain
        ' Show raises Load, so the form's startup reading and path check run before any assertion.
        frm.Show()
        Return frm
    End Function

    'The data path and the timeout from ustrich.ini, checked; nothing changed yet
    <Fact>
    Public Sub Start_ShowsTheSettings()
        Using frm As frmMain = Shown()
            Assert.Equal(sDataFolder, Find(Of TextBox)(frm, "txtDatenpfad").Text)
            Assert.Equal("5", Find(Of TextBox)(frm, "txtTimeout").Text)
            ' The log proves the path check already ran at startup, without any user action.
            Assert.Equal("Datenpfad wird überprüft...OK", Find(Of TextBox)(frm, "txtLog").Text)
            Assert.False(Find(Of Button)(frm, "butUebernehmen").Enabled)
        End Using
    End Sub

    'Leaving the field checks for usystem.ini; a wrong folder keeps Apply disabled
    <Fact>
    Public Sub DataPath_IsChecked()
        Using frm As frmMain = Shown()
            Dim txtDatenpfad As TextBox = Find(Of TextBox)(frm, "txtDatenpfad")
            ' The folder from NewFolder has no usystem.ini, which is the failing case.
            txtDatenpfad.Text = Connector.NewFolder()
            ' Focus never moves in a headless test, so the Leave handler is called directly.
            Raise(frm, "txtDatenpfad_Leave", EventArgs.Empty)
            Assert.EndsWith("Datenpfad-Problem. Der angegebene Datenpfad ist kein selnoTor-Datenordner.", Find(Of TextBox)(frm, "txtLog").Text)
            Assert.False(Find(Of Button)(frm, "butUebernehmen").Enabled)

            Dim sOther As String = Connector.NewFolder()
            File.WriteAllText(Path.Combine(sOther, "usystem.ini"), "")
            txtDatenpfad.Text = sOther
            Raise(frm, "txtDatenpfad_Leave", EventArgs.Empty)
            Assert.EndsWith("OK", Find(Of TextBox)(frm, "txtLog").Text)
            Assert.True(Find(Of Button)(frm, "butUebernehmen").Enabled)
        End Using
    End Sub

    'The timeout takes digits only, two at most
    <Fact>
    Public Sub Timeout_TakesTwoDigits()
        Using frm As frmMain = Shown()
            ' The text is set first because the handler judges the key against the current
            ' contents. True means the key was accepted, since Handled stayed False.
            Dim Typed As Func(Of String, Char, Boolean) = Function(sText, cKey)
                                                              Find(Of TextBox)(frm, "txtTimeout").Text = sText
                                                              Dim e As New KeyPressEventArgs(cKey)
                                                              Raise(frm, "txtTimeout_KeyPress", e)
                                                              Return Not e.Handled
                                                          End Function
            Assert.True(Typed("1", "2"c))
            ' With "12" already present, a third digit is refused.
            Assert.False(Typed("12", "3"c))
            Assert.False(Typed("1", "a"c))
            ' Backspace is let through even when the field holds two digits, so the user can still
            ' delete.
            Assert.True(Typed("12", ChrW(8)))
        End Using
    End Sub

    'Apply writes the changed values and closes; Abbrechen closes without saving
    <Fact>
    Public Sub Apply_WritesTheSettings()
        Using frm As frmMain = Shown()
            Find(Of TextBox)(frm, "txtTimeout").Text = "7"
            ' Abbrechen must hide the form without writing anything, which is why the ini still
            ' holds 5.
            Find(Of Button)(frm, "butAbbrechen").PerformClick()
            Assert.False(frm.Visible)
            Assert.Contains("ConTimeOut=5", File.ReadAllText(sIniFile))
        End Using
        Using frm As frmMain = Shown()
            Dim txtLog As TextBox = Find(Of TextBox)(frm, "txtLog")
            Find(Of TextBox)(frm, "txtTimeout").Text = "7"
            Find(Of Button)(frm, "butUebernehmen").PerformClick()
            Assert.EndsWith("Einstellungen wurden übernommen.", txtLog.Text)
            Assert.False(frm.Visible)
        End Using
        ' The ini is read after the form is disposed. ProgPath was not in the starting ini, so its
        ' presence shows Apply writes it.
        Dim sIni As String = File.ReadAllText(sIniFile)
        Assert.Contains("ConTimeOut=7", sIni)
        Assert.Contains("DataPath=" & sDataFolder, sIni)
        Assert.Contains("ProgPath=" & Application.StartupPath, sIni)
    End Sub

    'The connector shows the data-folder link only while the folder of ustrich.ini can be reached
    <Fact>
    Public Sub ConnectorDataPath_OnlyWhenReachable()
        selnoTor.connector4vx.cAllgemein.ReadSettings(True)
        Assert.Equal(sDataFolder, selnoTor.connector4vx.cAllgemein.m_DataPath)
        ' Deleting the data folder leaves ustrich.ini pointing nowhere, and the next read clears
        ' m_DataPath.
        Directory.Delete(sDataFolder, True)
        selnoTor.connector4vx.cAllgemein.ReadSettings(False)
        Assert.Equal("", selnoTor.connector4vx.cAllgemein.m_DataPath)
    End Sub

    'The texts of the update questions come from language.xml; unknown ids and 0 give "";
    '"%r " becomes a line break, %1 and %2 take the parameters, another language falls back to S001
    <Fact>
    Public Sub Language_FindsTextsAndFillsMarkers()
        Assert.Equal("Soll die Aktualisierung jetzt installiert werden?", selnoTor.connector4vx.cLanguage.GetLngString(2530))
        ' Both an id with no text and 0 give an empty string rather than throwing.
        Assert.Equal("", selnoTor.connector4vx.cLanguage.GetLngString(1))
        Assert.Equal("", selnoTor.connector4vx.cLanguage.GetLngString(0))

        Dim tCaptions As New Data.DataTable("Captions")
        tCaptions.Columns.Add("ID", GetType(Integer))
        tCaptions.Columns.Add("S001")
        tCaptions.Columns.Add("S002")
        tCaptions.Rows.Add(1, "a%r b %1 %2", DBNull.Value)
        tCaptions.Rows.Add(2, "x", "y")
        ' The private shared view is swapped for this table. The Finally block restores it,
        ' because it is static state seen by every other test.
        Dim fView As FieldInfo = GetType(selnoTor.connector4vx.cLanguage).GetField("dv", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim oShipped As Object = fView.GetValue(Nothing)
        fView.SetValue(Nothing, New Data.DataView(tCaptions) With {.Sort = "ID"})
        Try
            ' With "a%r b %1 %2", "%r " including its space becomes vbCr, and %1 and %2 take P and
            ' Q, giving "a" & vbCr & "b P Q".
            Assert.Equal("a" & vbCr & "b P Q", selnoTor.connector4vx.cLanguage.GetLngString(1, New String() {"P", "Q"}))
            selnoTor.connector4vx.cAllgemein.LanguageID = 2
            ' Language 2 has DBNull for id 1, so the S001 text is used. Without parameters its
            ' markers stay as they are.
            Assert.Equal("a" & vbCr & "b %1 %2", selnoTor.connector4vx.cLanguage.GetLngString(1))
            Assert.Equal("y", selnoTor.connector4vx.cLanguage.GetLngString(2))
        Finally
            ' LanguageID is shared state, so it is put back to 0 even when an assertion fails.
            selnoTor.connector4vx.cAllgemein.LanguageID = 0
            fView.SetValue(Nothing, oShipped)
        End Try
    End Sub
End Class
