' Resolves Windows special folders through SHGetFolderPath and reads and writes INI entries
' through the kernel32 private-profile functions. GetAppDataPath asks GetSpecialFolder for the
' common application data folder and appends a vendor folder and a TAPI subfolder. If that folder
' is missing, it creates it with an access list for Users, Administrators and LocalSystem.
' GetIniItem and WriteIniItem both work on the shared sINI_File path, which must be set before
' either is called. WriteIniItem records write failures in the shared bError flag.
Imports System.Security.AccessControl
Imports System.Runtime.InteropServices
Imports System.Security.Principal

Public Class cSettings
#Region "Aufzählung der verfügbaren Ordner"
    ''' <summary>
    ''' Folder identifiers passed to SHGetFolderPath; they sit in the low byte, below the flag bits
    ''' that GetSpecialFolder ORs in (mask &amp;HFF00).
    ''' </summary>
    Enum CSIDLS
        CSIDL_DESKTOP = 0
        CSIDL_INTERNET = 1
        CSIDL_PROGRAMS = 2
        CSIDL_CONTROLS = 3
        CSIDL_PRINTERS = 4
        CSIDL_PERSONAL = 5
        CSIDL_FAVORITES = 6
        CSIDL_STARTUP = 7
        CSIDL_RECENT = 8
        CSIDL_SENDTO = 9
        CSIDL_BITBUCKET = 10
        CSIDL_STARTMENU = 11
        CSIDL_MYMUSIC = 13
        CSIDL_MYVIDEO = 14
        CSIDL_DESKTOPDIRECTORY = 16
        CSIDL_DRIVES = 17
        CSIDL_NETWORK = 18
        CSIDL_NETHOOD = 19
        CSIDL_FONTS = 20
        CSIDL_TEMPLATES = 21
        CSIDL_COMMON_STARTMENU = 22
        CSIDL_COMMON_PROGRAMS = 23
        CSIDL_COMMON_STARTUP = 24
        CSIDL_COMMON_DESKTOPDIRECTORY = 25
        CSIDL_APPDATA = 26
        CSIDL_PRINTHOOD = 27
        CSIDL_LOCAL_APPDATA = 28
        CSIDL_COMMON_FAVORITES = 31
        CSIDL_INTERNET_CACHE = 32
        CSIDL_COOKIES = 33
        CSIDL_HISTORY = 34
        CSIDL_COMMON_APPDATA = 35
        CSIDL_WINDOWS = 36
        CSIDL_SYSTEM = 37
        CSIDL_PROGRAM_FILES = 38
        CSIDL_MYPICTURES = 39
        CSIDL_PROFILE = 40
        CSIDL_SYSTEMX86 = 41
        CSIDL_PROGRAM_FILES_COMMON = 43
        CSIDL_COMMON_TEMPLATES = 45
        CSIDL_COMMON_DOCUMENTS = 46
        CSIDL_COMMON_ADMINTOOLS = 47
        CSIDL_ADMINTOOLS = 48
    End Enum
#End Region
#Region "API Functions"
#Region "SHGetFolderPath"
    ''' <summary>
    ''' The ANSI entry point fills strPath, so the caller must pass a string already sized to
    ''' MAX_PATH.
    ''' </summary>
    Private Declare Function SHGetFolderPath Lib "shfolder" Alias "SHGetFolderPathA" (ByVal hWndOwner As Integer, ByVal Folder As Integer, ByVal hToken As Integer, ByVal Flags As Integer, ByVal strPath As String) As Long

    ''' <summary>
    ''' Flag bits combined with a CSIDLS value: CREATE makes the shell create the folder,
    ''' DONT_VERIFY skips the existence check.
    ''' </summary>
    Private Const CSIDL_FLAG_DONT_VERIFY As Integer = &H4000
    Private Const CSIDL_FLAG_CREATE As Integer = &H8000
    Private Const CSIDL_FLAG_MASK As Integer = &HFF00

    Private Const SHGFP_TYPE_CURRENT As Integer = &H0
    Private Const SHGFP_TYPE_DEFAULT As Integer = &H1

    Private Const MAX_PATH As Integer = 260

    Private Const S_OK As Integer = &H0
    Private Const S_FALSE As Integer = &H1
    Private Const E_INVALIDARG As Integer = &H80070057
