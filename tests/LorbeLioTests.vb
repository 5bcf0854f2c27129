''' <summary>
''' Tests CreateHardLink, CopyFile and GetFileAttributes against real files in a randomly named
''' temporary folder. xUnit builds a new instance for each test, so each test starts with its own
''' empty folder. Make writes the fixtures, the assertions inspect the results through both the
''' called functions and System.IO, and Dispose removes the folder afterwards.
''' </summary>
Public Class LorbeLioTests
    Implements IDisposable
    ''' <summary>
    ''' Created when the instance is constructed, so the folder already exists before any test body
    ''' runs.
    ''' </summary>
    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Path.GetRandomFileName)).FullName

    Private Function Make(name As String, content As String) As String
        Dim made = Path.Combine(Folder, name)
        File.WriteAllText(made, content)
        Return made
    End Function

    <Fact>
    Public Sub CreateHardLinkNamesTheSameFileAndRefusesANameThatExists()
        Dim existing = Make("a.txt", "one")
        Dim link = Path.Combine(Folder, "link.txt")
        Assert.True(CreateHardLink(link, existing, IntPtr.Zero))
        ' The text is appended through the original name and then read back through the link,
        ' which shows both names reach one file's content.
        File.AppendAllText(existing, " two")
        Assert.Equal("one two", File.ReadAllText(link))
        ' The link name now exists, so a second call with that name returns False.
        Assert.False(CreateHardLink(link, existing, IntPtr.Zero))
    End Sub

    <Fact>
    Public Sub CopyFileCopiesAndOverwritesOnlyWhenAllowed()
        Dim source = Make("a.txt", "one")
        ' A space and a non-ASCII letter in the name check that such paths reach the copy intact.
        Dim target = Path.Combine(Folder, "Kopie ä.txt")
        Assert.True(CopyFile(source, target, True))
        Assert.Equal("one", File.ReadAllText(target))
        File.WriteAllText(source, "two")
        ' With True as the third argument an existing target makes the call fail, leaving "one" in
        ' place even though the source now holds "two".
        Assert.False(CopyFile(source, target, True))
        Assert.NotEqual(0, Marshal.GetLastWin32Error)
        Assert.Equal("one", File.ReadAllText(target))
        Assert.True(CopyFile(source, target, False))
        Assert.Equal("two", File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub GetFileAttributesGivesDirectoryAndReadOnlyBitsAndMinusOneForAMissingPath()
        Dim plain = Make("a.txt", "one")
        ' &H10 isolates the directory bit, and &H11 below tests the directory and read-only bits
        ' together.
        Assert.Equal(&H10, GetFileAttributes(Folder) And &H10)
        Assert.Equal(0, GetFileAttributes(plain) And &H11)
        File.SetAttributes(plain, FileAttributes.ReadOnly)
        Assert.Equal(1, GetFileAttributes(plain) And 1)
        ' A path that does not exist yields -1 rather than an exception.
        Assert.Equal(-1, GetFileAttributes(Path.Combine(Folder, "missing")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub
End Class
