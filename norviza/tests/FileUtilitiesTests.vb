Imports System.IO
Imports norviza
Imports norviza.cls_Extenders

Public Class FileUtilitiesTests
    ''' <summary>
    ''' A new instance per test, since xUnit creates the class anew for each Fact.
    ''' </summary>
    Private ReadOnly fu As New cls_FileUtilities
    ''' <summary>
    ''' Each test instance creates its own folder with a GUID in its name, so tests never share
    ''' files.
    ''' </summary>
    Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "fu" & System.Guid.NewGuid.ToString("N"))).FullName

    Private Function InDir(ByVal name As String) As String
        Return Path.Combine(dir, name)
    End Function

    <Fact>
    Public Sub IniWrittenReadAndDeleted()
        Dim ini As String = InDir("a.ini")
        ' Seeded with a comment line and a non-ASCII value. Reading the value back checks that
        ' INIWrite keeps both and that the text encoding survives.
        File.WriteAllText(ini, "; comment" & vbLf & "[Main]" & vbLf & "Name=Müller °C" & vbLf)
        fu.INIWrite(ini, "Main", "Rate", "9")
        fu.INIWrite(ini, "Other", "Key", "x")
        ' Writing Rate again replaces its value instead of adding a second key.
        fu.INIWrite(ini, "Main", "Rate", "5")
        Assert.Equal("Müller °C", fu.INIRead(ini, "Main", "Name"))
        Assert.Equal("5", fu.INIRead(ini, "Main", "Rate"))
        fu.INIDeleteKey(ini, "Main", "Name")
        ' The fourth argument is returned when the key is absent. Without it the result is "", as
        ' after the section is deleted.
        Assert.Equal("gone", fu.INIRead(ini, "Main", "Name", "gone"))
        Assert.Equal("5", fu.INIRead(ini, "Main", "Rate"))
        fu.INIDeleteSection(ini, "Main")
        Assert.Equal("", fu.INIRead(ini, "Main", "Rate"))
        Assert.Equal("x", fu.INIRead(ini, "Other", "Key"))
        ' Each entry of a section comes back as key and value joined by "€".
        Assert.Equal(New List(Of String) From {"Key€x"}, fu.INIReadAllSection(ini, "Other"))
    End Sub

    <Fact>
    Public Sub CopyMoveRenameDelete()
        File.WriteAllText(InDir("a.txt"), "data")
        Assert.True(fu.CopyFile(InDir("a.txt"), InDir("b.txt")))
        Assert.Equal("data", File.ReadAllText(InDir("b.txt")))
        Assert.True(fu.MoveFile(InDir("b.txt"), InDir("c.txt")))
        Assert.False(File.Exists(InDir("b.txt")))
        Assert.True(fu.RenameFile(InDir("c.txt"), InDir("d.txt")))
        Assert.True(fu.DeleteFile(InDir("d.txt")))
        Assert.False(File.Exists(InDir("d.txt")))
        Assert.False(fu.DeleteFile(InDir("d.txt")))
        Assert.False(fu.CopyFile(InDir("none.txt"), InDir("e.txt")))
        Directory.CreateDirectory(InDir("sub"))
        ' With a folder as target, the copy goes inside it under the source file's name.
        Assert.True(fu.CopyFile(InDir("a.txt"), InDir("sub")))
        Assert.Equal("data", File.ReadAllText(InDir("sub/a.txt")))
        ' DeleteFile removes a folder as well as a file. On a missing path it returns False
        ' instead of throwing.
        Assert.True(fu.DeleteFile(InDir("sub")))
        Assert.False(Directory.Exists(InDir("sub")))
    End Sub

    <Fact>
    Public Sub FileSaveOverLongerFileLeavesOnlyTheNewText()
        ' The old text is longer than the new one, so leftover characters would show if FileSave
        ' did not truncate the file.
        File.WriteAllText(InDir("s.txt"), "a much longer old text")
        fu.FileSave(InDir("s.txt"), "new")
        Assert.Equal("new", File.ReadAllText(InDir("s.txt")))
    End Sub

    <Fact>
    Public Sub TempFileIsCreatedInTheFolder()
        ' Each call creates the file on disk with a distinct name that begins with the prefix
        ' inside the given folder.
        Dim t1 As String = fu.GetTempFile("abc", dir)
        Dim t2 As String = fu.GetTempFile("abc", dir)
        Assert.True(File.Exists(t1))
        Assert.NotEqual(t1, t2)
        Assert.StartsWith(InDir("abc"), t1)
    End Sub

    <Fact>
    Public Sub PathHelpers()
        Assert.Equal("b.txt", fu.FileOnly("/a/b.txt"))
        ' True drops the extension. ExtOnly's True likewise drops the dot, while ChangeExt expects
        ' the dot in its argument.
        Assert.Equal("b", fu.FileOnly("/a/b.txt", True))
        Assert.Equal("/a", fu.PathOnly("/a/b.txt"))
        Assert.Equal("txt", fu.ExtOnly("/a/b.txt", True))
        Assert.Equal("/a/b.csv", fu.ChangeExt("/a/b.txt", ".csv"))
        Assert.Equal("C:\a\", fu.AddBackSlash("C:\a"))
        Assert.Equal("C:\a\", fu.AddBackSlash("C:\a\"))
        ' Each character not allowed in a file name, here ":" and "?", becomes the replacement.
        Assert.Equal("a_b_c", fu.CleanFilename("a:b?c", "_"))
        Assert.Equal("txt", fu.GetFileExtension("/a/b.txt"))
        Assert.Equal("", fu.GetFileExtension("/a/b"))
    End Sub

    <Fact>
    Public Sub FileTextReadAppendedSearchedAndByLine()
        Dim f As String = InDir("t.txt")
        ' The first append creates the file. The second adds to it without adding a line break of
        ' its own.
        fu.FileAppend(f, "one" & vbCrLf)
        fu.FileAppend(f, "two" & vbCrLf & "three")
        Assert.Equal("one" & vbCrLf & "two" & vbCrLf & "three", fu.OneGulp(f))
        Assert.True(fu.SearchInFile(f, "two"))
        Assert.False(fu.SearchInFile(f, "four"))
        ' Lines count from 1, and a line past the end gives "" rather than an error.
        Assert.Equal("two", fu.ReadLine(f, 2))
        Assert.Equal("", fu.ReadLine(f, 9))
    End Sub

    <Fact>
    Public Sub SerializedObjectRoundTrip()
        Dim f As String = InDir("o.bin")
        fu.SaveSerializedObject(f, New List(Of String) From {"a", "b"})
        ' The second save overwrites the first, and loading a missing file gives Nothing.
        fu.SaveSerializedObject(f, New List(Of String) From {"c"})
        Assert.Equal(New List(Of String) From {"c"}, fu.LoadSerializedObject(f))
        Assert.Null(fu.LoadSerializedObject(InDir("none.bin")))
        ' An object that cannot be serialized fails the call and leaves the saved one in place.
        Assert.ThrowsAny(Of Exception)(Sub() fu.SaveSerializedObject(f, New List(Of Object) From {"d", fu}))
        Assert.Equal(New List(Of String) From {"c"}, fu.LoadSerializedObject(f))
    End Sub

    <Fact>
    Public Sub FileSizeString()
        ' Sizes divide by 1024 per step: 2048 / 1024 = 2.00 KB, 1572864 / 1048576 = 1.50 MB and
        ' 1073741824 = 1024³ = 1.00 GB. Below 1024 the count is shown in bytes.
        Assert.Equal("512 bytes", fu.GetFileSizeString(512))
        Assert.Equal("2.00 KB", fu.GetFileSizeString(2048))
        Assert.Equal("1.50 MB", fu.GetFileSizeString(1572864))
        Assert.Equal("1.00 GB", fu.GetFileSizeString(1073741824))
    End Sub

    <Fact>
    Public Sub RandomNumbersStayInTheirRangeAndDoNotRepeatInCycles()
        ' The upper bound comes first, so RandomNumber(10, 1) draws from 1 to 10, and 1024 draws
        ' must reach both ends. Each draw is then compared with the one 256 later over 768 pairs.
        ' Independent draws from ten values match about one time in ten, some 77 pairs, while a
        ' generator repeating every 256 numbers would match all 768. The test therefore requires
        ' fewer than half to match.
        Dim v = Enumerable.Range(0, 1024).Select(Function(i) CInt(fu.RandomNumber(10, 1))).ToArray
        Assert.Equal(1, v.Min)
        Assert.Equal(10, v.Max)
        ' Seeding again on each call repeated the same 256 numbers within a tick of the timer.
        Assert.InRange(Enumerable.Range(0, 768).Count(Function(i) v(i) = v(i + 256)), 0, 383)
    End Sub

    <Fact>
    Public Sub StringExtenders()
        Assert.Equal("key", "key=value".LeftOf("="))
        Assert.Equal("value", "key=value".RightOf("="))
        ' Without the separator, LeftOf returns the whole string.
        Assert.Equal("KEY=value", "KEY=value".LeftOf("#"))
        Assert.Equal("b", "[a](b)".InBetween("(", ")"))
        Assert.True("-12".IsInteger)
        Assert.False("1.2".IsInteger)
        Dim ok As Boolean
        Dim secret As String = "text ÄÖ".EncryptTripleDES("key", ok)
        Assert.True(ok)
        ' ok is reset so that the check after decryption proves the decrypt call set it.
        ok = False
        Assert.Equal("text ÄÖ", secret.DecryptTripleDES("key", ok))
        Assert.True(ok)
        ' Encrypting Nothing gives "" and reports failure through ok.
        Assert.Equal("", CType(Nothing, String).EncryptTripleDES("key", ok))
        Assert.False(ok)
        ' Each character becomes two uppercase hex digits: tab is 09 and "A" is 41.
        Assert.Equal("0941", fkt_ASCIItoHEX(vbTab & "A"))
        ' The value is divided by 10 to the power of the second argument, the integer part is
        ' padded to five digits and a comma is the decimal mark. So -50 gives -0.50 and -12345
        ' gives -123.45.
        Assert.Equal("-00000,50", SetCommaAndFormat(-50, 2, 5))
        Assert.Equal("-00123,45", SetCommaAndFormat(-12345, 2, 5))
    End Sub
End Class
