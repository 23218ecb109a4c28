' Decides at startup whether the application is registered, still in its trial, or expired, using
' values kept under the current user's registry. DetermineRegistered opens the registration key
' into the shared ObjRK. Registered then splits the stored code into four five-character groups
' and recomputes the last group with MyClsEncrypt; a match clears the trial markers. Otherwise
' MyClsDetermineExpired tracks an encoded first-run date and a lasting expired flag, and passes
' its remaining-day count back through the shared byteRemainDays. WriteRegisterCode stores a name
' and code, and VerifyCodeFromSever asks a web page whether the stored code is still valid, wiping
' it if not.
Imports Microsoft.Win32
Imports System.Net
Imports System.Text
Imports System.Security.Cryptography
Public Class MyClsDetermineRegister
    ''' <summary>
    ''' Their names are returned as strings from DetermineRegistered, alongside a plain day count.
    ''' </summary>
    Public Enum EnumRegisterStatus As Integer
        Registered = 0
        Expired = 1
    End Enum
    ''' <summary>
    ''' DetermineRegistered opens this key read-only, and GetRegName and GetRegCodeValue read
    ''' through it, so they find nothing until that call has run.
    ''' </summary>
    Private Shared ObjRK As RegistryKey
#Region "解密软件是否过期"
    ''' <summary>
    ''' Days left in the trial, written by MyClsDetermineExpired.IsExpired and returned as text
    ''' while the trial is still open.
    ''' </summary>
    Private Shared byteRemainDays As Integer
    ''' <summary>
    ''' Returns "Registered", "Expired" or the remaining trial days as a number string, so callers
    ''' must tell a status name from digits.
    ''' </summary>
    Public Shared Function DetermineRegistered() As String
        ' Only the part of the title before the first "-" goes into the key path; if the key is
        ' absent, OpenSubKey gives Nothing and the getters below fall into their Catch.
        ObjRK = Registry.CurrentUser.OpenSubKey("Software\" + My.Application.Info.CompanyName + "\" + My.Application.Info.Title.Split("-")(0).ToString().Trim())
        If Registered() = True Then
            DeleteExprie()
            '已注册
            Return EnumRegisterStatus.Registered.ToString()
        Else
            ' The trial length passed here is 20 days.
            If MyClsDetermineExpired.IsExpired(20) = True Then
                MessageBox.Show("软件已过期，将跳转至官方网站！", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Try
                    ' Opening the site may fail; that is ignored and the expired result still
                    ' stands.
                    Process.Start(SoftwareInfo.CompanyURL)
                Catch
                End Try
                Return EnumRegisterStatus.Expired.ToString()
            Else
                Return byteRemainDays.ToString()
            End If
        End If
    End Function
#End Region
#Region "获取用户信息"
    Public Shared Function GetRegName() As String
        Try
            ' A missing key or value raises an exception here, which becomes an empty name.
            Return ObjRK.GetValue("Name").ToString()
        Catch
            Return ""
        End Try
    End Function

    Private Shared Function GetRegCodeValue() As String
        Try
            ' A missing key makes ObjRK Nothing, and the resulting exception yields an empty code.
            Return ObjRK.GetValue("CodeValue", "").ToString()
        Catch
            Return ""
        End Try
    End Function
#End Region
#Region "验证注册表、验证注册码"

    ''' <summary>
    ''' Registered fills this, and GetRegisterCode and VerifyCodeFromSever read it again, so
    ''' Registered must run before either uses it.
    ''' </summary>
    Private Shared strCodeValue As String
    Private Shared Function Registered() As Boolean
        Dim strName As String = GetRegName()
        strCodeValue = GetRegCodeValue()
        ' If either value is empty, the install counts as unregistered and no decryption takes
        ' place.
        If strCodeValue = "" OrElse strName = "" Then
            Return False
        Else
            Dim RandomCodeWord As String
            Dim Encrypted_Identity_Value As String
            Dim Encrypted_First_Value As String
            Dim Encrypted_ReCode_Value As String
            Try
                ' The code is read as four five-character groups at indexes 0, 6, 12 and 18,
                ' skipping the characters at 5, 11 and 17; a code shorter than 23 characters
                ' throws and counts as unregistered.
                RandomCodeWord = strCodeValue.Substring(0, 5)
                Encrypted_Identity_Value = strCodeValue.Substring(6, 5)
                Encrypted_First_Value = strCodeValue.Substring(12, 5)
                Encrypted_ReCode_Value = strCodeValue.Substring(18, 5)
            Catch
                Return False
            End Try
            ' The key combines the first two groups with the first four characters of the product
            ' version, binding the code to that version prefix; the third group is the plaintext.
            Dim strWriteCode As String = GetRegisterCode(RandomCodeWord + Encrypted_Identity_Value + SoftwareInfo.ProductVersion.Substring(0, 4), Encrypted_First_Value)
            ' The install is registered only when the recomputed code equals the fourth group
            ' exactly.
            If Encrypted_ReCode_Value <> strWriteCode Then
                Return False
            End If
            Return True
        End If
    End Function
    Private Shared Function GetRegisterCode(ByVal strCodeWord As String, ByVal strValue As String) As String
        Dim MyClsEncrypt As New MyClsEncrypt(strCodeWord, SoftwareInfo.ProductVersion.Substring(0, 4))
        ' Appends the first character of the stored code to the plaintext before encrypting, and
        ' upper-cases the result so it can be compared with the stored group.
        Return MyClsEncrypt.Encrypt(strValue + strCodeValue(0)).ToUpper()
    End Function
    ''' <summary>
    ''' 清除已过期标记
    ''' </summary>
    Private Shared Sub DeleteExprie()
        Try
            ' OpenSubKey("") with True reopens the same key for writing; any failure is swallowed
            ' and the markers stay in place.
            Dim SoftVersion = Module_Variable.SoftPrivacyMainKey.OpenSubKey("", True)
            ' Passing False means a missing value raises no error.
            SoftVersion.DeleteValue("Isexpired", False)
            SoftVersion.DeleteValue("StartDay", False)
        Catch

        End Try
    End Sub
    ''' <summary>
    '''  写激活码
    ''' </summary>
    Public Shared Function WriteRegisterCode(ByVal CodeValue As String, ByVal UserName As String) As Boolean

        Dim saveReg As RegistryKey
        Try
            ' CreateSubKey opens the key for writing and creates it first if it is absent.
            saveReg = Registry.CurrentUser.CreateSubKey("Software\" + My.Application.Info.CompanyName + "\" + My.Application.Info.Title)
            Application.DoEvents()
            saveReg.SetValue("CodeValue", CodeValue)
            saveReg.SetValue("Name", UserName)
            ' Any registry failure returns False instead of raising.
            Return True
        Catch
            Return False
        End Try
    End Function
#End Region
    ''' <summary>
    ''' 用于加密注册信息
    ''' </summary>
    Public Class MyClsEncrypt