#End Region
#End Region
    Public Shared sConnector_Port As String
    Public Shared sDialer_Port As String
#Region "INI File"
    Public Shared sINI_File As String
    ''' <summary>
    ''' Set to True by WriteIniItem when a write fails and never reset in this class, so it stays
    ''' set across later writes.
    ''' </summary>
    Public Shared bError As Boolean

#Region "INI Funktionen"
    Private Declare Auto Function WritePrivateProfileString Lib "kernel32" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Auto Function GetPrivateProfileString Lib "kernel32" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
#End Region

#End Region
    ''' <summary>
    ''' Gibt den Pfad für den AppData-Ordnerzurück. Ist dieser noch nicht vorhanden so wird dieser Ordner angelegt.
    ''' </summary>
    ''' <returns>Pfad</returns>
    ''' <remarks></remarks>
    Public Shared Function GetAppDataPath() As String
        Dim sPath As String = ""
        Dim sAppPath As String = Application.StartupPath.ToLower
        'Ohne Backslack am Ende
        While sAppPath.EndsWith("\")
            sAppPath = sAppPath.Remove(sAppPath.Length - 1, 1)
        End While

        Dim sAppDataFolderName As String = "TAPI"
        Try
            ' Create and Verify are both True, so the shell creates the folder if needed and
            ' checks that it exists. Any exception or empty result makes this method return "".
            sPath = cSettings.GetSpecialFolder(cSettings.CSIDLS.CSIDL_COMMON_APPDATA, True, True)
        Catch ex As Exception
            sPath = ""
        End Try

        If sPath = "" Then
            Return ""
        End If

        'Firmenordner anlegen
        sPath &= "\selnoTor software GmbH\"

        'Appdata Ordner anlegen wenn noch nicht verfügbar
        sPath &= sAppDataFolderName & "\"

        ' The access list is applied only when the folder is created; an existing folder is
        ' returned unchanged with its current permissions. The returned path always ends with a
        ' backslash.
        If Not IO.Directory.Exists(sPath) Then
            Try
                Dim ds As New DirectorySecurity()
                Dim sid As SecurityIdentifier = New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, Nothing)

                ' Members of the local Users group get read, write, append, delete and attribute
                ' rights, but not ChangePermissions or TakeOwnership. This lets processes run by
                ' non-admin users write shared data. ContainerInherit with ObjectInherit passes
                ' the rule to files and subfolders created inside.
                Dim fsar As New FileSystemAccessRule(sid, FileSystemRights.ReadData Or FileSystemRights.WriteData Or FileSystemRights.AppendData Or FileSystemRights.ReadExtendedAttributes Or FileSystemRights.WriteExtendedAttributes Or FileSystemRights.ExecuteFile Or FileSystemRights.ReadAttributes Or FileSystemRights.WriteAttributes Or FileSystemRights.Delete Or FileSystemRights.ReadPermissions Or FileSystemRights.Synchronize, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow)
                ds.AddAccessRule(fsar)
                sid = New SecurityIdentifier(WellKnownSidType.BuiltinAdministratorsSid, Nothing)
                fsar = New FileSystemAccessRule(sid, FileSystemRights.ReadData Or FileSystemRights.WriteData Or FileSystemRights.AppendData Or FileSystemRights.ReadExtendedAttributes Or FileSystemRights.WriteExtendedAttributes Or FileSystemRights.ExecuteFile Or FileSystemRights.ReadAttributes Or FileSystemRights.WriteAttributes Or FileSystemRights.Delete Or FileSystemRights.ReadPermissions Or FileSystemRights.Synchronize, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow)
                ds.AddAccessRule(fsar)
                sid = New SecurityIdentifier(WellKnownSidType.LocalSystemSid, Nothing)
                fsar = New FileSystemAccessRule(sid, FileSystemRights.ReadData Or FileSystemRights.WriteData Or FileSystemRights.AppendData Or FileSystemRights.ReadExtendedAttributes Or FileSystemRights.WriteExtendedAttributes Or FileSystemRights.ExecuteFile Or FileSystemRights.ReadAttributes Or FileSystemRights.WriteAttributes Or FileSystemRights.Delete Or FileSystemRights.ReadPermissions Or FileSystemRights.Synchronize, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow)
                ds.AddAccessRule(fsar)

                ' Creates the folder with the prepared access list in one call, along with the
                ' vendor parent folder if it does not exist yet.
                IO.Directory.CreateDirectory(sPath, ds)
                Return sPath
            Catch ex As Exception
                ' A failure is shown to the user and reported to the caller as an empty path.
                Windows.Forms.MessageBox.Show(ex.Message)
                Return ""
            End Try
        Else
            Return sPath
        End If
    End Function
    ''' <summary>
    ''' Example: CSIDL_COMMON_APPDATA (35, &amp;H23) with Create=True and Verify=False gives
    ''' &amp;H23 Or &amp;H8000 Or &amp;H4000 = &amp;HC023.
    ''' </summary>
    Public Shared Function GetSpecialFolder(ByVal CSIDL As CSIDLS, Optional ByVal Create As Boolean = False, Optional ByVal Verify As Boolean = False) As String
        Dim lRet As Long
        Dim lFolder As Integer
        ' Preallocated buffer that the API overwrites with a null-terminated path.
        Dim sPath As String = Space(MAX_PATH)

        lFolder = CSIDL
        If Create Then
            lFolder = lFolder Or CSIDL_FLAG_CREATE
        End If
        If Not Verify Then
            lFolder = lFolder Or CSIDL_FLAG_DONT_VERIFY
        End If

        lRet = SHGetFolderPath(0, lFolder, 0, SHGFP_TYPE_CURRENT, sPath)
        sPath = sPath.Trim()
        ' Keeps only the text before the terminating null written by the API; spaces after it are
        ' dropped with it.
        Return Microsoft.VisualBasic.Left(sPath, InStr(1, sPath, Chr(0)) - 1)
    End Function
    ''' <summary>
    ''' Returns the value of sKey in sSection (default "Server") of sINI_File. The API returns the
    ''' number of characters copied, so "Port=5000" gives 4 and "5000". A missing key gets the
    ''' default "" and a count of 0, which yields an empty string. Values longer than 255 characters
    ''' are cut off by the 256-character buffer.
    ''' </summary>
    Public Shared Function GetIniItem(ByVal sKey As String, Optional ByVal sSection As String = "Server") As String
        Dim sData As String = Space(256)

        Dim result As Integer

        result = GetPrivateProfileString(sSection, sKey, "", sData, 256, sINI_File)
        sData = sData.Substring(0, result)
        Return sData.Trim()
    End Function
    ''' <summary>
    ''' WritePrivateProfileString returns nonzero on success and zero on failure; a zero result sets
    ''' bError. Since the buffer holds only spaces, the trimmed string returned is empty.
    ''' </summary>
    Public Shared Function WriteIniItem(ByVal sKey As String, ByVal sValue As String, Optional ByVal sSection As String = "Server") As String
        Dim sData As String = Space(256)
        Dim lData As Integer

        lData = WritePrivateProfileString(sSection, sKey, sValue, sINI_File)
        sData = sData.Substring(0, lData)
        sData = sData.Trim

        If lData = 0 Then
            bError = True
        End If

        Return sData
    End Function
End Class
