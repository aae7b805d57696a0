' Creates a Windows shortcut file through the Windows Script Host COM object. The three shorter
' overloads forward to the seven-argument version and pass Nothing for the fields they lack, so
' checking and writing happen in one place. That version fills in the shortcut's properties and
' saves it to ShortcutFile.
Imports Microsoft.VisualBasic

Public Module WinShortcuts
    Public Sub CreateShortcut(ByVal SourceFile As String, ByVal ShortcutFile As String)
        CreateShortcut(SourceFile, ShortcutFile, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Sub CreateShortcut(ByVal SourceFile As String, ByVal ShortcutFile As String, _
                                    ByVal Arguments As String)
        CreateShortcut(SourceFile, ShortcutFile, Nothing, Arguments, _
                                        Nothing, Nothing, Nothing)
    End Sub

    Public Sub CreateShortcut(ByVal SourceFile As String, ByVal ShortcutFile As String, _
                                    ByVal Arguments As String, ByVal IconFile As String)
        ' IconFile fills the IconLocation slot, while Description, HotKey and WorkingDirectory
        ' stay Nothing.
        CreateShortcut(SourceFile, ShortcutFile, Nothing, Arguments, _
                                        Nothing, Nothing, IconFile)
    End Sub

    Public Sub CreateShortcut(ByVal SourceFile As String, ByVal ShortcutFile As String, _
                                    ByVal Description As String, ByVal Arguments As String, _
                                    ByVal HotKey As String, ByVal WorkingDirectory As String, _
                                    ByVal IconLocation As String)
        ' Empty strings also raise ArgumentNullException, not only Nothing.
        If String.IsNullOrEmpty(SourceFile) Then Throw New ArgumentNullException("SourceFile")
        If String.IsNullOrEmpty(ShortcutFile) Then Throw New ArgumentNullException("ShortcutFile")

        Dim wsh As New IWshRuntimeLibrary.WshShellClass
        Dim sc As IWshRuntimeLibrary.IWshShortcut
        ' The returned object only describes the link in memory, and nothing reaches disk until
        ' Save is called.
        sc = DirectCast(wsh.CreateShortcut(ShortcutFile), IWshRuntimeLibrary.IWshShortcut)
        sc.TargetPath = SourceFile
        ' Description is always assigned, even when Nothing, while the fields below are set only
        ' when non-empty, so their defaults are kept.
        sc.Description = Description
        If Not String.IsNullOrEmpty(Arguments) Then
            sc.Arguments = Arguments
        End If
        If Not String.IsNullOrEmpty(HotKey) Then
            sc.Hotkey = HotKey
        End If
        If Not String.IsNullOrEmpty(WorkingDirectory) Then
            sc.WorkingDirectory = WorkingDirectory
        End If
        If Not String.IsNullOrEmpty(IconLocation) Then
            sc.IconLocation = IconLocation
        End If
        sc.Save()
    End Sub
End Module
