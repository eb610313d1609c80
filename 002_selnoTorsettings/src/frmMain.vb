''' <summary>
''' Settings dialog for two values, a data folder and a connection timeout of at most two digits,
''' stored through cSettings in ustrich.ini under the application data path. On load the values are
''' read, copied into each textbox's Tag as a baseline, and the apply button is enabled only while
''' SettingsChanged sees a difference from that baseline. The data folder is checked for a
''' usystem.ini file whenever it is left or chosen with the folder dialog, and the outcome is
''' written to txtLog through Log. Applying writes the values, and if cSettings flags a write error,
''' applysettings.exe is run with the path and timeout and awaited. WndProc ends the whole process
''' on a session-end query or when the window text becomes cFunctions.sWindowsTextCharToCheck.
''' </summary>
Public Class frmMain

    '''' ''' ''''''''''''''
    ''''Deklarationen''''''
    '''' ''' ''''''''''''''
    'Textkonstanten
    Private Const sStatusSaveSettings As String = "Einstellungen wurden übernommen."

    'Variablen
    Private bOnLoad As Boolean = True
    ''' <summary>
    ''' Once set, WndProc passes every later message straight to the base class without inspecting
    ''' it.
    ''' </summary>
    Private bOnShutdown As Boolean = False

    Public Sub New()
        InitializeComponent()
        Me.Text = "selnoTor Connector 4VX-Einstellungen"
    End Sub

    '''' ''' ''''''''''''''''''
    ''''Windows-Funktionen''''''
    '''' ''' ''''''''''''''''''
    'Deklaration der WM_Konstanten
    Private Const WM_QUERYENDSESSION = &H11
    Private Const WM_SETTEXT = &HC
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        'Abfangen der Message WM_QUERYENDSESSION
        If bOnShutdown = False Then
            ' The base class handles the message first so Windows gets its reply, then the form
            ' closes and End stops the process at once.
            If m.Msg = WM_QUERYENDSESSION Then
                bOnShutdown = True
                'Ablaufen lassen der Message
                MyBase.WndProc(m)
                'Schliessen des Hauptfensters 
                Me.Close()
                Application.Exit()
                End
            ElseIf m.Msg = WM_SETTEXT Then 'Überwachung von SetText
                ' The base call applies the new text before the comparison, so Me.Text already
                ' holds the value just sent.
                MyBase.WndProc(m)
                If Me.Text = cFunctions.sWindowsTextCharToCheck Then
                    'Ablaufen lassen der Message
                    MyBase.WndProc(m)
                    'Schliessen des Hauptfensters 
                    Me.Close()
                    Application.Exit()
                    End
                End If
            Else
                MyBase.WndProc(m)
            End If
        Else
            MyBase.WndProc(m)
        End If
    End Sub


    '''' ''' ''''''''''''''''''
    ''''Subs/Funktionen'''''''
    '''' ''' ''''''''''''''''''
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Fokus auf Ab
        butAbbrechen.Select()

        'Variablen zurücksetzen
        Call ReadSettings(True)

        'Verbindungsdaten temp
        Call SetSettingsTemp()
        ' Cleared only after the Tags hold the baseline; until then SettingsChanged returns False,
        ' so TextChanged events raised while ReadSettings fills the boxes cannot enable the apply
        ' button.
        bOnLoad = False

        'Buttons freigeben
        butUebernehmen.Enabled = SettingsChanged()


    End Sub

    ''' <summary>
    ''' With bAll True the values are loaded from ustrich.ini if it exists, otherwise the textboxes
    ''' keep their contents; an empty data path skips the folder check.
    ''' </summary>
    Private Sub ReadSettings(ByVal bAll As Boolean)
        Dim sSettingsIniFile As String

        'Settings
        If bAll = True Then
            sSettingsIniFile = cSettings.GetAppDataPath() & "ustrich.ini"

            If System.IO.File.Exists(sSettingsIniFile) Then
                cSettings.sINI_File = sSettingsIniFile
                txtDatenpfad.Text = cSettings.GetIniItem("DataPath", "Path")
                txtTimeout.Text = cSettings.GetIniItem("ConTimeOut", "System")
            End If
        End If

        If txtDatenpfad.Text <> "" Then
            ' A folder counts as a data folder only if usystem.ini exists in it; if it does not,
            ' the apply button is disabled and the sub exits without consulting SettingsChanged.
            sSettingsIniFile = txtDatenpfad.Text & "\usystem.ini"

            If System.IO.File.Exists(sSettingsIniFile) Then
                txtLog.Text = ""
                Call Log("Datenpfad wird überprüft...OK")
            Else
                txtLog.Text = ""
                Call Log("Datenpfad-Problem. Der angegebene Datenpfad ist kein selnoTor-Datenordner.")
                butUebernehmen.Enabled = False
                Exit Sub
            End If
        End If

        'Buttons freigeben
        butUebernehmen.Enabled = SettingsChanged()
    End Sub

    ''' <summary>
    ''' bError is reset first so that after the writes it reflects only these three writes.
    ''' </summary>
    Private Function SaveSettings() As Boolean
        Me.Cursor = Cursors.WaitCursor
        Dim sSettingsIniFile As String

        '''''
        cSettings.bError = False
        sSettingsIniFile = cSettings.GetAppDataPath() & "ustrich.ini"
        cSettings.sINI_File = sSettingsIniFile

        'Global
        Call cSettings.WriteIniItem("DataPath", txtDatenpfad.Text, "Path")
        Call cSettings.WriteIniItem("ProgPath", Application.StartupPath, "Path")

        'Timeout
        Call cSettings.WriteIniItem("ConTimeOut", txtTimeout.Text, "System")

        ' When any write flagged an error, the result depends on whether the external tool could
        ' be run.
        If cSettings.bError = True Then
            If StartApplySettings(sSettingsIniFile) = True Then SaveSettings = True Else Call Log("Fehler beim Speichern der Einstellungen.") : SaveSettings = False
            Exit Function
        End If

        Me.Cursor = Cursors.Default
        SaveSettings = True
    End Function

    Private Function StartApplySettings(ByVal sINI_File As String) As Boolean
        Dim oProcess As Process
        Try
            'Neuen Proozess erzeugen
            oProcess = Process.Start(Application.StartupPath & "\applysettings.exe", txtDatenpfad.Text & "|" & txtTimeout.Text)
            ' Waiting means True is returned only after the tool has finished; its exit code is
            ' not examined.
            oProcess.WaitForExit()

        Catch
            ' Any exception while starting or waiting lands here, shows the ini path and returns
            ' False.
            MessageBox.Show("Fehler beim Speichern des Einstellungen. Sie benötigen Vollzugriff auf folgende Datei:" & vbCrLf & sINI_File, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            StartApplySettings = False
            Exit Function

        End Try
        StartApplySettings = True
    End Function

    ''' <summary>
    ''' The Tags hold the last loaded values and are the baseline SettingsChanged compares against.
    ''' </summary>
    Private Sub SetSettingsTemp()
        'Datenpfad
        txtDatenpfad.Tag = txtDatenpfad.Text

        'ConTimeOut
        txtTimeout.Tag = txtTimeout.Text
    End Sub

    Private Sub butAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butAbbrechen.Click
        Me.Close()
    End Sub

    Private Sub butUebernehmen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butUebernehmen.Click
        Me.Cursor = Cursors.WaitCursor

        Dim bReadIniChanged As Boolean = False

        bReadIniChanged = SettingsChanged()

        ' Nothing happens unless a value differs from the baseline.
        If bReadIniChanged = True Then
            EnableControls(False)

            'Buttons deaktvieren
            butAbbrechen.Enabled = False
            butUebernehmen.Enabled = False

            'Waitroutine
            Dim i As Integer
            ' Six rounds of DoEvents with 50 ms sleeps, about 300 ms, let the disabled controls
            ' repaint before the blocking save.
            For i = 0 To 5
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            Next

            If SaveSettings() = True Then
                Call Log(sStatusSaveSettings)
                ' The success message stays visible for two seconds before the form closes; on
                ' failure the inputs and buttons are enabled again.
                System.Threading.Thread.Sleep(2000)
                Me.Close()
            Else
                EnableControls(True)
                'Buttons freigeben
                butAbbrechen.Enabled = True
                butUebernehmen.Enabled = True
            End If

        End If

        Me.Cursor = Cursors.Default
    End Sub

    Private Function SettingsChanged() As Boolean
        'Einstellungen geändert?
        If bOnLoad = True Then
            Return False
        End If

        ' Tag is an Object, so this is a late-bound comparison with the current text.
        If txtDatenpfad.Tag <> txtDatenpfad.Text Then
            Return True
        End If

        'ConTimeOut
        If txtTimeout.Tag <> txtTimeout.Text Then
            Return True
        End If

        Return False
    End Function

    Private Sub EnableControls(ByVal bEnable As Boolean)
        txtDatenpfad.Enabled = bEnable
        txtTimeout.Enabled = bEnable
    End Sub

    Private Sub txtTimeout_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTimeout.KeyPress
        ' A digit is accepted only if the text left after replacing the selection has at most one
        ' character: "12" with nothing selected gives 2 - 0 = 2 and blocks, "12" with one
        ' character selected gives 1 and accepts.
        Select Case Asc(e.KeyChar)
            Case Asc("0") To Asc("9")
                ' Nur zweistellige Zahlen
                If (txtTimeout.Text.Length - txtTimeout.SelectionLength) > 1 Then
                    e.Handled = True
                End If
            ' Backspace falls through unhandled so it still works; every other key is suppressed.
            Case Asc(vbBack)
            Case Else
                'Alle anderen Eintaben ignorieren
                e.Handled = True
        End Select
    End Sub

    Private Sub txtDatenpfad_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatenpfad.Leave
        ' An empty path is not checked.
        If txtDatenpfad.Text = "" Then Exit Sub

        Me.Cursor = Cursors.WaitCursor

        txtLog.Text = ""
        Call Log("Datenpfad wird überprüft...")
        ' The one-second pause keeps the checking message visible before ReadSettings clears the
        ' log and writes the result.
        System.Threading.Thread.Sleep(1000)
        Call ReadSettings(False)

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTimeout.TextChanged, txtDatenpfad.TextChanged
        butUebernehmen.Enabled = SettingsChanged()
    End Sub

    Private Sub txt_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtTimeout.Validating, txtDatenpfad.Validating
        ' sender is an Object, so Text is reached by late binding; trimming here happens before
        ' SettingsChanged compares with the Tag.
        sender.Text = sender.Text.Trim
    End Sub

    Private Sub Log(ByVal sLog As String)
        'Eintrag + CrLf
        If txtLog.Text = "" Then
            txtLog.Text &= sLog
        Else
            txtLog.Text &= vbCrLf & sLog
        End If

        ' Moving the caret to the end and scrolling keeps the newest entry visible; Refresh paints
        ' at once because callers often block the UI thread right afterwards.
        txtLog.SelectionStart = txtLog.Text.Length
        txtLog.ScrollToCaret()
        txtLog.Refresh()
    End Sub

    Private Sub butDatenpfad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butDatenpfad.Click
        Dim sPath As String = ""
        ' The dialog starts at the current path; an empty result is treated as cancel and leaves
        ' everything unchanged.
        sPath = cIO.FolderDialog("selnoTor-Datenordner auswählen:", txtDatenpfad.Text)

        If sPath <> "" Then
            txtDatenpfad.Text = sPath
            Me.Refresh()

            Me.Cursor = Cursors.WaitCursor

            txtLog.Text = ""
            Call Log("Datenpfad wird überprüft...")
            System.Threading.Thread.Sleep(1000)
            Call ReadSettings(False)

            Me.Cursor = Cursors.Default
        End If
    End Sub

End Class