#Region "加密类"

        ''' <summary>
        ''' These hold the lengths of the key, the input and the character table, and the 1-based
        ''' position of the current input character in the table.
        ''' </summary>
        Private LCW As Integer
        Private LS2E As Integer
        Private LAM As Integer
        Private MP As Integer

        Private Matrix, mov1, mov2 As String

        Private CodeWord As String
        Private CWL As String
        Private EncryptedString As String

        Private EncryptedLetter As String

        ''' <summary>
        ''' Rows 1 through LAM hold rotations of Matrix; index 0 is never filled.
        ''' </summary>
        Private strCryptMatrix(119) As String

        Public Sub New(ByVal strCodeWord As String, ByVal TopFourVersionInclude_v As String)
            ' The key is the MD5-then-ROT13 digest of the version prefix followed by the code
            ' word.
            CodeWord = EncryptCode("℃" + TopFourVersionInclude_v + strCodeWord)
            ' Character table; input characters are looked up by their position in it.
            Matrix = "QWERTYUIOPASDFGHJKLZXCVBNMaqwsxedcrfvtgbyhnujmikolpQWERTYUIOPASDFGHJKLZXCVBNM1234567890№*()<>;:^&%$£@!+-][}{#~=,.`'|/_-"
            Dim x As Integer = 1
            LAM = Len(Matrix)
            strCryptMatrix(1) = Matrix
            ' Each row is the previous row rotated left by one, so row i starts with the i-th
            ' character of Matrix; for a table "ABC" the rows would be "ABC", "BCA" and "CAB".
            For i = 2 To LAM '生成移位表
                mov1 = Left(strCryptMatrix(x), 1)
                mov2 = Right(strCryptMatrix(x), LAM - 1)
                strCryptMatrix(i) = mov2 + mov1
                x = x + 1
            Next
        End Sub
        ''' <summary>
        '''  MD5 Then ROT13
        ''' </summary>
        Public Shared Function EncryptCode(ByVal strEncrypted As String) As String
            Dim objMD5 As New MD5CryptoServiceProvider() '使用MD5加密 
            Dim objEncoding As New UTF8Encoding()
            Dim strEncryptCode As String = ""
            Dim bytes As Byte
            ' Each digest byte is appended as unpadded decimal text, so bytes 7 and 200 give
            ' "7200" and the length varies.
            Dim result As Byte() = objMD5.ComputeHash(objEncoding.GetBytes(strEncrypted))
            For Each bytes In result
                strEncryptCode += bytes.ToString()
            Next
            Return ROT13Encode(strEncryptCode) 'ROT13加密
        End Function

        Private Shared Function ROT13Encode(ByVal InputText As String) As String
            Dim x As Integer, AscCode As Integer
            Dim szRET As String = ""
            For x = 0 To InputText.Length - 1
                AscCode = Asc(Convert.ToChar(InputText.Substring(x, 1)))
                ' Letters shift by 13 within their case: 'a' (97) becomes 'n' (110) and 'N' (78)
                ' becomes 'A' (65); other characters pass through unchanged.
                If (AscCode >= 97 And AscCode <= 109) Then
                    AscCode = AscCode + 13
                ElseIf (AscCode >= 110 And AscCode <= 122) Then
                    AscCode = AscCode - 13
                ElseIf (AscCode >= 65 And AscCode <= 77) Then
                    AscCode = AscCode + 13
                ElseIf (AscCode >= 78 And AscCode <= 90) Then
                    AscCode = AscCode - 13
                End If
                szRET = szRET + ChrW(AscCode)
            Next
            Return szRET
        End Function

        Public Function Encrypt(ByVal strEncrypted As String) As String
            Dim M2E As String = strEncrypted
            Try


                Dim x, r, i As Integer
                Dim mov As String
                LS2E = strEncrypted.Length
                LCW = CodeWord.Length
                EncryptedLetter = ""
                EncryptedString = ""
                r = 1
                ' The loop runs to LS2E - 1, so the final input character produces no output; with
                ' a 6-character input, 5 are encrypted.
                For x = 1 To LS2E - 1 '执行加密
                    mov = Mid(M2E, x, 1)
                    ' InStr returns 0 for a character missing from Matrix; Mid with a start of 0
                    ' then throws, and the whole result becomes "".
                    MP = InStr(1, Matrix, mov)
                    CWL = Mid(CodeWord, r, 1)
                    ' Finds the row whose character at position MP equals the key character and
                    ' emits that row's first character; if no row matches, nothing is added for
                    ' that input character.
                    For i = 1 To LAM
                        If Mid(strCryptMatrix(i), MP, 1) = CWL Then
                            EncryptedLetter = Left(strCryptMatrix(i), 1)
                            EncryptedString = EncryptedString + EncryptedLetter
                            Exit For
                        End If
                    Next
                    r = r + 1
                    ' The key position wraps, so with a 3-character key r runs 1, 2, 3, 1, 2.
                    If r > LCW Then r = 1
                Next
                Return EncryptedString
            Catch
                Return ""
            End Try
        End Function
