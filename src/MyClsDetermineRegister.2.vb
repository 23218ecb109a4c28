' Decides whether the application is registered or still within a trial period, using values
' stored under the current user's registry hive. DetermineRegistered first runs Verified, which
' reads a user name and a 23-character code and checks the code's last group against a digest of
' its first three groups. If that check fails, TrialTracker records or decodes a first-use date to
' count the remaining trial days. WriteRegisterCode stores a new code, and VerifyCodeFromSever can
' ask a web service to revoke it. Verified must run before EncryptCode, because it fills the
' shared IDCode field that EncryptCode reads.
Imports Microsoft.Win32
Imports System.Text
Imports System.Security.Cryptography
Imports App.Support

Public Class MyClsDetermineRegister
    ''' <summary>
    ''' All state is shared: RegKey is opened by DetermineRegistered, NumberOfUsedDay is set by
    ''' TrialTracker, and IDCode is set by Verified.
    ''' </summary>
    Private Shared _
        RegKey As RegistryKey,
        NumberOfUsedDay As Integer,
        IDCode As String
    Const _
        REGCODE_VALUE = "RC",
        USERNAME_VALUE = "UN"
    ''' <summary>
    ''' Kiểm tra đăng ký
    ''' </summary>
    Public Shared Function DetermineRegistered() As String
        Dim curUser As RegistryKey = Registry.CurrentUser     'Khai bao bien
        ' The key is opened read-only, and the path uses only the part of the title before the
        ' first '-'. If the key is missing, OpenSubKey returns Nothing, so the later GetValue
        ' calls throw, fall into their Catch blocks, and yield "".
        RegKey = curUser.OpenSubKey(Signature & AppMetadata.AppInfo.Info.CompanyName & TitleLine & AppMetadata.AppInfo.Info.Title.Split("-"c)(0).ToString().Trim())
        ' A valid code also clears the trial markers, so an expired flag left from before
        ' registration has no further effect.
        If Verified() Then
            DeleteCreateValue()
            Return EnumRegisterStatus.Registered.ToString
        End If
        ' IsTrialExpired sets NumberOfUsedDay as a side effect, and the Else branch below reads
        ' it.
        If TrialTracker.IsTrialExpired(20) Then 'tạm thời cho 20 ngày
            MessageBox.Show(Prompt012, AppMetadata.AppInfo.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Try
                Process.Start(SoftwareInfo.CompanyURL)
            Catch
            End Try
            Return EnumRegisterStatus.Expired.ToString
        Else
            ' Callers get one of three results: "Registered", "Expired", or a digit string holding
            ' the remaining trial days, such as "20" on first use.
            Return NumberOfUsedDay.ToString
        End If
    End Function
    Public Shared Function GetRegName() As String
        Try
            Return RegKey.GetValue(USERNAME_VALUE).ToString
        Catch
            Return ""
        End Try
    End Function
    Private Shared Function ReadUserCode() As String
        Try
            Return RegKey.GetValue(REGCODE_VALUE, "").ToString
        Catch
            Return ""
        End Try
    End Function

    Private Shared Function Verified() As Boolean
        Dim sName As String = GetRegName()
        ' IDCode is kept in the shared field because EncryptCode reads its first character.
        IDCode = ReadUserCode()
        If IDCode = "" OrElse sName = "" Then Return False
        Dim s1, s2, s3, s4 As String
        Try
            ' The code must be at least 23 characters, with five-character groups at offsets 0, 6,
            ' 12 and 18, as in "AAAAA-BBBBB-CCCCC-DDDDD". A shorter code makes Substring throw,
            ' and the check fails.
            s1 = IDCode.Substring(0, 5)
            s2 = IDCode.Substring(6, 5)
            s3 = IDCode.Substring(12, 5)
            s4 = IDCode.Substring(18, 5)

        Catch
            Return False
        End Try
        If s4 = EncryptCode(s1 & s2 & SoftwareInfo.ProductVersion.Substring(0, 4), s3) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Mã hóa thông tin
    ''' </summary>
    Private Shared Function EncryptCode(strCodeWord As String, UsedKey As String) As String
        Dim codeEnc As MyClsEncrypt = New MyClsEncrypt(strCodeWord, SoftwareInfo.ProductVersion.Substring(0, 4))
        ' Encrypt's loop stops one character before the end of its input. So with the six
        ' characters built here, only the five characters of UsedKey produce output, and IDCode's
        ' first character is not enciphered.
        Return codeEnc.Encrypt(UsedKey & IDCode.Chars(0)).ToUpper()
    End Function


    Private Shared Sub DeleteCreateValue()
        Try
            ' DeleteValue with False ignores a missing value, and a missing key makes regTmp
            ' Nothing, which the empty Catch absorbs.
            Dim regTmp As RegistryKey = RegistryKeys.UserRegistryRoot.OpenSubKey(DateCreateKey, True)
            regTmp.DeleteValue(DateCreateValue, False)
            regTmp.DeleteValue(UsageTimeValue, False)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' ghi mã đăng ký
    ''' </summary>
    Public Shared Function WriteRegisterCode(CodeValue As String, UserName As String) As Boolean

        Try
            Dim regTmp As RegistryKey = Registry.CurrentUser.CreateSubKey(Signature & AppMetadata.AppInfo.Info.CompanyName & TitleLine & AppMetadata.AppInfo.Info.Title)

            ' DoEvents processes pending window messages before the registry writes.
            Application.DoEvents()
            regTmp.SetValue(REGCODE_VALUE, CodeValue)
            regTmp.SetValue(USERNAME_VALUE, UserName)

            Return True
        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Kiểm tra mã đăng ký trên server và sửa lại giá trị DWORD trong Registry
    ''' </summary>
    ''' <returns>Không đăng ký thì báo chưa đăng ký</returns>
    Public Shared Function VerifyCodeFromSever() As Boolean
        ' Only a code that already passes the local check is sent to the server. In every other
        ' case, including network or parse failures, the method returns True.
        If Verified() Then
            Try
                Dim wc As Net.WebClient = New Net.WebClient
                ' This produces, for example, "1.2." → "12" → "2".
                Dim versionProduct As String = SoftwareInfo.ProductVersion.Substring(0, 4).Replace(".", "").Remove(0, 1)
                Dim encryptedId As String = MyClsEncrypt.EncryptCode(IDCode)
                Dim verifyResult As String = wc.DownloadString(SoftwareInfo.CompanyURL & "w/t.php?n=" & versionProduct & "&c=" & encryptedId)
                If verifyResult.Contains("ok") Then
                    Try
                        ' The part of the reply after the first '-' is compared with a table
                        ' entry. On a match, the trial is marked expired with the same flag
                        ' TrialTracker checks, and the stored name and code are deleted.
                        If verifyResult.Split("-"c)(1).Trim() = StringTable.cab45b296a6bf72d1334fce42f6043cc2(490) Then
                            Try
                                Dim tmpKey As RegistryKey = RegistryKeys.UserRegistryRoot.OpenSubKey(DateCreateKey, True)
                                tmpKey.DeleteValue(UsageTimeValue, False)
                                tmpKey.SetValue(DateCreateValue, 1)
                                tmpKey = Registry.CurrentUser.OpenSubKey(Signature & AppMetadata.AppInfo.Info.CompanyName & TitleLine & AppMetadata.AppInfo.Info.Title, True)
                                tmpKey.DeleteValue(USERNAME_VALUE)
                                tmpKey.DeleteValue(REGCODE_VALUE)
                            Catch ex As Exception

                            End Try
                            Return False
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Catch ex As Exception

            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' A keyed substitution cipher. The key stream is a decimal digest of a base string, the
    ''' version and the code word. The output characters come from a table of the rotations of
    ''' SourceCharsBase.
    ''' </summary>
    Public Class MyClsEncrypt
        Private _
            intCharKeyLen As Integer,
            intSourceTxtLen As Integer,
            intCodeWordLen As Integer,
            intCharCodeWordPos As Integer,
            strSourceChar As String,
            strCharCode As String,
            strCharSource As String,
            strCodeWordChar As String,
            strKeyChar As String,
            strResult As String,
            strCodeWordCharEncrypt As String

        ''' <summary>
        ''' Rows 1 through the length of SourceCharsBase are used and row 0 stays empty. The array's
        ''' upper bound of 97 limits that length to 97.
        ''' </summary>
        Private CodeWordMatrix(97) As String
        Public Sub New(strCodeWord As String, ByVal TopFourVersionInclude_v As String)
            strCodeWordChar = EncryptCode(CodeWordBase & TopFourVersionInclude_v & strCodeWord)


            strSourceChar = SourceCharsBase
            Dim intPrev As Integer = 1

            intCodeWordLen = Len(strSourceChar)
            CodeWordMatrix(1) = strSourceChar
            ' Each row is the previous row rotated left by one. For a source of "ABC", the rows
            ' are "ABC", "BCA" and "CAB".
            For intI As Integer = 2 To intCodeWordLen
                strCharCode = Left(CodeWordMatrix(intPrev), 1)
                strCharSource = Right(CodeWordMatrix(intPrev), intCodeWordLen - 1)
                CodeWordMatrix(intI) = strCharSource & strCharCode
                intPrev = intPrev + 1
            Next
        End Sub
        ''' <summary>
        ''' Hashes the UTF-8 bytes with MD5 and appends each byte in decimal with no padding, so
        ''' byte 7 adds "7" and byte 200 adds "200". The result holds only digits.
        ''' </summary>
        Public Shared Function EncryptCode(strEncrypted As String) As String
            Dim c As MD5CryptoServiceProvider
            Dim hash() As Byte
            Dim ue As UTF8Encoding
            c = New MD5CryptoServiceProvider()
            ue = New UTF8Encoding()
            Dim hashValue As Byte
            Dim sHash As String = ""
            hash = c.ComputeHash(ue.GetBytes(strEncrypted))
            For Each hashValue In hash
                sHash = sHash & hashValue.ToString
            Next
            Return DeEnscriptionString(sHash)
        End Function
        Private Shared Function DeEnscriptionString(ByVal encryptStr As String) As String

            Dim ch As Char
            Dim iascii As Integer
            Dim de As String = ""
            For i As Integer = 0 To encryptStr.Length - 1
                ch = System.Convert.ToChar(encryptStr.Substring(i, 1))
                iascii = Asc(ch)

                ' This rotates letters by 13 within their case and leaves any other character
                ' unchanged, so the digit strings built above pass through as they are.
                If ((iascii >= AscW("a"c)) And (iascii <= AscW("m"c))) Then
                    iascii = iascii + 13
                ElseIf ((iascii >= AscW("n"c)) And (iascii <= AscW("z"c))) Then
                    iascii = iascii - 13
                ElseIf ((iascii >= AscW("A"c)) And (iascii <= AscW("M"c))) Then
                    iascii = iascii + 13
                ElseIf ((iascii >= AscW("N"c)) And (iascii <= AscW("Z"c))) Then
                    iascii = iascii - 13
                End If

                de = de & ChrW(iascii)
            Next
            Return de
        End Function
        ''' <summary>
        ''' For each input character at position p in the source alphabet, the method finds the row
        ''' whose character at p equals the current key character and emits that row's first
        ''' character. The key position wraps back to 1 after the last key character.
        ''' </summary>
        Public Function Encrypt(strEncrypted As String) As String
            Dim strInputChar As String
            Try
                Dim strReturnX As String = strEncrypted
                intSourceTxtLen = strEncrypted.Length
                intCharKeyLen = strCodeWordChar.Length
                strResult = "" : strCodeWordCharEncrypt = ""
                Dim intKeyPos As Integer = 1
                For intI As Integer = 1 To intSourceTxtLen - 1
                    strInputChar = Mid(strReturnX, intI, 1)
                    ' If a character is not in the source alphabet, InStr returns 0, and Mid with
                    ' a start of 0 throws. The Catch then makes the whole result "".
                    intCharCodeWordPos = InStr(1, strSourceChar, strInputChar)
                    strKeyChar = Mid(strCodeWordChar, intKeyPos, 1)

                    For intJ As Integer = 1 To intCodeWordLen
                        ' If no row matches the key character, nothing is appended for this input
                        ' character.
                        If Mid(CodeWordMatrix(intJ), intCharCodeWordPos, 1) = strKeyChar Then
                            strCodeWordCharEncrypt = Left(CodeWordMatrix(intJ), 1)
                            strResult = strResult & strCodeWordCharEncrypt
                            Exit For
                        End If
                    Next
                    intKeyPos = intKeyPos + 1
                    If intKeyPos > intCharKeyLen Then intKeyPos = 1
                Next
                Return strResult
            Catch
                Return ""
            End Try

        End Function

    End Class

    Private Class TrialTracker
        ''' <summary>
        ''' These initializers run once, when the class is first used. So currentDateStr stays fixed
        ''' for the life of the process, and regkey is opened writable.
        ''' </summary>
        Private Shared _
                    firstDateStr As String,
                    storedDateStr As String,
                    currentDateStr As String = Today.ToString("yyyy-MM-dd"),
                    regkey As RegistryKey = RegistryKeys.UserRegistryRoot.CreateSubKey(DateCreateKey)
        Public Shared Function IsTrialExpired(numberOfDay As Byte) As Boolean

            If CInt(regkey.GetValue(DateCreateValue, 0)) = 1 Then Return True

            storedDateStr = regkey.GetValue(UsageTimeValue, "").ToString
            If storedDateStr = "" Then ' chưa có ngày đầu thì tạo ngày đầu
                ' On first use, the current date is stored with each character shifted by 5, and
                ' the full allowance counts as remaining.
                regkey.SetValue(UsageTimeValue, EnscriptionString(currentDateStr, 5))
                NumberOfUsedDay = numberOfDay
            Else
                Try
                    firstDateStr = DeEnscriptionString(storedDateStr, 5)
                    NumberOfUsedDay = GetDayUsed(numberOfDay, firstDateStr, currentDateStr)
                    ' Because the dates use the yyyy-MM-dd format, comparing them as strings
                    ' matches their date order. A current date earlier than the stored one also
                    ' marks the trial expired.
                    If NumberOfUsedDay <= 0 OrElse currentDateStr < firstDateStr Then
                        regkey.SetValue(DateCreateValue, 1)
                        Return True
                    End If
                Catch ex As Exception
                    ' A stored date that cannot be decoded or parsed is deleted, so the next call
                    ' stores the current date again.
                    regkey.DeleteValue(UsageTimeValue, False)
                End Try
            End If
            Return False
        End Function

        Private Shared Function GetDayUsed(numberOfDay As Byte, date1 As String, date2 As String) As Integer
            Dim d2 = Date.ParseExact(date1, "yyyy-MM-dd", Nothing)
            Dim d1 = Date.ParseExact(date2, "yyyy-MM-dd", Nothing)
            Dim dDif As TimeSpan
            dDif = d1.Subtract(d2)
            Dim dUsed = dDif.Days
            ' This gives the remaining days, floored at 0. With 20 allowed and 10 days elapsed, it
            ' returns 10. With 25 elapsed, it returns 0.
            If numberOfDay - dUsed <= 0 Then Return 0 _
            Else Return numberOfDay - dUsed
        End Function

        ''' <summary>
        ''' Adds the offset to each character code, wrapping values above 255 by subtracting 255. An
        ''' offset of 0 means 40, and any offset above 254 is capped at 254. With an offset of 5,
        ''' '2' (code 50) becomes code 55.
        ''' </summary>
        Private Shared Function EnscriptionString(ByRef instr As String, Optional ByRef offset As Short = 0) As String
            Dim ch As Char
            Dim strUTF8 As String = ""

            Dim intAsc As Integer

            For i As Integer = 1 To Len(instr)
                ch = Mid(instr, i, 1)

                intAsc = Asc(ch)

                If offset = 0 Then offset = 40
                If offset > 254 Then offset = 254

                intAsc += offset
                If intAsc > 255 Then
                    intAsc -= 255
                End If

                ch = Chr(intAsc)
                strUTF8 = strUTF8 & ch
            Next

            Return strUTF8
        End Function
        Private Shared Function DeEnscriptionString(ByRef instr As String, Optional ByRef offset As Short = 0) As String
            Dim ch As String
            Dim strUTF8 As String = ""
            Dim intAsc As Integer

            For i As Integer = 1 To Len(instr)
                ch = Mid(instr, i, 1)

                intAsc = Asc(ch)

                If offset = 0 Then offset = 40
                If offset > 254 Then offset = 254

                intAsc -= offset
                If intAsc < 0 Then intAsc += 255

                ch = Chr(intAsc)

                strUTF8 = strUTF8 & ch
            Next

            Return strUTF8
        End Function
    End Class

    ''' <summary>
    ''' Only the names of these members reach callers, through ToString in DetermineRegistered.
    ''' </summary>
    Public Enum EnumRegisterStatus As Integer
        Registered = 0
        Expired = 1
    End Enum

End Class
