' Creates Internet shortcut (.url) files by writing an INI-style [InternetShortcut] section with a
' URL key through the kernel32 profile-string API. AddUrlShortcut compares the caller's
' destination with folders that Target resolves through SHGetFolderPathW, builds the file path and
' hands it to a private instance. That instance's WriteString writes the entry and then flushes
' the cached file.
Imports System.Runtime.InteropServices

Public Class InternetShortcut
    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Same entry point declared with Integer parameters so zeros can be passed; with section, key
    ''' and value all zero, the call flushes the cached copy of the file to disk.
    ''' </summary>
    Private Declare Unicode Function FlushPrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As Integer, ByVal lpKeyName As Integer, ByVal lpString As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Unicode variant. VBByRefStr lets the API write the path into the caller's preallocated
    ''' string buffer.
    ''' </summary>
    Private Declare Unicode Function GetPath Lib "shell32.dll" Alias "SHGetFolderPathW" (ByVal hwndOwner As Integer, ByVal nFolder As Integer, ByVal hToken As Integer, ByVal dwFlags As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpszPath As String) As Integer
    ''' <summary>
    ''' Set only by the private constructor, so instances exist only inside AddUrlShortcut.
    ''' </summary>
    Private strFilename As String
    Private Const CSIDL_DESKTOP = 0
    Private Const CSIDL_STARTMENU = 11
    Private Const CSIDL_STARTUP = 7
    Private Const CSIDL_SENDTO = 9
    Private Const CSIDL_APPDATA = 26

    Public Enum PathTo
        Desktop = CSIDL_DESKTOP
        Start_Menu = CSIDL_STARTMENU
        Startup = CSIDL_STARTUP
        SendTo = CSIDL_SENDTO
        ''' <summary>
        ''' Resolves to the application data folder; AddUrlShortcut appends the Quick Launch subpath
        ''' itself.
        ''' </summary>
        Quick_Launch = CSIDL_APPDATA
    End Enum

    Private Sub New(ByVal Filename As String)
        strFilename = Filename
    End Sub

    Public ReadOnly Property FileName() As String
        Get
            FileName = strFilename
        End Get
    End Property

    ''' <summary>
    ''' Always returns an empty string; errors surface as exceptions from WriteString.
    ''' </summary>
    Public Shared Function AddUrlShortcut(ByVal ShortcutName As String, ByVal Url As String, ByVal DestinationShortcut As String, ByVal StartMenuSubFolder As String) As String
        If DestinationShortcut = InternetShortcut.Target(PathTo.Start_Menu) Then
            ' The subfolder is created only for a Start Menu destination; destinations matching no
            ' resolved folder keep StartMenuSubFolder, but no directory is created for it.
            My.Computer.FileSystem.CreateDirectory(InternetShortcut.Target(PathTo.Start_Menu) & "\" & StartMenuSubFolder)
        End If

        If DestinationShortcut = InternetShortcut.Target(PathTo.Desktop) Then
            StartMenuSubFolder = ""
        ElseIf DestinationShortcut = InternetShortcut.Target(PathTo.Quick_Launch) Then
            StartMenuSubFolder = ""
        ElseIf DestinationShortcut = InternetShortcut.Target(PathTo.SendTo) Then
            StartMenuSubFolder = ""
        ElseIf DestinationShortcut = InternetShortcut.Target(PathTo.Startup) Then
            StartMenuSubFolder = ""
        End If


        If DestinationShortcut = InternetShortcut.Target(PathTo.Quick_Launch) Then
            Dim shortcutFile As New InternetShortcut(DestinationShortcut & "\Microsoft\Internet Explorer\Quick Launch\" & StartMenuSubFolder & "\" & ShortcutName & ".url")
            shortcutFile.WriteString("InternetShortcut", "URL", Url)
        Else
            ' With an empty subfolder, destination "D:\Desk" and name "Home" give
            ' "D:\Desk\\Home.url".
            Dim shortcutFile As New InternetShortcut(DestinationShortcut & "\" & StartMenuSubFolder & "\" & ShortcutName & ".url")
            shortcutFile.WriteString("InternetShortcut", "URL", Url)
        End If


        Return ""

    End Function

    Public Shared Function Target(ByVal SpecialPath As PathTo) As String
        Dim result As Integer
        Dim path As String

        ' SHGetFolderPathW writes into this buffer, which must hold at least MAX_PATH characters.
        path = Space(MAX_PATH)
        result = GetPath(0, SpecialPath, 0, 0, path)

        ' Any nonzero HRESULT yields an empty string, which matches no destination in
        ' AddUrlShortcut.
        If result <> 0 Then
            Return ""
        Else
            ' InStr is 1-based: for "C:\A" followed by a null it returns 5, and Left keeps 4
            ' characters.
            result = InStr(path, vbNullChar)
            If (result > 0) Then
                Return Left(path, result - 1)
            Else
                Return path
            End If
        End If
    End Function

    Private Const MAX_PATH As Integer = 260
    Private Sub WriteString(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        ' A zero return means failure, and Win32Exception picks up the last Win32 error.
        If WritePrivateProfileString(Section, Key, Value, strFilename) = 0 Then Throw New ComponentModel.Win32Exception()
        Flush()
    End Sub

    Private Sub Flush()
        FlushPrivateProfileString(0, 0, 0, strFilename)
    End Sub


End Class
