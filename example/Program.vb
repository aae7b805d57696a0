' Example SOURCE SHORTCUT [ARGUMENTS [ICONFILE]]
' Example SOURCE SHORTCUT DESCRIPTION ARGUMENTS HOTKEY WORKINGDIR ICONLOCATION ("" leaves a field out)
Module Program
    Sub Main(args As String())
        ' The argument count alone picks the overload; any count but 2, 3, 4 or 7 prints usage and
        ' exits with status 2.
        Select Case args.Length
            Case 2
                CreateShortcutLib.WinShortcuts.CreateShortcut(args(0), args(1))
            Case 3
                CreateShortcutLib.WinShortcuts.CreateShortcut(args(0), args(1), args(2))
            Case 4
                CreateShortcutLib.WinShortcuts.CreateShortcut(args(0), args(1), args(2), args(3))
            Case 7
                CreateShortcutLib.WinShortcuts.CreateShortcut(args(0), args(1), args(2), args(3), args(4), args(5), args(6))
            Case Else
                Console.Error.WriteLine("usage: Example SOURCE SHORTCUT [ARGUMENTS [ICONFILE]] | SOURCE SHORTCUT DESCRIPTION ARGUMENTS HOTKEY WORKINGDIR ICONLOCATION")
                Environment.Exit(2)
        End Select
        ' Environment.Exit ends the process, so args(1) exists here; the shortcut path is printed
        ' resolved against the current directory.
        Console.WriteLine(IO.Path.GetFullPath(args(1)))
    End Sub
End Module
