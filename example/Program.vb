' Adds an Internet shortcut: Example DESTINATION NAME URL [SUBFOLDER], where DESTINATION is a PathTo name.
Module Program
    Sub Main(ByVal args As String())
        Dim Destination = Link.InternetShortcut.Target([Enum].Parse(GetType(Link.InternetShortcut.PathTo), args(0)))
        Console.WriteLine(Destination)
        Link.InternetShortcut.AddUrlShortcut(args(1), args(2), Destination, If(args.Length > 3, args(3), ""))
    End Sub
End Module
