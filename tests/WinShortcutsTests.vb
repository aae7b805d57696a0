''' <summary>
''' Checks WinShortcuts.CreateShortcut by reading back the written .lnk bytes and comparing
''' fixed-offset header fields and decoded strings with the inputs. xUnit builds a new instance per
''' test, so each test gets a fresh random temp folder that Dispose deletes. Failure cases assert
''' the folder stays empty, showing nothing was written.
''' </summary>
Public Class WinShortcutsTests
    Implements IDisposable

    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly Target As String = Path.Combine(Folder, "target.txt")
    Private ReadOnly Link As String = Path.Combine(Folder, "a.lnk")

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    ' LocalBasePath: the NUL-terminated path at LinkInfo's LocalBasePathOffset; LinkInfo follows the 76-byte header.
    Private Shared Function LocalBasePath(lnk As Byte()) As String
        ' Offset 16 of LinkInfo holds LocalBasePathOffset, counted from LinkInfo's start, so a
        ' value of 45 puts the path at byte 121.
        Dim start As Integer = 76 + BitConverter.ToInt32(lnk, 76 + 16)
        Return Encoding.Default.GetString(lnk, start, Array.IndexOf(lnk, CByte(0), start) - start)
    End Function

    ' The StringData fields after LinkInfo, in file order: a UInt16 count, then UTF-16LE characters.
    Private Shared Function Strings(lnk As Byte()) As List(Of String)
        ' LinkInfo's first Int32 is its own size, so 76 plus it lands on the first StringData
        ' count.
        Dim result As New List(Of String), at As Integer = 76 + BitConverter.ToInt32(lnk, 76)
        ' The last 4 bytes are the TerminalBlock; with no strings the loop never runs and the list
        ' is empty.
        While at < lnk.Length - 4
            Dim count As Integer = BitConverter.ToUInt16(lnk, at)
            result.Add(Encoding.Unicode.GetString(lnk, at + 2, 2 * count))
            at += 2 + 2 * count
        End While
        Return result
    End Function

    <Fact>
    Public Sub SourceAndShortcutWriteALinkToTheTarget()
        WinShortcuts.CreateShortcut(Target, Link)
        Assert.Equal(Target, LocalBasePath(File.ReadAllBytes(Link)))
    End Sub

    <Fact>
    Public Sub ArgumentsAreWritten()
        WinShortcuts.CreateShortcut(Target, Link, "-v")
        Dim lnk As Byte() = File.ReadAllBytes(Link)
        ' LinkFlags sit at offset 20, after HeaderSize and the 16-byte CLSID: &HA2 is HasLinkInfo
        ' &H2, HasArguments &H20 and IsUnicode &H80.
        Assert.Equal(&HA2, BitConverter.ToInt32(lnk, 20))
        Assert.Equal({"-v"}, Strings(lnk))
    End Sub

    <Fact>
    Public Sub ArgumentsAndIconFileAreWritten()
        WinShortcuts.CreateShortcut(Target, Link, "-v", "/tmp/i.ico")
        Dim lnk As Byte() = File.ReadAllBytes(Link)
        ' &HE2 adds HasIconLocation &H40; with no ",n" suffix, the icon index at offset 56 stays
        ' 0.
        Assert.Equal(&HE2, BitConverter.ToInt32(lnk, 20))
        Assert.Equal(0, BitConverter.ToInt32(lnk, 56))
        Assert.Equal({"-v", "/tmp/i.ico"}, Strings(lnk))
    End Sub

    <Fact>
    Public Sub AllSevenValuesAreWritten()
        WinShortcuts.CreateShortcut(Target, Link, "Docs", "-v", "CTRL+SHIFT+F", Folder, "/tmp/i.ico,2")
        Dim lnk As Byte() = File.ReadAllBytes(Link)
        Assert.Equal(&HF6, BitConverter.ToInt32(lnk, 20))
        Assert.Equal(2, BitConverter.ToInt32(lnk, 56))
        ' The hotkey sits at offset 64: CTRL &H200 Or SHIFT &H100 Or "F" &H46 gives &H346.
        Assert.Equal(&H346, BitConverter.ToInt16(lnk, 64))
        Assert.Equal(Target, LocalBasePath(lnk))
        ' File order is Name, WorkingDir, Arguments, IconLocation, not argument order, and ",2" is
        ' gone from the icon path.
        Assert.Equal({"Docs", Folder, "-v", "/tmp/i.ico"}, Strings(lnk))
    End Sub

    <Theory>
    <InlineData(Nothing, "a.lnk", "SourceFile")>
    <InlineData("", "a.lnk", "SourceFile")>
    <InlineData("target.txt", Nothing, "ShortcutFile")>
    <InlineData("target.txt", "", "ShortcutFile")>
    Public Sub MissingSourceOrShortcutRaisesAndWritesNothing(source As String, shortcut As String, paramName As String)
        ' In VB, Nothing equals "", so both null and empty inputs stay as given.
        If source <> "" Then source = Path.Combine(Folder, source)
        If shortcut <> "" Then shortcut = Path.Combine(Folder, shortcut)
        Dim e As ArgumentNullException = Assert.Throws(Of ArgumentNullException)(Sub() WinShortcuts.CreateShortcut(source, shortcut))
        Assert.Equal(paramName, e.ParamName)
        Assert.Empty(Directory.GetFiles(Folder))
    End Sub

    <Theory>
    <InlineData(Nothing)>
    <InlineData("")>
    Public Sub EmptyOptionalValuesLeaveTheirFieldsOut(value As String)
        WinShortcuts.CreateShortcut(Target, Link, value, value, value, value, value)
        Dim lnk As Byte() = File.ReadAllBytes(Link)
        ' Only HasLinkInfo and IsUnicode remain, so Nothing and "" each drop every optional field.
        Assert.Equal(&H82, BitConverter.ToInt32(lnk, 20))
        Assert.Equal(0, BitConverter.ToInt16(lnk, 64))
        Assert.Empty(Strings(lnk))
    End Sub

    <Fact>
    Public Sub HotKeyThatNamesNoKeyRaisesAndWritesNothing()
        Assert.Throws(Of ArgumentException)(Sub() WinShortcuts.CreateShortcut(Target, Link, Nothing, Nothing, "CTRL+BOGUS", Nothing, Nothing))
        Assert.Empty(Directory.GetFiles(Folder))
    End Sub
End Class
