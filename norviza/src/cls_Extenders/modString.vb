Namespace cls_Extenders
Public Module modString
    ''' <summary>
    ''' turns a given string to ToProper Case..
    ''' </summary>
    ''' <param name="text">String.</param>
    ''' <returns>String.</returns>
    ''' <remarks>.</remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ToProper(text As String) As String
        Return StrConv(text, VbStrConv.ProperCase)
    End Function

    ''' <summary>
    ''' Returns the first Length characters. Nothing guards the bounds, so a Length larger than the
    ''' string or below zero raises ArgumentOutOfRangeException to the caller.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function Left(Text As String, Length As Integer) As String
        Return Text.Substring(0, Length)
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function Right(Text As String, Length As Integer) As String
        ' Starts at Text.Length - Length, so "hello".Right(2) begins at index 3 and gives "lo". A
        ' Length larger than the text throws.
        Return Text.Substring(Text.Length - Length)
    End Function

    ''' <summary>
    ''' Returns the text before the first occurrence of Search; for example, "a=b=c".LeftOf("=")
    ''' gives "a".
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function LeftOf(Text As String, Search As String, Optional CaseSensitive As Boolean = True) As String
        Dim INT_Pos As Integer, Result As String = ""
        Try
            INT_Pos = 0
            If CaseSensitive Then
                INT_Pos = Text.IndexOf(Search)
            Else
                ' Case-insensitive mode lowers both strings, so the index found still lines up
                ' with the original Text.
                INT_Pos = Text.ToLower.IndexOf(Search.ToLower)
            End If
            ' When Search is absent, IndexOf gives -1 and Substring throws, so the Catch returns
            ' the whole Text. A Nothing Text also ends up here and returns Nothing.
            Result = Text.Substring(0, INT_Pos)
        Catch ex As Exception
            Result = Text
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Returns the text after the first occurrence of Search: for "a=b=c", IndexOf gives 1, so
    ''' Substring(2, 5-1-1) yields "b=c".
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function RightOf(Text As String, Search As String, Optional CaseSensitive As Boolean = True) As String
        Dim INT_Pos As Integer, Result As String = ""
        Try
            INT_Pos = 0
            If CaseSensitive Then
                INT_Pos = Text.IndexOf(Search)
            Else
                INT_Pos = Text.ToLower.IndexOf(Search.ToLower)
            End If
            ' A missing Search is handled here directly rather than through the exception, and
            ' again the whole Text is returned.
            If INT_Pos >= 0 Then
                Result = Text.Substring(INT_Pos + Search.Length, Text.Length - INT_Pos - Search.Length)
            Else
                Result = Text
            End If
        Catch ex As Exception
            Result = Text
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Works like LeftOf but cuts at the last occurrence, so "a=b=c" gives "a=b".
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function LeftOfRev(Text As String, Search As String, Optional CaseSensitive As Boolean = True) As String
        Dim INT_Pos As Integer, Result As String = ""
        Try
            INT_Pos = 0
            If CaseSensitive Then
                INT_Pos = Text.LastIndexOf(Search)
            Else
                INT_Pos = Text.ToLower.LastIndexOf(Search.ToLower)
            End If
            Result = Text.Substring(0, INT_Pos)
        Catch ex As Exception
            Result = Text
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Works like RightOf but cuts after the last occurrence, so "a=b=c" gives "c".
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function RightOfRev(Text As String, Search As String, Optional CaseSensitive As Boolean = True) As String
        Dim INT_Pos As Integer, Result As String = ""
        Try
            INT_Pos = 0
            If CaseSensitive Then
                INT_Pos = Text.LastIndexOf(Search)
            Else
                INT_Pos = Text.ToLower.LastIndexOf(Search.ToLower)
            End If
            If INT_Pos >= 0 Then
                Result = Text.Substring(INT_Pos + Search.Length, Text.Length - INT_Pos - Search.Length)
            Else
                Result = Text
            End If
        Catch ex As Exception
            Result = Text
        End Try
        Return Result
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function InBetween(Text As String, SearchLeft As String, SearchRight As String, Optional CaseSensitive As Boolean = True) As String
        Dim Result As String
        Result = Text

        ' Cutting at the last right marker first and then after the first left marker keeps the
        ' widest span. For example, "x[a]b]y" with "[" and "]" becomes "x[a]b" and then "a]b". A
        ' missing marker leaves that side uncut.
        Result = LeftOfRev(Result, SearchRight, CaseSensitive)
        Result = RightOf(Result, SearchLeft, CaseSensitive)

        Return Result
    End Function
    ''' <summary>
    ''' Convert a String to an integer
    ''' </summary>
    ''' <param name="s"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Returns 0 for any value that is not a whole number.
    ''' </remarks>
    <System.Runtime.CompilerServices.Extension>
    Function ToInteger(ByVal s As String) As Integer
        Dim intValue As Integer = 0
        ' TryParse sets intValue to 0 when parsing fails, including on overflow, so its Boolean
        ' result is not needed.
        Integer.TryParse(s, intValue)
        Return intValue
    End Function
    ''' <summary>
    ''' Test whether string is an Integer value
    ''' </summary>
    ''' <param name="s"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Allows a leading negative sign, all else returns False.
    ''' </remarks>
    <System.Runtime.CompilerServices.Extension>
    Function IsInteger(ByVal s As String) As Boolean
        ' The pattern has no length limit, so a digit string too large for Integer still passes
        ' while ToInteger returns 0 for it. Spaces, a leading "+" and decimals fail.
        Dim r As New System.Text.RegularExpressions.Regex("^-[0-9]+$|^[0-9]+$")
        Return r.Match(s).Success
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function EncryptTripleDES(ByVal sIn As String, ByVal sKey As String, Optional ByRef bStatus As Boolean = False) As String
        Dim mTripleDES As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        Dim mMD5 As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim mInput As Byte()
        Dim mTransform As System.Security.Cryptography.ICryptoTransform

        Try
            bStatus = False
            ' The key derivation must match DecryptTripleDES exactly: reverse the key, take its
            ' UTF-7 bytes, and hash them with MD5 to get a 16-byte TripleDES key.
            sKey = ScrambleKey(sKey)

            mTripleDES.Key = mMD5.ComputeHash(System.Text.Encoding.UTF7.GetBytes(sKey))
            ' Uses ECB with the provider's default padding. The decryptor uses the same settings,
            ' which is what lets round trips succeed.
            mTripleDES.Mode = System.Security.Cryptography.CipherMode.ECB
            mTransform = mTripleDES.CreateEncryptor
            mInput = System.Text.Encoding.UTF7.GetBytes(sIn)
            EncryptTripleDES = Convert.ToBase64String(mTransform.TransformFinalBlock(mInput, 0, mInput.Length))
            ' bStatus becomes True only after the whole transform succeeds. Any exception leaves
            ' it False and returns an empty string.
            bStatus = True
        Catch ex As Exception
            EncryptTripleDES = ""
        End Try
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function DecryptTripleDES(ByVal sOut As String, ByVal sKey As String, Optional ByRef bStatus As Boolean = False) As String
        Dim mTripleDES As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        Dim mMD5 As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim mOutput As Byte()
        Dim mTransform As System.Security.Cryptography.ICryptoTransform

        Try
            bStatus = False
            sKey = ScrambleKey(sKey)

            mTripleDES.Key = mMD5.ComputeHash(System.Text.Encoding.UTF7.GetBytes(sKey))
            mTripleDES.Mode = System.Security.Cryptography.CipherMode.ECB
            mTransform = mTripleDES.CreateDecryptor
            ' The input must be the Base64 text produced by EncryptTripleDES. Bad Base64, a
            ' different key or damaged data throws and is caught below.
            mOutput = Convert.FromBase64String(sOut)
            DecryptTripleDES = System.Text.Encoding.UTF7.GetString(mTransform.TransformFinalBlock(mOutput, 0, mOutput.Length))
            bStatus = True
        Catch ex As Exception
            DecryptTripleDES = ""
        End Try
    End Function
    ''' <summary>
    ''' reverses the encryption key to misguide people
    ''' </summary>
    ''' <param name="v_strKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ScrambleKey(ByVal v_strKey As String) As String
        Dim lstrOutput As New System.Text.StringBuilder
        Dim lintStart As Integer
        Dim lintI As Integer
        Dim r As String


        ' Walks the key from the end and appends one character per step through the 1-based Mid,
        ' so "abc" becomes "cba". A Nothing key throws here, and the calling method's Catch turns
        ' that into an empty result.
        For lintI = 1 To v_strKey.Length
            lintStart = v_strKey.Length - lintI + 1
            lstrOutput.Append(Mid(v_strKey, lintStart, 1))
        Next

        r = lstrOutput.ToString
        Return lstrOutput.ToString
    End Function
End Module
End Namespace