#End Region

    End Class
#Region "软件是否过期 According time"

    ''' <summary>
    ''' 表示算法是否过期
    ''' </summary>
    Private Class MyClsDetermineExpired

        Private Shared strStartDay As String
        Private Shared EncryptedStartDay As String
        ''' <summary>
        ''' Set once when the class first loads, so a process running past midnight keeps the
        ''' earlier date.
        ''' </summary>
        Private Shared strNowDay As String = Today.ToString("yyyy-MM-dd")
        ''' <summary>
        ''' CreateSubKey("") returns a writable handle to the key itself.
        ''' </summary>
        Private Shared SoftVersion As RegistryKey = Module_Variable.SoftPrivacyMainKey.CreateSubKey("")

        Public Shared Function IsExpired(ByVal ExpiredDays As Byte) As Boolean
            ' This flag stays set until DeleteExprie clears it after registration.
            If CInt(SoftVersion.GetValue("Isexpired", 0)) = 1 Then Return True '已过期，直到注册后才能取消
            EncryptedStartDay = SoftVersion.GetValue("StartDay", "").ToString()
            If EncryptedStartDay = "" Then
                ' On first run, today's date is stored encoded with depth 5 and the full period is
                ' granted.
                SoftVersion.SetValue("StartDay", Encode(strNowDay, 5))
                byteRemainDays = ExpiredDays
            Else '已存在首次开始时间
                Try
                    strStartDay = Decode(EncryptedStartDay, 5)
                    byteRemainDays = RemainDays(ExpiredDays, strStartDay, strNowDay)
                    ' Strings in yyyy-MM-dd form compare in date order, so this also catches a
                    ' clock set earlier than the stored start.
                    If byteRemainDays <= 0 OrElse strNowDay < strStartDay Then
                        SoftVersion.SetValue("Isexpired", 1)
                        Return True '超期当前系统时间小于已标记时间时，已过期
                    End If
                Catch ex As Exception
                    ' An unreadable start date is removed, so the next call starts a new trial;
                    ' this call returns False.
                    SoftVersion.DeleteValue("StartDay", False)
                End Try

            End If
            Return False
        End Function

        Private Shared Function RemainDays(ByVal ExpiredDays As Byte, ByVal StartDay As String, ByVal NowDay As String) As Integer
            Dim dateStart As DateTime = DateTime.ParseExact(StartDay, "yyyy-MM-dd", Nothing)
            Dim dateNow As DateTime = DateTime.ParseExact(NowDay, "yyyy-MM-dd", Nothing)
            Dim span1 As Integer = dateNow.Subtract(dateStart).Days
            ' The result floors at 0: with 20 days, 5 elapsed gives 15 and 25 elapsed gives 0.
            If ExpiredDays - span1 <= 0 Then Return 0 Else Return ExpiredDays - span1
        End Function
        'Encode 函数
        Private Shared Function Encode(ByRef Data As String, Optional ByRef Depth As Short = 0) As String
            Dim SingleCharacter As String
            Dim x, ASCCode As Integer
            Dim OutString As String = ""
            ' Each character code is shifted up by Depth and wraps past 255, so with depth 5 code
            ' 50 becomes 55 and code 252 becomes 2; a depth of 0 becomes 40 and values above 254
            ' are capped.
            For x = 1 To Len(Data)
                SingleCharacter = Mid(Data, x, 1)
                ASCCode = Asc(SingleCharacter)
                If Depth = 0 Then Depth = 40
                If Depth > 254 Then Depth = 254
                ASCCode = ASCCode + Depth
                If ASCCode > 255 Then ASCCode = ASCCode - 255
                SingleCharacter = Chr(ASCCode)
                OutString = OutString & SingleCharacter
            Next x
            Encode = OutString
        End Function
        'Decode 函数
        Private Shared Function Decode(ByRef Data As String, Optional ByRef Depth As Short = 0) As String
            Dim SingleCharacter As String
            Dim x, ASCCode As Integer
            Dim OutString As String = ""
            ' Reverses Encode: with depth 5, code 2 becomes -3 and wraps back to 252.
            For x = 1 To Len(Data)
                SingleCharacter = Mid(Data, x, 1)
                ASCCode = Asc(SingleCharacter)
                If Depth = 0 Then Depth = 40
                If Depth > 254 Then Depth = 254
                ASCCode = ASCCode - Depth
                If ASCCode < 0 Then ASCCode = ASCCode + 255
                SingleCharacter = Chr(ASCCode)
                OutString = OutString + SingleCharacter
            Next x
            Decode = OutString
        End Function

    End Class

