''' <summary>
''' Resolves and opens files for the connector. Paths come from the common AppData folder, relative
''' paths are resolved against m_DataPath, and server paths are mapped to local ones through the
''' pairs in sFilePathsToReplace; both fields are shared and must be set before GetAbsolutePath or
''' GetWindowsFile can use them. OpenFile resolves a path through GetWindowsFile and hands the
''' result to explorer.exe. OpenSaveFile copies a protected file into TempDocuments, opens the copy,
''' and then polls it, pushing saves back to the server while the server file is unchanged. Messages
''' go through ShowMessage on their own threads, so neither the polling loop nor other callers wait
''' for the user.
''' </summary>
Public Class cIO
    'Server>lokal-Paarungen aus FOLDERINFO: (i, 0) Serverpfad, (i, 1) lokaler Pfad
    Public Shared sFilePathsToReplace(,) As String

    'Datenpfad für relative Pfade (setzt cAllgemein.ReadSettings im Connector)
    Public Shared m_DataPath As String = ""

    'Temp-Ordner des Programms im gemeinsamen AppData-Ordner, jeweils mit "\" am Ende
    Public Class GetPath
        Public Shared Function Temp() As String
            Return SubFolder(cSettings.GetAppDataPath(), "Temp\")
        End Function
        Public Shared Function TempDocuments() As String
            Return SubFolder(Temp(), "Documents\")
        End Function
        Public Shared Function TempTemplates() As String
            Return SubFolder(Temp(), "Templates\")
        End Function
        Public Shared Function TempReadonly() As String
            Return SubFolder(Temp(), "Readonly\")
        End Function
        'Unterordner, "" wenn der Ordner fehlt
        Private Shared Function SubFolder(ByVal sFolder As String, ByVal sName As String) As String
            ' An empty parent gives "" rather than a bare relative name such as "Temp\". Because
            ' Temp() then gives "", TempDocuments, TempTemplates and TempReadonly all give "" as
            ' well.
            If sFolder = "" Then Return ""
            Return sFolder & sName
        End Function
    End Class

    Public Shared Function PreparePath(ByVal sPath As String) As String
        ' Trims any number of trailing backslashes and adds exactly one, so "C:\Data\\" and
        ' "C:\Data" both give "C:\Data\". An empty path gives "\".
        Return sPath.TrimEnd("\"c) & "\"
    End Function

    'Ordner der lokalen INI-Dateien (AppData, sonst Programmordner)
    Public Shared Function LocalINIPath(ByVal sAppPath As String) As String
        Dim sAppDataPath As String = cSettings.GetAppDataPath()
        ' Without an AppData folder the program folder is used, normalised to one trailing
        ' backslash; the AppData path is returned exactly as cSettings gives it.
        If sAppDataPath = "" Then Return PreparePath(sAppPath)
        Return sAppDataPath
    End Function

    Public Shared Function GetAbsolutePath(ByVal sPath As String) As String
        ' Empty and rooted paths pass through unchanged; only relative ones get m_DataPath in
        ' front. For example, "docs\a.txt" with m_DataPath "D:\Data" gives "D:\Data\docs\a.txt".
        If sPath = "" OrElse System.IO.Path.IsPathRooted(sPath) Then Return sPath
        Return PreparePath(m_DataPath) & sPath
    End Function

    Public Shared Function GetFileNameFromPath(ByVal sPath As String) As String
        ' LastIndexOfAny gives -1 when there is no separator, so +1 starts at 0 and the whole
        ' string is returned; a path ending in a separator gives "".
        Return sPath.Substring(sPath.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
    End Function

    ''' <summary>
    ''' Die Datei, wenn vorhanden, sonst die erste vorhandene Ersetzung aus sFilePathsToReplace, sonst "".
    ''' </summary>
    Public Shared Function GetWindowsFile(ByVal sFile As String) As String
        ' Slashes become backslashes before both the existence check and the replacement, so the
        ' pairs are matched against backslash paths.
        sFile = sFile.Replace("/", "\")
        If System.IO.File.Exists(sFile) Then Return sFile

        If Not sFilePathsToReplace Is Nothing Then
            Dim sChangedFile As String
            For i As Integer = 0 To sFilePathsToReplace.GetLength(0) - 1
                If sFilePathsToReplace(i, 0) <> "" Then
                    ' Replaces only the first occurrence (Count 1), ignoring case
                    ' (CompareMethod.Text), wherever it stands in the path. For example, server
                    ' "\\SRV\Docs" and local "D:\Docs" turn "\\srv\docs\a.txt" into
                    ' "D:\Docs\a.txt". The first pair whose result exists wins, so row order
                    ' matters.
                    sChangedFile = Replace(sFile, sFilePathsToReplace(i, 0), sFilePathsToReplace(i, 1), 1, 1, CompareMethod.Text)
                    If System.IO.File.Exists(sChangedFile) Then Return sChangedFile
                End If
            Next i
        End If

        Return ""
    End Function

    'Öffnet die Datei mit ihrem Programm über explorer.exe
    Public Shared Function OpenFile(ByVal sFile As String) As Boolean
        Dim sWindowsFile As String = GetWindowsFile(sFile)
        If sWindowsFile = "" Then Return False

        Try
            ' The path is quoted so that spaces survive. True only means that explorer.exe was
            ' started, not that the file was opened.
            Return Not Process.Start("explorer.exe", """" & sWindowsFile & """") Is Nothing
        Catch
            Return False
        End Try
    End Function

    Public Shared Sub OpenModule(ByVal sModule As String, ByVal sArgs As String)
        Try
            Process.Start(sModule, sArgs)
        Catch ex As Exception
            ' Start failures are shown asynchronously, together with the module path; the caller
            ' gets no result either way.
            ShowMessage(ex.Message & vbNewLine & sModule, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Öffnet ein geschütztes Server-Dokument über eine lokale Kopie in TempDocuments().
    ''' Gespeicherte Änderungen der Kopie gehen auf den Server, solange die Serverdatei seit dem Öffnen
    ''' unverändert ist. Die Arrays halten je geöffneter Datei Serverpfad, Schreibzeit und Stufe.
    ''' </summary>
    Public Shared Sub OpenSaveFile(ByVal sFile As String, ByVal iSecurityLevel As Integer, ByRef sOpenedFiles() As String, ByRef dLastWriteTimeServer() As Date, ByRef iSecurityLevelServer() As Integer)
        Dim sLocalFolder As String = GetPath.TempDocuments()
        ' The local copy keeps only the server file's name, in one shared folder; copying with
        ' overwrite True replaces any earlier copy of that name.
        Dim sLocalFile As String = sLocalFolder & GetFileNameFromPath(sFile)
        Dim i As Integer

        Try
            System.IO.Directory.CreateDirectory(sLocalFolder)
            System.IO.File.Copy(sFile, sLocalFile, True)

            ' Each call appends one slot to the three parallel ByRef arrays, so the caller's
            ' arrays grow, and i stays this file's index for the watch loop. For example, with two
            ' files already open, i is 2 and the arrays reach length 3.
            If sOpenedFiles Is Nothing Then i = 0 Else i = sOpenedFiles.Length
            ReDim Preserve sOpenedFiles(i)
            ReDim Preserve dLastWriteTimeServer(i)
            ReDim Preserve iSecurityLevelServer(i)
            sOpenedFiles(i) = sFile
            ' The server's write time right after copying is the baseline; a later difference
            ' means the server file was saved by someone else.
            dLastWriteTimeServer(i) = System.IO.File.GetLastWriteTime(sFile)
            iSecurityLevelServer(i) = iSecurityLevel
        Catch ex As Exception
            ShowMessage(ex.Message, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        Dim dLastWriteTimeLocal As Date = System.IO.File.GetLastWriteTime(sLocalFile)
        Dim dWriteTime As Date
        ' If the copy cannot be opened, no watching starts.
        If OpenFile(sLocalFile) = False Then Exit Sub

        'Lokale Kopie überwachen, solange sie besteht
        While System.IO.File.Exists(sLocalFile)
            Threading.Thread.Sleep(1000)
            Try
                dWriteTime = System.IO.File.GetLastWriteTime(sLocalFile)
                ' A save is detected as a change in the local copy's write time compared with the
                ' previous check.
                If dWriteTime <> dLastWriteTimeLocal Then
                    dLastWriteTimeLocal = dWriteTime

                    ' Conflict check: if the server time differs from the one recorded at opening
                    ' or at the last push, the local changes are not copied and watching stops;
                    ' the local copy stays.
                    If System.IO.File.GetLastWriteTime(sFile) <> dLastWriteTimeServer(i) Then
                        ShowMessage("Die Datei wurde inzwischen auf dem Server geändert und wird nicht überschrieben:" & vbNewLine & sFile & vbNewLine & vbNewLine & "Ihre Änderungen liegen in:" & vbNewLine & sLocalFile, "Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit While
                    End If

                    System.IO.File.Copy(sLocalFile, sFile, True)
                    ' The new server time becomes the baseline, so the connector's own push is not
                    ' taken for a foreign change at the next save.
                    dLastWriteTimeServer(i) = System.IO.File.GetLastWriteTime(sFile)
                End If
            Catch
                'Datei noch gesperrt: nächster Versuch
            End Try
        End While
    End Sub

    'Meldung aus einem beliebigen Thread, ohne den Aufrufer aufzuhalten
    Public Shared Sub ShowMessage(ByVal sText As String, ByVal sCaption As String, ByVal mbButtons As MessageBoxButtons, ByVal mbIcon As MessageBoxIcon)
        ' Message boxes need an STA thread. MessageBox.Show blocks only this new thread, so the
        ' caller continues, and each call gets its own box.
        Dim thMessage As New Threading.Thread(Sub() MessageBox.Show(sText, sCaption, mbButtons, mbIcon))
        thMessage.SetApartmentState(Threading.ApartmentState.STA)
        thMessage.Start()
    End Sub

    'Zeigt ein Fenster dieses Programms (1: normal)
    Public Shared Sub ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer)
        ' Control.FromHandle finds only windows of this process; any other handle gives Nothing
        ' and is ignored.
        Dim frm As Form = TryCast(Control.FromHandle(hWnd), Form)
        If frm Is Nothing Then Exit Sub

        ' Only 1 restores a minimised or maximised window; any other value shows the form in its
        ' current state.
        If nCmdShow = 1 Then frm.WindowState = FormWindowState.Normal
        frm.Show()
    End Sub

    Public Shared Function FolderDialog(ByVal sDescription As String, ByVal sStartPath As String) As String
        Using dlg As New FolderBrowserDialog
            dlg.Description = sDescription
            dlg.SelectedPath = sStartPath
            If dlg.ShowDialog() = DialogResult.OK Then Return dlg.SelectedPath
        End Using
        ' A cancelled dialog gives "".
        Return ""
    End Function
End Class
