''' <summary>
''' Checks InternetShortcut against a throwaway profile: each test instance points HOME at a fresh
''' random temp path, then asserts the folders Target returns and the exact text AddUrlShortcut
''' writes. xUnit builds a new instance per test, so each test starts from its own HOME.
''' </summary>
Public Class InternetShortcutTests
    Private ReadOnly Home As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())

    ''' <summary>
    ''' Expected .url text uses CRLF line endings, including after the URL line.
    ''' </summary>
    Private Const Shortcut = "[InternetShortcut]" & vbCrLf & "URL=http://example.com/" & vbCrLf

    Public Sub New()
        ' Every expected path below is Home plus a forward-slash suffix, so folders must be
        ' resolved from HOME.
        Environment.SetEnvironmentVariable("HOME", Home)
    End Sub

    <Fact>
    Public Sub TargetGivesTheProfileFolders()
        Assert.Equal(Home & "/Desktop", InternetShortcut.Target(InternetShortcut.PathTo.Desktop))
        Assert.Equal(Home & "/AppData/Roaming", InternetShortcut.Target(InternetShortcut.PathTo.Quick_Launch))
        Assert.Equal(Home & "/AppData/Roaming/Microsoft/Windows/Start Menu", InternetShortcut.Target(InternetShortcut.PathTo.Start_Menu))
        Assert.Equal(Home & "/AppData/Roaming/Microsoft/Windows/Start Menu/Programs/Startup", InternetShortcut.Target(InternetShortcut.PathTo.Startup))
        Assert.Equal(Home & "/AppData/Roaming/Microsoft/Windows/SendTo", InternetShortcut.Target(InternetShortcut.PathTo.SendTo))
        ' Target is expected to create the Startup folder, not just name it.
        Assert.True(IO.Directory.Exists(Home & "/AppData/Roaming/Microsoft/Windows/Start Menu/Programs/Startup"))
    End Sub

    <Fact>
    Public Sub TargetGivesNothingForAnUndefinedFolder()
        ' 99 is not a PathTo member, so Target should return an empty string.
        Assert.Equal("", InternetShortcut.Target(CType(99, InternetShortcut.PathTo)))
    End Sub

    <Fact>
    Public Sub AddUrlShortcutWritesTheUrlFile()
        InternetShortcut.AddUrlShortcut("News", "http://example.com/", InternetShortcut.Target(InternetShortcut.PathTo.Desktop), "")
        Assert.Equal(Shortcut, IO.File.ReadAllText(Home & "/Desktop/News.url"))
    End Sub

    <Fact>
    Public Sub AddUrlShortcutPlacesTheFileByDestination()
        Dim QuickLaunch = Home & "/AppData/Roaming/Microsoft/Internet Explorer/Quick Launch"
        ' Quick_Launch's target is AppData/Roaming, yet its file is expected in this folder.
        IO.Directory.CreateDirectory(QuickLaunch)
        For Each Destination In {InternetShortcut.PathTo.Desktop, InternetShortcut.PathTo.Start_Menu, InternetShortcut.PathTo.Quick_Launch}
            InternetShortcut.AddUrlShortcut("News", "http://example.com/", InternetShortcut.Target(Destination), "Sub")
        Next
        ' The Desktop and Quick Launch files are expected without the Sub folder, which only Start
        ' Menu gets.
        Assert.Equal(Shortcut, IO.File.ReadAllText(Home & "/Desktop/News.url"))
        Assert.Equal(Shortcut, IO.File.ReadAllText(Home & "/AppData/Roaming/Microsoft/Windows/Start Menu/Sub/News.url"))
        Assert.Equal(Shortcut, IO.File.ReadAllText(QuickLaunch & "/News.url"))
    End Sub
End Class