#End Region
#Region "校验码是否已失效"
    ''' <summary>
    ''' Returns False only when the server reports the code as invalid; any network or parsing
    ''' error, or an unregistered install, gives True.
    ''' </summary>
    Public Shared Function VerifyCodeFromSever() As Boolean
        If Registered() Then
            Try
                Dim WebClientDecode As New WebClient
                Dim CurrentSoftVersion As String = SoftwareInfo.ProductVersion.Substring(0, 4).Replace(".", "").Remove(0, 1)
                ' Sends the digest of the stored code rather than the code itself; Registered has
                ' just set strCodeValue.
                Dim CurrentRegCode As String = MyClsEncrypt.EncryptCode(strCodeValue)
                Dim result As String = WebClientDecode.DownloadString(SoftwareInfo.CompanyURL + "/Check.aspx?SoftVersion=" + CurrentSoftVersion + "&RegCode=" + CurrentRegCode)
                If result.Contains("CodeResult") Then
                    Try
                        ' Expects a reply in which the text after the first "-" is "False", such
                        ' as "CodeResult-False"; a reply with no dash throws, and the error is
                        ' ignored.
                        If result.Split("-")(1).Trim() = "False" Then
                            '失效
                            Try
                                ' Invalidation marks the install expired, drops the start date and
                                ' deletes the stored name and code, so the next
                                ' DetermineRegistered finds neither.
                                Dim SoftVersion = Module_Variable.SoftPrivacyMainKey.OpenSubKey("", True)
                                SoftVersion.DeleteValue("StartDay", False)
                                SoftVersion.SetValue("Isexpired", 1)
                                ' This local ObjRK hides the shared one and is opened writable,
                                ' which DeleteValue needs.
                                Dim ObjRK = Registry.CurrentUser.OpenSubKey("Software\" + My.Application.Info.CompanyName + "\" + My.Application.Info.Title, True)
                                ObjRK.DeleteValue("Name")
                                ObjRK.DeleteValue("CodeValue")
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
#End Region
End Class
