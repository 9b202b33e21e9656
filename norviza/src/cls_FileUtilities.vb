Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Net
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices

''' <summary>
''' Gathers Windows desktop helpers behind one instance: path and folder handling, whole-file text
''' and byte I/O, shell-driven copy, move, rename and delete, scaling images onto white squares,
''' loading embedded resources, INI access, native ListView and TreeView messages, binary
''' serialization and small text formatters. Many helpers call ANSI Win32 functions through Declare
''' statements that fill fixed-size string buffers, and StripTerminator then cuts each buffer at its
''' first null character. FileSave, SaveResource and SaveSerializedObject first remove an existing
''' target through DeleteFile, which goes through PerformShellAction. The only instance state is the
''' last INI parse result. Two Shared fields, the pinned sound buffer and the random-seed flag, are
''' common to every instance.
''' </summary>
Public Class cls_FileUtilities
    ''' <summary>
    ''' These are the wFunc codes SHFileOperation expects: move is 1, copy 2, delete 3 and rename 4.
    ''' PerformShellAction passes them through unchanged.
    ''' </summary>
    Private Const FO_COPY = 2
    Private Const FO_DELETE = 3
    Private Const FO_MOVE = 1
    Private Const FO_RENAME = 4
    ''' <summary>
    ''' This is the virtual-key code of the Ctrl key, which IsControlPressed queries.
    ''' </summary>
    Private Const VK_CONTROL = &H11
    ''' <summary>
    ''' INIReadAllSection puts this between the two halves of each entry it returns, and GetSection
    ''' splits on it. Its output is only unambiguous when INI keys and values never contain this
    ''' character.
    ''' </summary>
    Private Const SplitChar As String = "€"
    Private Const AssignChar As String = "="
    Private Const SectionStart As String = "["
    Private Const SectionEnd As String = "]"
    Private mFilename As String
    ''' <summary>
    ''' Holds the pinned buffer of the sound that is playing now. PlayResourceWav frees it only once
    ''' a newer sound has started, so the native player never reads memory that has been released.
    ''' </summary>
    Private Shared mWavBuf As GCHandle
    ''' <summary>
    ''' This flag is Shared, so Randomize runs once for the whole process no matter how many
    ''' instances call RandomNumber.
    ''' </summary>
    Private Shared mRandomized As Boolean
    ''' <summary>
    ''' INIReadAllSection replaces this list on every call and returns the same list, so a caller
    ''' that keeps the result sees it stay as it was even after later calls.
    ''' </summary>
    Private IniData As List(Of String)
#Region "API"

    Public Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As Integer) As Integer

    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" ( _
    ByVal hWnd As Integer, _
    ByVal lpOperation As String, _
    ByVal lpFile As String, _
    ByVal lpParameters As String, _
    ByVal lpDirectory As String, _
    ByVal nShowCmd As Integer) As Integer
    Private Declare Function GetTempFileName Lib "kernel32" Alias "GetTempFileNameA" (ByVal lpszPath As String, ByVal lpPrefixString As String, ByVal wUnique As Integer, ByVal lpTempFilename As String) As Integer
    Private Declare Function GetSystemDirectory Lib "kernel32" Alias "GetSystemDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Private Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Private Declare Function GetLongPathName Lib "kernel32" Alias "GetLongPathNameA" (ByVal lpszShortPath As String, ByVal lpszLongPath As String, ByVal cchBuffer As Integer) As Integer
    Private Declare Function GetShortPathName Lib "kernel32" Alias "GetShortPathNameA" (ByVal lpszLongPath As String, ByVal lpszShortPath As String, ByVal cchBuffer As Integer) As Integer
    Private Declare Function SHFileOperation Lib "shell32.dll" Alias "SHFileOperationA" (ByRef lpFileOp As SHFILEOPSTRUCT) As Integer
    Private Declare Function PlaySound Lib "winmm.dll" Alias "PlaySound" (ByVal pszSound As Byte(), ByVal hMod As IntPtr, ByVal fdwSound As Integer) As Boolean

    Private Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Short

    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' This alias of WritePrivateProfileStringA passes the key as an Integer. Passing 0 sends a
    ''' null pointer, and a null key makes the API delete the whole section.
    ''' </summary>
    Private Declare Function DeletePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal Section As String, ByVal NoKey As Integer, ByVal NoSetting As Integer, ByVal FileName As String) As Integer
    ''' <summary>
    ''' The value is passed as an Integer here, so 0 becomes a null pointer, and a null value makes
    ''' WritePrivateProfileString delete just that key.
    ''' </summary>
    Private Declare Function DeletePrivateProfileKey Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal Section As String, ByVal Key As String, ByVal NoSetting As Integer, ByVal FileName As String) As Integer

    ''' <summary>
    ''' The layout is sequential with ANSI strings so that psz is marshalled as a single-byte
    ''' string, which is what the SendMessageA overload used by ListviewFind expects.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> Public Structure LVFINDINFO
        Dim flags As Integer
        Dim psz As String
        Dim lParam As Integer
        Dim pt As System.Drawing.Point
        Dim vkDirection As Integer
    End Structure

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" ( _
    ByVal hwnd As IntPtr, ByVal wMsg As Integer, _
    ByVal wParam As Integer, ByRef lParam As LVFINDINFO) As Integer

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" ( _
    ByVal hwnd As IntPtr, ByVal wMsg As Integer, _
    ByVal wParam As Integer, ByRef lParam As Integer) As Integer

    Private Const LVM_FIRST As Int32 = &H1000
    Private Const LVM_GETCOUNTPERPAGE As Int32 = LVM_FIRST + 40
    Private Const LVM_FINDITEM As Int32 = LVM_FIRST + 13
    Private Const LVFI_PARTIAL = &H8
    Private Const LVFI_STRING = &H2

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" ( _
    ByVal hwnd As IntPtr, _
    ByVal wMsg As Integer, _
    ByVal wParam As Integer, _
    ByRef lParam As TVHITTESTINFO) _
    As Integer

    Private Const TVHT_ONITEMICON As Int32 = &H2
    Private Const TVHT_ONITEMLABEL As Int32 = &H4
    Private Const TVHT_ONITEMSTATEICON As Int32 = &H40
    ''' <summary>
    ''' A hit counts as on the item only if it lands on the icon, the label or the state icon.
    ''' Indent space and the blank area to the right of a label are excluded.
    ''' </summary>
    Private Const TVHT_ONITEM As Int32 = _
    TVHT_ONITEMICON Or TVHT_ONITEMLABEL Or TVHT_ONITEMSTATEICON
    Private Const TV_FIRST As Int32 = &H1100
    Private Const TVM_HITTEST As Int32 = TV_FIRST + 17

    <StructLayout(LayoutKind.Sequential)> _
    Private Structure POINTAPI
        Dim x As Int32
        Dim y As Int32
    End Structure

    ''' <summary>
    ''' This mirrors the native hit-test structure. The caller fills pt, and the call to TVM_HITTEST
    ''' fills flags and hItem.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure TVHITTESTINFO
        Dim pt As POINTAPI
        Dim flags As Int32
        Dim hItem As IntPtr
    End Structure

    Private Structure SHFILEOPSTRUCT
        Public hwnd As Integer
        Public wFunc As Integer
        Public pFrom As String
        Public pTo As String
        Public fFlags As Short
        Public fAborted As Boolean
        Public hNameMaps As Integer
        Public sProgress As String
    End Structure

#End Region

#Region "File Handling"

    ''' <summary>
    ''' Reads a whole file as text. Any failure, such as a missing file or a denied access, is
    ''' swallowed and gives "". The reader is closed in the Finally block whether the read succeeds
    ''' or fails.
    ''' </summary>
    Public Function OneGulp(ByVal mFile As String) As String

        Dim ErrLine As Integer = 10
        Dim TextReader As StreamReader = Nothing
        ErrLine = 20
        Dim tempString As String = ""
        ErrLine = 30

        Try

            ErrLine = 40
            TextReader = File.OpenText(mFile)
            ErrLine = 50
            tempString = TextReader.ReadToEnd
            ErrLine = 60

        Catch ex As Exception
            ErrLine = 70

        Finally

            ErrLine = 80
            If Not (TextReader Is Nothing) Then
                ErrLine = 90
                TextReader.Close()
                ErrLine = 100
            End If
            ErrLine = 110

        End Try

        ErrLine = 120
        Return tempString

    End Function

    ''' <summary>
    ''' Any existing file is first removed through the shell delete. FileMode.Create then writes the
    ''' bytes exactly as given.
    ''' </summary>
    Public Sub FileSave(ByVal mFile As String, ByVal mBytes As Byte())


        If FileExists(mFile) Then DeleteFile(mFile)

        Dim fs As New FileStream(mFile, FileMode.Create)
        Dim w As New BinaryWriter(fs)
        w.Write(mBytes)
        w.Close()
        fs.Close()

    End Sub

    ''' <summary>
    ''' Writes the text with the default encoding of StreamWriter, which is UTF-8 without a
    ''' byte-order mark. Any existing file is first removed through the shell delete.
    ''' </summary>
    Public Sub FileSave(ByVal mFile As String, ByVal mText As String)


        If FileExists(mFile) Then DeleteFile(mFile)

        Dim fs As New FileStream(mFile, FileMode.Create)
        Dim sw As New StreamWriter(fs)
        sw.Write(mText)
        sw.Flush()
        sw.Close()
        fs.Close()

    End Sub

    ''' <summary>
    ''' When the file is missing, this falls back to FileSave. Otherwise Append mode already places
    ''' the stream at the end, and the explicit Seek just confirms that position.
    ''' </summary>
    Public Sub FileAppend(ByVal mFile As String, ByVal mText As String)

        If Not FileExists(mFile) Then
            FileSave(mFile, mText)
        Else


            Dim fs As New FileStream(mFile, FileMode.Append)
            Dim sw As New StreamWriter(fs)
            sw.BaseStream.Seek(0, SeekOrigin.End)
            sw.Write(mText)
            sw.Flush()
            sw.Close()
            fs.Close()

        End If

    End Sub

    ''' <summary>
    ''' Reads the file with the system ANSI code page and splits it only on CRLF. A positive line
    ''' number is 1-based. A negative one counts from the end, where Length + line - 1 is used. For
    ''' "a", "b", "c" each followed by CRLF, the split gives 4 parts with a trailing "". Passing -1
    ''' gives index 2, which is "c". Passing 0, giving an index out of range, or any read failure
    ''' returns "".
    ''' </summary>
    Public Function ReadLine(ByVal mfile As String, ByVal line As Integer) As String

        Dim ErrLine As Integer = 10
        Try
            ErrLine = 20

            Dim mText As String = My.Computer.FileSystem.ReadAllText(mfile, System.Text.Encoding.Default)

            Dim MyLines() As String = mText.Split(New String() {ControlChars.CrLf}, StringSplitOptions.None)
            ErrLine = 30

            If line > 0 Then
                ErrLine = 40
                Return MyLines(line - 1)
            ElseIf line < 0 Then
                ErrLine = 60
                Return MyLines((MyLines.Length) + (line) - 1)
            Else
                ErrLine = 80
                Return ""
            End If
        Catch ex As Exception
            ErrLine = 110
            Return ""
        End Try


    End Function


    ''' <summary>
    ''' The file is read as a whole, and the search is ordinal and case-sensitive. A missing file
    ''' throws an exception rather than returning False.
    ''' </summary>
    Public Function SearchInFile(ByVal mFile As String, ByVal sSearchText As String) As Boolean
        If System.IO.File.ReadAllText(mFile).IndexOf(sSearchText) >= 0 Then
            Return True
        End If
        Return False
    End Function


#End Region

#Region "Folders"

    Public Function FileExists(ByVal mPath As String) As Boolean
        Return IO.File.Exists(mPath)
    End Function

    Public Function GetFileExtension(ByVal mPath As String) As String
        Dim fil As IO.FileInfo
        fil = My.Computer.FileSystem.GetFileInfo(mPath)
        ' FileInfo.Extension includes the leading dot, and TrimStart removes it, so "a.tar.gz"
        ' gives "gz". A name with no extension gives "".
        Return fil.Extension.TrimStart(New Char() {"."c})
    End Function

    Public Function FolderExists(ByVal mPath As String) As Boolean
        Return System.IO.Directory.Exists(mPath)
    End Function

    ''' <summary>
    ''' The return value is True when the folder exists after the call, whether it was already there
    ''' or was just created. CreateDirectory also makes any missing parent folders.
    ''' </summary>
    Public Function CreatePath(ByVal mPath As String) As Boolean
        If Not System.IO.Directory.Exists(mPath) Then
            System.IO.Directory.CreateDirectory(mPath)
        End If
        Return System.IO.Directory.Exists(mPath)
    End Function

    ''' <summary>
    ''' Returns the path unchanged if no such file exists. Otherwise it tries name(1), name(2) and
    ''' so on with the original extension, and returns the first free one. For example, "C:\d\a.txt"
    ''' gives "C:\d\a(1).txt", or "C:\d\a(2).txt" if the first is also taken.
    ''' </summary>
    Public Function SafeFileName(ByVal mPath As String) As String

        Dim i As Integer
        If FileExists(mPath) Then

            Dim mBackSlashPath As String = AddBackSlash(GetPathOnly(mPath))
            Dim mExtension As String = ExtOnly(mPath)
            Dim mNameOnly As String = GetFileNameOnly(mPath, False)
            i = 1
            Dim mSafeFileName As String = mBackSlashPath & mNameOnly & "(" & i & ")" & mExtension

            While FileExists(mSafeFileName)
                i = i + 1
                mSafeFileName = mBackSlashPath & mNameOnly & "(" & i & ")" & mExtension
            End While

            Return mSafeFileName

        Else
            Return mPath
        End If

    End Function

    ''' <summary>
    ''' This works like SafeFileName but for folders. There is a space before the counter and no
    ''' extension handling, so "C:\d\New" becomes "C:\d\New (1)".
    ''' </summary>
    Public Function SafeFolderName(ByVal mPath As String) As String

        Dim i As Integer
        If FolderExists(mPath) Then

            Dim mBackSlashPath As String = AddBackSlash(GetPathOnly(mPath))
            Dim mNameOnly As String = GetFileNameOnly(mPath, False)
            i = 1
            Dim mSafeFolderName As String = mBackSlashPath & mNameOnly & " (" & i & ")"

            While FolderExists(mSafeFolderName)
                i = i + 1
                mSafeFolderName = mBackSlashPath & mNameOnly & " (" & i & ")"
            End While

            Return mSafeFolderName

        Else
            Return mPath
        End If

    End Function


    Public Function GetSpecialFolder(ByVal mFolder As Environment.SpecialFolder) As String
        Return Environment.GetFolderPath(mFolder)
    End Function

    ''' <summary>
    ''' The API writes a null-terminated path into a buffer of 200 spaces. StripTerminator cuts off
    ''' the rest of the buffer, and any trailing backslash is removed. When LongPath is set,
    ''' GetLongPath expands 8.3 short components.
    ''' </summary>
    Public Function GetWindowsFolder(Optional ByVal LongPath As Boolean = False) As String
        Dim tmp As String = New String(" ", 200)
        GetWindowsDirectory(tmp, 200)
        If LongPath Then
            Return RemoveBackSlash(GetLongPath(StripTerminator(tmp)))
        Else
            Return RemoveBackSlash(StripTerminator(tmp))
        End If
    End Function

    Public Function GetSystemFolder(Optional ByVal LongPath As Boolean = False) As String
        Dim tmp As String = New String(" ", 200)
        GetSystemDirectory(tmp, 200)
        If LongPath Then
            Return RemoveBackSlash(GetLongPath(StripTerminator(tmp)))
        Else
            Return RemoveBackSlash(StripTerminator(tmp))
        End If
    End Function


    Public Function GetTempFolder(Optional ByVal LongPath As Boolean = False) As String
        If LongPath Then
            Return RemoveBackSlash(GetLongPath(Path.GetTempPath))
        Else
            Return RemoveBackSlash(Path.GetTempPath)
        End If
    End Function

    ''' <summary>
    ''' GetTempFileName with a unique value of 0 makes a unique name and also creates that empty
    ''' file on disk, so the returned path already exists. The mPrefix argument gives the start of
    ''' the generated name, and an empty AlternateTempPath means the temp folder.
    ''' </summary>
    Public Function GetTempFile(Optional ByVal mPrefix As String = "Lanrevo", Optional ByVal AlternateTempPath As String = "") As String
        Dim tmp As String = New String(" ", 255)
        If AlternateTempPath = "" Then
            AlternateTempPath = GetTempFolder()
        End If
        GetTempFileName(AlternateTempPath, mPrefix, 0, tmp)
        Return StripTerminator(tmp)
    End Function

    ''' <summary>
    ''' The output buffer is sized to the length of the input plus one for the terminator. The
    ''' returned string is cut at the first null character.
    ''' </summary>
    Public Function GetShortPath(ByVal LongPath As String) As String
        Dim tmp As String = New String(vbNullChar, LongPath.Length + 1)
        GetShortPathName(LongPath, tmp, LongPath.Length + 1)
        Return StripTerminator(tmp)
    End Function

    Public Function GetLongPath(ByVal sShortFilename As String) As String

        Dim sLongPath As String = New String(" ", 1024)

        GetLongPathName(sShortFilename, sLongPath, sLongPath.Length)
        Return StripTerminator(sLongPath)

    End Function

    Public Function GetFileNameOnly(ByVal mPath As String, Optional ByVal WithExtension As Boolean = True) As String

        Dim tmpPath As String = mPath

        If WithExtension Then
            tmpPath = Path.GetFileName(mPath)
        Else
            tmpPath = Path.GetFileNameWithoutExtension(mPath)
        End If
        Return tmpPath
    End Function

    ''' <summary>
    ''' The path is sent through AddBackSlash or RemoveBackSlash, so the result always ends with
    ''' exactly one backslash, or with none.
    ''' </summary>
    Public Function GetPathOnly(ByVal mPath As String, Optional ByVal WithBackslash As Boolean = True) As String
        Dim tmpPath As String = mPath

        If WithBackslash Then
            tmpPath = AddBackSlash(Path.GetDirectoryName(mPath))
        Else
            tmpPath = RemoveBackSlash(Path.GetDirectoryName(mPath))
        End If
        Return tmpPath
    End Function

    Public Function FileOnly(ByVal mPath As String, Optional ByVal WithoutExtension As Boolean = False) As String
        Dim tmpPath As String = mPath

        If WithoutExtension Then
            tmpPath = Path.GetFileNameWithoutExtension(mPath)
        Else
            tmpPath = Path.GetFileName(mPath)
        End If
        Return tmpPath
    End Function

    Public Function PathOnly(ByVal mPath As String) As String
        Return Path.GetDirectoryName(mPath)
    End Function

    ''' <summary>
    ''' Returns the last folder name in the path. For example, "C:\a\b\c.txt" gives GetDirectoryName
    ''' "C:\a\b", so the result is "b".
    ''' </summary>
    Public Function FolderNameOnly(ByVal mPath As String) As String
        Return FileOnly(Path.GetDirectoryName(mPath), False)
    End Function

    ''' <summary>
    ''' Only one trailing backslash is checked, so the result ends in a backslash without ever
    ''' doubling one that is already there.
    ''' </summary>
    Public Function AddBackSlash(ByVal mPath As String) As String
        If mPath.EndsWith("\") Then
            Return mPath
        Else
            Return mPath & "\"
        End If
    End Function

    ''' <summary>
    ''' Only one trailing backslash is removed, so "C:\a\\" gives "C:\a\".
    ''' </summary>
    Public Function RemoveBackSlash(ByVal mPath As String) As String
        If mPath.EndsWith("\") Then
            Return mPath.Remove(mPath.Length - 1, 1)
        Else
            Return mPath
        End If
    End Function

    Public Function ExtOnly(ByVal mPath As String, Optional ByVal WithoutDot As Boolean = False) As String
        Dim tmpPath As String = ""

        tmpPath = Path.GetExtension(mPath)

        If WithoutDot Then

            tmpPath = tmpPath.TrimStart(New Char() {"."c})

        End If
        Return tmpPath
    End Function

    ''' <summary>
    ''' Path.ChangeExtension adds a dot when needed. With the default "" the name ends in a bare
    ''' dot, as in "a.txt" to "a.", while passing Nothing would drop the extension entirely.
    ''' </summary>
    Public Function ChangeExt(ByVal mPath As String, Optional ByVal NewExt As String = "") As String
        Return Path.ChangeExtension(mPath, NewExt)
    End Function

    ''' <summary>
    ''' Each occurrence of \ / : ? * ^ " &lt; &gt; | is replaced by sChar. With the default "" they
    ''' are simply removed, so "a:b?.txt" becomes "ab.txt".
    ''' </summary>
    Public Function CleanFilename(ByVal sFilename As String, Optional ByVal sChar As String = "") As String
        Return Regex.Replace(sFilename, "[\\/:?*^""<>|]", sChar)

    End Function

#End Region

#Region "File Copy Delete Rename"


    ''' <summary>
    ''' SHFileOperation reads pFrom and pTo as lists of names, each list ending in two nulls, so
    ''' both strings are given that terminator. The flags &amp;H14 combine FOF_SILENT and
    ''' FOF_NOCONFIRMATION, so no progress dialog or confirmation prompt appears. The function
    ''' returns 0 on success, the API's error code on failure, or 1 if the call throws.
    ''' </summary>
    Private Function PerformShellAction(ByVal sSource As String, ByVal sDestination As String, ByVal FO_FUNC As Integer) As Integer
        Dim ErrLine As Integer = 10
        Dim retVal As Integer
        Dim Shell As SHFILEOPSTRUCT

        ErrLine = 20
        sSource &= vbNullChar & vbNullChar
        ErrLine = 30

        ErrLine = 40
        Shell.wFunc = FO_FUNC
        ErrLine = 50
        Shell.pFrom = sSource
        ErrLine = 60
        Shell.pTo = sDestination & vbNullChar & vbNullChar
        ErrLine = 70
        Shell.fFlags = &H14
        ErrLine = 80

        ErrLine = 90
        Try
            ErrLine = 100
            retVal = SHFileOperation(Shell)
        Catch ex As Exception
            ErrLine = 120
            retVal = 1
        End Try

        Return retVal
    End Function


    Public Function CopyFile(ByVal source As String, ByVal dest As String) As Boolean
        ' A result of 0 from the shell operation means success, so the Boolean is True only for 0.
        CopyFile = PerformShellAction(source, dest, FO_COPY) = 0
    End Function


    Public Function MoveFile(ByVal source As String, ByVal dest As String) As Boolean
        ' CBool turns any nonzero error code into True, and Not turns that into False, so this
        ' gives the same 0-means-success result as CopyFile.
        MoveFile = Not CBool(PerformShellAction(source, dest, FO_MOVE))
    End Function

    Public Function RenameFile(ByVal source As String, ByVal dest As String) As Boolean
        RenameFile = Not CBool(PerformShellAction(source, dest, FO_RENAME))
    End Function

    Public Function DeleteFile(ByVal source As String) As Boolean
        ' The destination is empty, and PerformShellAction still sends it as a double-null list.
        ' The delete does not ask for confirmation.
        DeleteFile = Not CBool(PerformShellAction(source, "", FO_DELETE))
    End Function

#End Region

#Region "Picture Manipulation"

    ''' <summary>
    ''' The source is copied into a fresh Bitmap, and its pixels are locked so that a second Bitmap
    ''' can wrap the same memory as 32bpp ARGB. That wrapper is drawn with a colour key, so pixels
    ''' equal to Transcolor are skipped. The wrapper is disposed before UnlockBits because it does
    ''' not own the memory it points into.
    ''' </summary>
    Public Sub DrawImageTransparently(ByVal g As Graphics, ByVal SourceImg As Image, ByVal Transcolor As Color)
        Dim bounds As Rectangle
        Dim srcdata As Imaging.BitmapData
        Dim tmpimage As Bitmap
        Dim tmpmask As Bitmap

        Dim mAttributes As New Imaging.ImageAttributes
        mAttributes.SetColorKey(Transcolor, Transcolor, Imaging.ColorAdjustType.Default)

        tmpimage = New Bitmap(SourceImg)
        bounds = New Rectangle(0, 0, tmpimage.Width, tmpimage.Height)
        srcdata = tmpimage.LockBits(bounds, Imaging.ImageLockMode.[ReadOnly], tmpimage.PixelFormat)
        tmpmask = New Bitmap(srcdata.Width, srcdata.Height, srcdata.Stride, Imaging.PixelFormat.Format32bppArgb, srcdata.Scan0)
        g.DrawImage(tmpmask, New Rectangle(0, 0, tmpimage.Width, tmpimage.Height), 0, 0, tmpimage.Width, tmpimage.Height, GraphicsUnit.Pixel, mAttributes)
        tmpmask.Dispose()
        tmpimage.UnlockBits(srcdata)
        tmpimage.Dispose()
        mAttributes.Dispose()
    End Sub

    ''' <summary>
    ''' Scales the image to fit a WH×WH square while keeping its aspect ratio, centres it on white,
    ''' and sets the result as the PictureBox image. For a 400×200 image and WH=100, tmpBMP is
    ''' 100×50 and y = (100-50)/2 = 25. A Nothing image clears the box.
    ''' </summary>
    Public Sub FitImageToPicturebox(ByVal mImage As Image, ByVal Pic As PictureBox, ByVal WH As Integer)

        If mImage Is Nothing Then
            Pic.Image = Nothing
        Else

            Dim x As Integer = 0
            Dim y As Integer = 0
            Dim tmpBMP As Bitmap = Nothing

            If mImage.Width > mImage.Height Then
                ' The width-to-height ratio is a Double, and the product is converted to an
                ' Integer pixel size when the Bitmap is constructed.
                tmpBMP = New Bitmap(mImage, WH, WH * (mImage.Height / mImage.Width))
                y = (WH - tmpBMP.Height) / 2
            ElseIf mImage.Width < mImage.Height Then
                tmpBMP = New Bitmap(mImage, WH * (mImage.Width / mImage.Height), WH)
                x = (WH - tmpBMP.Width) / 2
            ElseIf mImage.Width = mImage.Height Then
                tmpBMP = New Bitmap(mImage, WH, WH)
            End If

            Pic.Image = New Bitmap(WH, WH)
            Dim objGraphic As Graphics = Graphics.FromImage(Pic.Image)
            objGraphic.Clear(Color.White)
            objGraphic.DrawImage(tmpBMP, New Point(x, y))
            objGraphic.Dispose()
            tmpBMP.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' This does the same scaling and centring as FitImageToPicturebox but returns a new WH×WH
    ''' bitmap instead. A Nothing image gives a plain white square, and the caller owns the returned
    ''' bitmap.
    ''' </summary>
    Public Function ResizeImagetoSquare(ByVal mImage As Image, ByVal WH As Integer) As Image

        Dim x As Integer = 0
        Dim y As Integer = 0
        Dim tmpBMP As Bitmap = Nothing

        Dim tmpSquare As New Bitmap(WH, WH)
        Dim objGraphic As Graphics = Graphics.FromImage(tmpSquare)
        objGraphic.Clear(Color.White)

        If Not mImage Is Nothing Then

            If mImage.Width > mImage.Height Then
                tmpBMP = New Bitmap(mImage, WH, WH * (mImage.Height / mImage.Width))
                y = (WH - tmpBMP.Height) / 2
            ElseIf mImage.Width < mImage.Height Then
                tmpBMP = New Bitmap(mImage, WH * (mImage.Width / mImage.Height), WH)
                x = (WH - tmpBMP.Width) / 2
            ElseIf mImage.Width = mImage.Height Then
                tmpBMP = New Bitmap(mImage, WH, WH)
            End If

            objGraphic.DrawImage(tmpBMP, New Point(x, y))

        End If

        objGraphic.Dispose()
        If tmpBMP IsNot Nothing Then tmpBMP.Dispose()

        Return tmpSquare

    End Function

    ''' <summary>
    ''' A new blank bitmap is created only when the box has no image or its size differs from the
    ''' control's size, so drawing code can assume a surface the size of the control.
    ''' </summary>
    Public Sub EnsureImage(ByVal Pic As PictureBox)
        If Pic.Image Is Nothing Then
            Pic.Image = New Bitmap(Pic.Width, Pic.Height)
        ElseIf (Not Pic.Width = Pic.Image.Width) Or (Not Pic.Height = Pic.Image.Height) Then
            Pic.Image = New Bitmap(Pic.Width, Pic.Height)
        End If
    End Sub

#End Region

#Region "Resources"

    ''' <summary>
    ''' A manifest resource name is the assembly name plus "." plus the given name. For example,
    ''' with an assembly named "App", the name "help.txt" is looked up as "App.help.txt". A missing
    ''' resource makes the stream Nothing, which is caught here and gives "".
    ''' </summary>
    Public Function StringFromResource(ByVal ResFileName As String) As String

        Dim ErrLine As Integer = 10
        Dim MyString As String = ""

        Try

            ErrLine = 20
            ErrLine = 30

            Dim assembly As System.Reflection.Assembly

            ErrLine = 40
            assembly = System.Reflection.Assembly.GetExecutingAssembly()
            ErrLine = 50
            ResFileName = assembly.GetName().Name & "." & ResFileName
            ErrLine = 60
            Dim mystream As Stream = assembly.GetManifestResourceStream(ResFileName)
            ErrLine = 70
            Dim w As New StreamReader(mystream)
            ErrLine = 80
            MyString = w.ReadToEnd
            ErrLine = 90
            w.Close()
            ErrLine = 100
            mystream.Close()
            ErrLine = 110

        Catch ex As Exception
            ErrLine = 120
            MyString = ""
            ErrLine = 130
        End Try

        Return MyString

    End Function

    ''' <summary>
    ''' The resource is copied into a MemoryStream that is deliberately left open, because GDI+
    ''' needs the stream of an Image from FromStream to stay alive for as long as that image is
    ''' used. A missing resource throws an exception instead of returning Nothing.
    ''' </summary>
    Public Function ImageFromResource(ByVal ResFileName As String) As Image

        Dim assembly As System.Reflection.Assembly
        Dim tmpImage As Image

        assembly = System.Reflection.Assembly.GetExecutingAssembly()
        ResFileName = assembly.GetName().Name & "." & ResFileName
        Dim mystream As System.IO.Stream = assembly.GetManifestResourceStream(ResFileName)
        Dim msImage As New MemoryStream
        mystream.CopyTo(msImage)
        tmpImage = System.Drawing.Image.FromStream(msImage)
        mystream.Close()
        Return tmpImage

    End Function

    Public Function IconFromResource(ByVal ResFileName As String) As Icon

        Dim assembly As System.Reflection.Assembly
        Dim tmpIcon As Icon

        assembly = System.Reflection.Assembly.GetExecutingAssembly()
        ResFileName = assembly.GetName().Name & "." & ResFileName
        Dim mystream As System.IO.Stream = assembly.GetManifestResourceStream(ResFileName)
        tmpIcon = New Icon(mystream)
        mystream.Close()
        Return tmpIcon

    End Function

    ''' <summary>
    ''' The buffer is sized from the stream length, so one Read fills it with the whole resource. A
    ''' missing resource makes mystream Nothing and throws an exception.
    ''' </summary>
    Public Function BytesFromResource(ByVal ResFileName As String) As Byte()

        Dim assembly As System.Reflection.Assembly
        Dim Buf As Byte()

        assembly = System.Reflection.Assembly.GetExecutingAssembly()
        ResFileName = assembly.GetName().Name & "." & ResFileName
        Dim mystream As System.IO.Stream = assembly.GetManifestResourceStream(ResFileName)
        ReDim Buf(mystream.Length - 1)
        mystream.Read(Buf, 0, mystream.Length)
        mystream.Close()

        Return Buf

    End Function

    ''' <summary>
    ''' The flags combine SND_ASYNC, SND_NODEFAULT, SND_MEMORY, SND_NOSTOP and SND_NOWAIT, so the
    ''' sound plays from memory while this method returns at once. Because playback keeps reading
    ''' Buf, the array is pinned and its handle is kept in mWavBuf. With SND_NOSTOP, a call made
    ''' while another sound is playing fails, so the new buffer is freed and the current one stays
    ''' pinned.
    ''' </summary>
    Public Sub PlayResourceWav(ByVal ResFileName As String)

        Dim assembly As System.Reflection.Assembly
        Dim Buf As Byte()

        assembly = System.Reflection.Assembly.GetExecutingAssembly()
        ResFileName = assembly.GetName().Name & "." & ResFileName
        Dim mystream As System.IO.Stream = assembly.GetManifestResourceStream(ResFileName)
        ReDim Buf(mystream.Length - 1)
        mystream.Read(Buf, 0, mystream.Length)
        Dim hBuf As GCHandle = GCHandle.Alloc(Buf, GCHandleType.Pinned)
        If PlaySound(Buf, Nothing, &H1 Or &H2 Or &H4 Or &H10 Or &H2000) Then
            If mWavBuf.IsAllocated Then mWavBuf.Free()
            mWavBuf = hBuf
        Else
            hBuf.Free()
        End If
        mystream.Close()

    End Sub

    ''' <summary>
    ''' Returns True once the resource bytes are written through FileSave, and False on any
    ''' exception, such as an unknown resource name or a file that cannot be written. Any existing
    ''' target file is deleted first.
    ''' </summary>
    Public Function SaveResource(ByVal ResFileName As String, ByVal filename As String) As Boolean

        Dim ErrLine As Integer = 10

        Try
            ErrLine = 20
            ErrLine = 30

            Dim assembly As System.Reflection.Assembly

            ErrLine = 40

            If FileExists(filename) Then DeleteFile(filename)

            ErrLine = 50
            assembly = System.Reflection.Assembly.GetExecutingAssembly()
            ErrLine = 60
            ResFileName = assembly.GetName().Name & "." & ResFileName
            ErrLine = 70
            Dim mystream As System.IO.Stream = assembly.GetManifestResourceStream(ResFileName)
            ErrLine = 80
            Dim Buf(mystream.Length - 1) As Byte
            ErrLine = 90
            mystream.Read(Buf, 0, mystream.Length)
            ErrLine = 100
            mystream.Close()
            ErrLine = 110

            FileSave(filename, Buf)

            ErrLine = 120

            Return True
        Catch ex As Exception
            ErrLine = 140
            Return False
        End Try


    End Function


#End Region

#Region "En/Decode"

    ''' <summary>
    ''' ASCII encoding writes every character above 127 as "?", so non-English text does not survive
    ''' a round trip through BytesToString.
    ''' </summary>
    Public Function StringToBytes(ByVal Data As String) As Byte()
        Dim tmp As System.Text.Encoding = System.Text.Encoding.ASCII
        Return tmp.GetBytes(Data)
    End Function

    Public Function BytesToString(ByVal mBytes As Byte()) As String
        Dim tmp As System.Text.Encoding = System.Text.Encoding.ASCII
        Return tmp.GetString(mBytes)
    End Function

    ''' <summary>
    ''' The bytes are decoded as UTF-16 little-endian and cut at the first null character, which
    ''' suits fixed-size native buffers padded with zeros.
    ''' </summary>
    Public Function UnicodeBytesToString(ByVal mBytes As Byte()) As String
        Dim tmp As System.Text.Encoding = System.Text.Encoding.Unicode
        Return StripTerminator(tmp.GetString(mBytes))
    End Function

    ''' <summary>
    ''' Re-encodes the image as JPEG, whatever its original format. A Nothing image falls through
    ''' with no Return, so the result is Nothing.
    ''' </summary>
    Public Function ImageToBytes(ByVal mImg As Image) As Byte()
        If Not (mImg Is Nothing) Then
            Dim ms As New MemoryStream
            mImg.Save(ms, Imaging.ImageFormat.Jpeg)
            Return ms.ToArray
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing for an empty array or for bytes GDI+ cannot decode. The MemoryStream is not
    ''' closed because the returned Image reads from it. A Nothing array throws an exception at the
    ''' Length check.
    ''' </summary>
    Public Function BytesToImage(ByVal mBytes As Byte()) As Image

        Dim errline As Integer = 10

        If Not (mBytes.Length = 0) Then

            errline = 20
            Dim ms As MemoryStream = New MemoryStream(mBytes)
            errline = 30

            Try
                errline = 40
                Return System.Drawing.Image.FromStream(ms)

            Catch ex As Exception
                errline = 60

            End Try

            errline = 70

        End If

    End Function


    ''' <summary>
    ''' Returns the 16-byte MD5 digest of the bytes, which CompareHashes can then compare.
    ''' </summary>
    Public Function GetHash(ByVal mBytes As Byte()) As Byte()
        Dim CryptoAPI As New MD5CryptoServiceProvider
        Return CryptoAPI.ComputeHash(mBytes)
    End Function

    ''' <summary>
    ''' The comparison goes element by element, so arrays of different length, or arrays with any
    ''' differing byte, give False.
    ''' </summary>
    Public Function CompareHashes(ByVal mHash1 As Byte(), ByVal mHash2 As Byte()) As Boolean

        Return mHash1.SequenceEqual(mHash2)

    End Function

    ''' <summary>
    ''' The text is converted with ASCII before encoding, so "Hi" becomes the bytes 72 and 105 and
    ''' the result is "SGk=". Characters above 127 become "?" first.
    ''' </summary>
    Public Function MakeBase64(ByVal Text As String) As String
        Dim tmp As System.Text.Encoding = System.Text.Encoding.ASCII
        Return Convert.ToBase64String(tmp.GetBytes(Text))
    End Function


    Public Function IsControlPressed() As Boolean
        ' GetKeyState sets the high bit of its Short result while the key is down, which makes the
        ' value negative.
        Return (GetKeyState(VK_CONTROL) < 0)
    End Function

#End Region

#Region "Texts"

    ''' <summary>
    ''' Intended for a KeyPress handler. Setting Handled drops any character that is not a digit, a
    ''' '.' or a Backspace.
    ''' </summary>
    Public Sub HandleNumberDecimalOnlyKeyPress(ByRef e As KeyPressEventArgs)
        If Not Char.IsNumber(e.KeyChar) And Not e.KeyChar.Equals("."c) And Not e.KeyChar.Equals(ControlChars.Back) Then
            e.Handled = True
        End If
    End Sub

    Public Sub HandleNumberOnlyKeyPress(ByRef e As KeyPressEventArgs)
        If Not Char.IsNumber(e.KeyChar) And Not e.KeyChar.Equals(ControlChars.Back) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The cases are checked in order: below 1024 the size is shown in bytes, below 1024² in KB, at
    ''' or above 1024³ in GB, and anything else in MB. For example, 1536 gives "1.50 KB" and 5242880
    ''' gives "5.00 MB".
    ''' </summary>
    Public Function GetFileSizeString(ByVal zLen As Integer) As String

        Dim tmpext As String

        Select Case zLen

            Case Is < 1024

                tmpext = String.Format(zLen) & " bytes"

            Case Is < 1024 ^ 2

                tmpext = Format(zLen / 1024, "0.00") & " KB"

            Case Is >= 1024 ^ 3

                tmpext = Format(zLen / (1024 ^ 3), "0.00") & " GB"

            Case Else

                tmpext = Format(zLen / (1024 ^ 2), "0.00") & " MB"

        End Select

        Return tmpext

    End Function

    Public Function IsValidEmail(ByVal strIn As String) As Boolean
        ' Return true if strIn is in valid e-mail format.
        Return Regex.IsMatch(strIn, _
               "^([\w-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([\w-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$")
    End Function

    ''' <summary>
    ''' Forces exactly two decimal places by truncating, never rounding. Leading zeros are then
    ''' stripped, and "0" is put back before a leading ".". Examples: "12" gives "12.00", "12.5"
    ''' gives "12.50", "12.345" gives "12.34", "007.1" gives "7.10" and "0.5" gives "0.50". Input
    ''' that is not numeric gives "".
    ''' </summary>
    Public Function CleanCash(ByVal Cash As String) As String

        If Not IsNumeric(Cash) Then Return ""

        Dim mReturn As String = ""

        If Cash.IndexOf(".") = -1 Then

            mReturn = Cash & ".00"

        Else

            Dim MyItms() As String = Split(Cash, ".")

            If MyItms(1).Length > 2 Then
                MyItms(1) = MyItms(1).Remove(2, MyItms(1).Length - 2)
            ElseIf MyItms(1).Length = 1 Then
                MyItms(1) = MyItms(1) & "0"
            ElseIf MyItms(1).Length = 0 Then
                MyItms(1) = "00"
            End If

            mReturn = Join(MyItms, ".")

        End If

        mReturn = mReturn.TrimStart(CChar("0"))
        If mReturn.StartsWith(".") Then
            mReturn = "0" & mReturn
        End If

        Return mReturn

    End Function

    ''' <summary>
    ''' With DecPlaces above 0, the decimals are cut or zero-padded to that count, so with 2,
    ''' "3.14159" gives "3.14" and "3" gives "3.00". With 0, everything after "." is dropped, so
    ''' "0042.9" gives "42". A result that ends up empty becomes "0".
    ''' </summary>
    Public Function CleanNumber(ByVal Num As String, Optional ByVal DecPlaces As Integer = 0) As String

        If Not IsNumeric(Num) Then Return ""

        Dim mReturn As String = ""

        If DecPlaces > 0 Then

            If Num.IndexOf(".") > -1 Then

                Dim MyItms() As String = Split(Num, ".")

                If MyItms(1).Length > DecPlaces Then
                    MyItms(1) = Left(MyItms(1), DecPlaces)
                ElseIf MyItms(1).Length < DecPlaces Then
                    MyItms(1) = MyItms(1).PadRight(DecPlaces, CChar("0"))
                End If

                mReturn = Join(MyItms, ".")

            Else

                mReturn = Num & "." & New String(CChar("0"), DecPlaces)

            End If

        Else

            If Num.IndexOf(".") > -1 Then

                Dim MyItms() As String = Split(Num, ".")
                mReturn = MyItms(0)

            Else

                mReturn = Num

            End If

        End If

        mReturn = mReturn.TrimStart(CChar("0"))
        ' This handles inputs that are all zeros, such as "000" or "0.9" with no decimals, which
        ' would otherwise be left as "" after the leading zeros are trimmed.
        If mReturn.Trim.Length = 0 Then mReturn = "0"
        If mReturn.StartsWith(".") Then
            mReturn = "0" & mReturn
        End If

        Return mReturn

    End Function

    ''' <summary>
    ''' Each apostrophe is doubled for a SQL string literal, so "it's" becomes "it''s".
    ''' </summary>
    Public Function SQLString(ByVal InPutString As String) As String
        Return Replace(InPutString, "'", "''")
    End Function

    Public Function AreStringArraysIdentical(ByVal Array1 As String(), ByVal Array2 As String()) As Boolean
        ' A Nothing array is treated as empty, so Nothing and an empty array compare equal. Order
        ' matters, and the comparison is ordinal.
        Return If(Array1, New String() {}).SequenceEqual(If(Array2, New String() {}))
    End Function

    Public Function VersionString() As String
        Dim fVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Return fVersionInfo.FileMajorPart & "." & fVersionInfo.FileMinorPart & "." & fVersionInfo.FileBuildPart & "." & fVersionInfo.FilePrivatePart
    End Function

#End Region

#Region "INI File"

    Public Sub INIWrite(ByVal FileName As String, ByVal Section As String, ByVal Key As String, ByVal Text As String)
        WritePrivateProfileString(Section, Key, Text, FileName)
    End Sub

    ''' <summary>
    ''' GetPrivateProfileString is called with an empty default and returns the number of characters
    ''' it copied. Left keeps just those characters. A missing key and a key whose value is empty
    ''' both end up returning DefaultValue. The buffer of 255 characters limits how long a value can
    ''' be.
    ''' </summary>
    Public Function INIRead(ByVal FileName As String, ByVal Section As String, ByVal Key As String, Optional ByVal DefaultValue As String = "") As String

        Dim res As String = Space(255)
        Dim ResLen As Long = GetPrivateProfileString(Section, Key, "", res, Len(res), FileName)
        res = Left(res, ResLen)

        If res.Length = 0 Then res = DefaultValue

        Return res

    End Function

    Public Sub INIDeleteSection(ByVal FileName As String, ByVal Section As String)
        DeletePrivateProfileSection(Section, 0, 0, FileName)
    End Sub

    Public Sub INIDeleteKey(ByVal FileName As String, ByVal Section As String, ByVal Key As String)
        DeletePrivateProfileKey(Section, Key, 0, FileName)
    End Sub

    ''' <summary>
    ''' Parses the file text directly rather than through the INI API. With no Section given, every
    ''' non-blank trimmed line, headers included, is returned as its current section in upper case,
    ''' then "€", then the line, and lines before the first header get an empty section. With a
    ''' Section given, matched case-insensitively, each key line of every section with that name
    ''' becomes key€value.
    ''' </summary>
    Public Function INIReadAllSection(ByVal FileName As String, Optional ByVal Section As String = "") As List(Of String)

        Dim CurSection As String = ""
        Dim isFound As Boolean = Section.Length = 0
        IniData = New List(Of String)

        Dim objReader As New System.IO.StreamReader(FileName)
        Dim Line As String
        Dim i As Integer

        While Not objReader.EndOfStream
            Line = objReader.ReadLine.Trim
            ' Line.Length And a Boolean is a bitwise And with True, which is -1, so it gives the
            ' length itself. The test is therefore true only when the line is non-blank and the
            ' condition holds.
            If Line.Length And IsSection(Line) Then
                CurSection = RemoveBrackets(Line)
                If Section.Length > 0 And (CurSection.ToUpper <> Section.ToUpper) Then
                    isFound = False
                Else
                    isFound = True
                End If
            End If
            If Line.Length And isFound Then
                If Section.Length > 0 Then
                    If Not (IsSection(Line)) Then
                        ' Only the first "=" separates key from value. The remaining parts are
                        ' joined back with "=", so "url=a=b" becomes "url€a=b", and a line with no
                        ' "=" becomes "url€".
                        Dim tmp() As String = Line.Split(CChar(AssignChar))
                        Dim tmpString As String = tmp(0) & SplitChar
                        If tmp.Length > 1 Then
                            tmpString &= tmp(1)
                            For i = 2 To tmp.Length - 1
                                tmpString &= AssignChar & tmp(i)
                            Next i
                        End If
                        IniData.Add(tmpString)
                    End If
                Else
                    IniData.Add(CurSection.ToUpper & SplitChar & Line)
                End If
            End If
        End While

        objReader.Close()

        Return IniData

    End Function

    ''' <summary>
    ''' Returns the text before "€" in an entry from INIReadAllSection. An entry that has no "€" at
    ''' all makes IndexOf return -1, which Substring rejects with an exception.
    ''' </summary>
    Private Function GetSection(ByVal TmpLine As String) As String
        Dim Pos As Integer = TmpLine.IndexOf(SplitChar)
        If Pos = 0 Then
            Return ""
        Else
            Return TmpLine.Substring(0, Pos)
        End If
    End Function

    ''' <summary>
    ''' StrComp with CompareMethod.Text ignores case, so "Main" matches "MAIN".
    ''' </summary>
    Private Function IsMatch(ByVal Source As String, ByVal FindStr As String) As Boolean
        Return (StrComp(Source, FindStr, CompareMethod.Text) = 0)
    End Function

    Private Function IsSection(ByVal TempLine As String) As Boolean
        Return (TempLine.StartsWith(SectionStart) And TempLine.EndsWith(SectionEnd))
    End Function

    ''' <summary>
    ''' Assumes IsSection has already confirmed the brackets, so "[Main]" gives "Main".
    ''' </summary>
    Private Function RemoveBrackets(ByVal TempLine As String) As String
        Return TempLine.Substring(1, TempLine.Length - 2)
    End Function

#End Region

#Region "Listview"

    ''' <summary>
    ''' LVM_FINDITEM with a start index of -1 searches from the first item. LVFI_PARTIAL matches any
    ''' item whose text begins with FindWhat, and LVFI_STRING needs the whole text to match. Both
    ''' are case-insensitive. The result is the item's index, or -1 if nothing matches.
    ''' </summary>
    Public Function ListviewFind(ByVal LV As ListView, ByVal FindWhat As String, Optional ByVal WholeItemText As Boolean = False) As Integer

        Dim FindInfo As LVFINDINFO

        If WholeItemText Then
            FindInfo.flags = LVFI_STRING
        Else
            FindInfo.flags = LVFI_PARTIAL
        End If

        FindInfo.psz = FindWhat
        FindInfo.lParam = 0
        FindInfo.pt.X = 0
        FindInfo.pt.Y = 0
        FindInfo.vkDirection = 0

        Return SendMessage(LV.Handle, LVM_FINDITEM, -1, FindInfo)

    End Function

    ''' <summary>
    ''' If there are more items than fully visible rows, a vertical scrollbar is showing, so the
    ''' first column's width is set to the control width minus the scrollbar width. Only column 0 is
    ''' ever resized, and only when its width actually changes.
    ''' </summary>
    Public Sub NoListviewHScrollbar(ByVal mLV As ListView)

        With mLV

            Dim NoItemsperPage As Long = SendMessage(.Handle, LVM_GETCOUNTPERPAGE, 0, 0)
            Dim newColWidth As Long

            If NoItemsperPage < .Items.Count Then
                'scroll bar visible
                newColWidth = .Width - SystemInformation.VerticalScrollBarWidth
            Else
                'scroll bar hidden
                newColWidth = .Width
            End If

            If Not .Columns(0).Width = newColWidth Then
                .Columns(0).Width = newColWidth
            End If


        End With

    End Sub

#End Region

#Region "Treeview"

    ''' <summary>
    ''' The mouse position, in the TreeView's client coordinates, is sent with TVM_HITTEST, and the
    ''' result is the handle of the item hit, or 0. A node is returned only when the flags place the
    ''' hit on an icon or a label. Otherwise the result is Nothing.
    ''' </summary>
    Public Function GetNodeAtPoint(ByVal mTV As TreeView, ByVal e As MouseEventArgs) As TreeNode

        Dim mNode As TreeNode = Nothing
        Dim htinfo As New TVHITTESTINFO
        htinfo.pt.x = e.X
        htinfo.pt.y = e.Y
        Dim hittest As Integer = SendMessage(mTV.Handle, TVM_HITTEST, 0, htinfo)

        If hittest <> 0 Then
            If (htinfo.flags And TVHT_ONITEM) <> 0 Then mNode = TreeNode.FromHandle(mTV, New IntPtr(hittest))
        End If

        Return mNode

    End Function

#End Region

#Region "Serialization"

    ''' <summary>
    ''' Returns Nothing when the file is missing, is empty, or fails to deserialize. The stream is
    ''' closed in each of these cases.
    ''' </summary>
    Public Function LoadSerializedObject(ByVal mPath As String) As Object

        Dim ErrLine As Integer = 10
        LoadSerializedObject = Nothing

        ErrLine = 20
        If File.Exists(mPath) Then

            ErrLine = 30
            Dim Serializer As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
            ErrLine = 40
            Dim fsObject As New FileStream(mPath, FileMode.Open, FileAccess.Read)
            ErrLine = 50
            If fsObject.Length > 0 Then
                ErrLine = 60
                Try
                    ErrLine = 70
                    LoadSerializedObject = Serializer.Deserialize(fsObject)
                    ErrLine = 80
                Catch ex As Exception
                    ErrLine = 90
                End Try
                ErrLine = 100
            End If
            ErrLine = 110
            fsObject.Close()
            ErrLine = 120

        End If

        ErrLine = 130

    End Function

    ''' <summary>
    ''' The object is serialized into memory first, so a failing serialization is rethrown before
    ''' any existing file at mPath is deleted or overwritten.
    ''' </summary>
    Public Sub SaveSerializedObject(ByVal mPath As String, ByVal obj As Object)

        Dim ErrLine As Integer = 10

        ErrLine = 20
        Dim Serializer As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        ErrLine = 30
        Dim fsObject As New MemoryStream
        ErrLine = 40
        Try
            ErrLine = 50
            Serializer.Serialize(fsObject, obj)
            ErrLine = 60
        Catch ex As Exception
            ErrLine = 70
            Throw
        End Try
        ErrLine = 80
        If File.Exists(mPath) Then DeleteFile(mPath)
        File.WriteAllBytes(mPath, fsObject.ToArray)
        fsObject.Close()

    End Sub

#End Region

#Region "Obfuscation"

    ''' <summary>
    ''' Cuts the string at its first null character, dropping the rest. For example, "abc", a null,
    ''' then padding gives "abc". A string with no null is returned unchanged.
    ''' </summary>
    Public Function StripTerminator(ByVal mString As String) As String
        Dim ZeroPos As Integer
        ZeroPos = mString.IndexOf(vbNullChar)
        If ZeroPos > -1 Then
            Return mString.Remove(ZeroPos, mString.Length - ZeroPos)
        Else
            Return mString
        End If
    End Function

    ''' <summary>
    ''' Rnd lies in [0, 1), so Int(((Max - min + 1) * Rnd) + min) spans min to Max inclusive. For
    ''' example, RandomNumber(6, 1) gives 1 to 6. Note that Max comes first in the argument list.
    ''' The result is a boxed Integer.
    ''' </summary>
    Public Function RandomNumber(ByVal Max As Double, ByVal min As Double) As Object
        If Not mRandomized Then Randomize() : mRandomized = True
        RandomNumber = CInt(Int(((Max - min + 1) * Rnd()) + min))
    End Function

    ''' <summary>
    ''' XORs each character code with the matching character of a repeating key. When the XOR would
    ''' give 0, meaning the character equals its key character, the original character is kept
    ''' instead. The output never contains a null, and calling this again on the output restores the
    ''' input. For example, a code of 65 against a key code of 3 gives 66.
    ''' </summary>
    Public Function PlainBoboIt(ByVal ToBobo As String) As String

        Dim Bobo As String = "ObfuscationKeyPlaceholder"
        Dim BoboIt As String
        Dim BoboNum As Long
        Dim InNum As Long

        BoboIt = Space(Len(ToBobo))
        BoboNum = 1

        For InNum = 1 To Len(ToBobo)
            If BoboNum > Len(Bobo) Then BoboNum = 1
            Mid(BoboIt, InNum, 1) = Chr(Asc(Mid(ToBobo, InNum, 1)) Xor Asc(Mid(Bobo, BoboNum, 1)))
            If Asc(Mid(BoboIt, InNum, 1)) = 0 Then Mid(BoboIt, InNum, 1) = Mid(ToBobo, InNum, 1)
            BoboNum = BoboNum + 1
        Next InNum

        PlainBoboIt = BoboIt

    End Function

#End Region

    ''' <summary>
    ''' Only a DNS lookup of a fixed host is tried, and no connection is made. The request object is
    ''' used just to parse the host name from its URL. Any resolution failure gives False.
    ''' </summary>
    Public Function IsNetAvailable() As Boolean
        Dim ErrLine As Integer = 10
        Dim request As HttpWebRequest = WebRequest.Create("http://www.welbetor.com")
        ErrLine = 20
        Dim HostName As String = request.Address.Host
        ErrLine = 30
        ErrLine = 40
        ErrLine = 50
        Try
            ErrLine = 60
            Dim mEntry As IPHostEntry = Dns.GetHostByName(HostName)
            ErrLine = 70
            Dim IP As String = mEntry.AddressList.GetValue(0).ToString()
            ErrLine = 80
            Return True
        Catch ex As Exception
            ErrLine = 100
        End Try
        ErrLine = 110
        Return False
    End Function

    ''' <summary>
    ''' Checks membership of the current user in the local Administrators role through My.User. An
    ''' unauthenticated user always gives False.
    ''' </summary>
    Public Function isAdministrator() As Boolean
        If My.User.IsAuthenticated Then
            If My.User.IsInRole("Administrators") Then
                Return True
            End If
        End If
        Return False
    End Function

End Class
