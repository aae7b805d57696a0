' Stand-in for the Windows Script Host object model (IWshRuntimeLibrary), a Windows COM library
' that these machines lack. It holds only what CreateShortcutLib calls, and Save writes a real
' Shell Link (.lnk) file itself, after the open MS-SHLLINK format.

Public Class WshShellClass
    Public Function CreateShortcut(PathLink As String) As Object
        Return New WshShortcutClass(PathLink)
    End Function
End Class

Public Interface IWshShortcut
    Property TargetPath As String
    Property Description As String
    Property Arguments As String
    Property Hotkey As String
    Property WorkingDirectory As String
    Property IconLocation As String
    Sub Save()
End Interface

Public Class WshShortcutClass
    Implements IWshShortcut

    Private ReadOnly FullName As String

    Public Property TargetPath As String Implements IWshShortcut.TargetPath
    Public Property Description As String Implements IWshShortcut.Description
    Public Property Arguments As String Implements IWshShortcut.Arguments
    Public Property Hotkey As String Implements IWshShortcut.Hotkey
    Public Property WorkingDirectory As String Implements IWshShortcut.WorkingDirectory
    Public Property IconLocation As String Implements IWshShortcut.IconLocation

    Friend Sub New(PathLink As String)
        FullName = PathLink
    End Sub

    ' Writes the shell link; nothing reaches disk before this, nor when Hotkey names no key.
    Public Sub Save() Implements IWshShortcut.Save
        Dim hotKeyValue As Short = ParseHotkey(Hotkey)
        Dim iconPath As String = IconLocation, iconIndex As Integer = 0
        If Not String.IsNullOrEmpty(IconLocation) Then
            Dim comma As Integer = IconLocation.LastIndexOf(","c)
            If comma >= 0 AndAlso Integer.TryParse(IconLocation.Substring(comma + 1), iconIndex) Then
                iconPath = IconLocation.Substring(0, comma).Trim()
            End If
        End If
        ' StringData in file order, with the LinkFlags bit of each: HasName, HasWorkingDir, HasArguments, HasIconLocation.
        Dim strings() As String = {Description, WorkingDirectory, Arguments, iconPath}
        Dim bits() As Integer = {&H4, &H10, &H20, &H40}
        Dim flags As Integer = &H2 Or &H80 ' HasLinkInfo, IsUnicode
        For i As Integer = 0 To 3
            If Not String.IsNullOrEmpty(strings(i)) Then flags = flags Or bits(i)
        Next

        Dim stream As New MemoryStream
        Dim w As New BinaryWriter(stream)
        ' ShellLinkHeader
        w.Write(&H4C)
        w.Write(New Guid("00021401-0000-0000-C000-000000000046").ToByteArray())
        w.Write(flags)
        w.Write(New Byte(31) {}) ' FileAttributes, CreationTime, AccessTime, WriteTime, FileSize
        w.Write(iconIndex)
        w.Write(1) ' ShowCommand: SW_SHOWNORMAL
        w.Write(hotKeyValue)
        w.Write(New Byte(9) {})
        ' LinkInfo: a 0x1C-byte header, a VolumeID of 0x11 bytes, LocalBasePath, then an empty CommonPathSuffix.
        Dim basePath() As Byte = Encoding.Default.GetBytes(TargetPath & vbNullChar)
        Dim suffixOffset As Integer = &H1C + &H11 + basePath.Length
        For Each value As Integer In {suffixOffset + 1, &H1C, 1, &H1C, &H1C + &H11, 0, suffixOffset, &H11, 3, 0, &H10}
            w.Write(value)
        Next
        w.Write(CByte(0)) ' empty volume label
        w.Write(basePath)
        w.Write(CByte(0))
        ' StringData: a count of UTF-16 characters, then the characters.
        For Each s As String In strings
            If Not String.IsNullOrEmpty(s) Then
                w.Write(CShort(s.Length))
                w.Write(Encoding.Unicode.GetBytes(s))
            End If
        Next
        w.Write(0) ' TerminalBlock
        File.WriteAllBytes(FullName, stream.ToArray())
    End Sub

    ' "CTRL+SHIFT+F" and the like: modifiers in the high byte, the key's virtual-key code in the low byte.
    Private Shared Function ParseHotkey(keys As String) As Short
        If String.IsNullOrEmpty(keys) Then Return 0
        Dim modifiers As Integer = 0, key As Integer = 0, fn As Integer
        For Each part As String In keys.ToUpperInvariant().Split("+"c)
            If part = "SHIFT" Then
                modifiers = modifiers Or &H100
            ElseIf part = "CTRL" Then
                modifiers = modifiers Or &H200
            ElseIf part = "ALT" Then
                modifiers = modifiers Or &H400
            ElseIf part Like "[A-Z0-9]" Then
                key = AscW(part)
            ElseIf part Like "F#*" AndAlso Integer.TryParse(part.Substring(1), Globalization.NumberStyles.None, Nothing, fn) AndAlso fn >= 1 AndAlso fn <= 24 Then
                key = &H6F + fn
            Else
                Throw New ArgumentException("Hotkey names no known key: " & keys, "Hotkey")
            End If
        Next
        Return CShort(modifiers Or key)
    End Function
End Class
