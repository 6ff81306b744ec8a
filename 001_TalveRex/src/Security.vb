Imports System.IO
Imports System.Web
Imports System.Web.Security
Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' Wraps MD5 hashing and DES encryption. Instance methods read the two key fields below, and each
''' key string also serves as the IV.
''' </summary>
Public Class Security

    ''' <summary>
    ''' 备用密钥，网站可在 appSettings 的 QueryStringKey、PassWordKey 中另设
    ''' </summary>
    Private _QueryStringKey As String = If(System.Web.Configuration.WebConfigurationManager.AppSettings("QueryStringKey"), "12345678")
    ''' <summary>
    ''' Each instance reads its keys from appSettings when constructed and falls back to the literal
    ''' when the entry is missing. DES needs exactly eight ASCII bytes, so a key of any other length
    ''' makes setting Key throw.
    ''' </summary>
    Private _PassWordKey As String = If(System.Web.Configuration.WebConfigurationManager.AppSettings("PassWordKey"), "87654321")

    ''' <summary>
    ''' MD5加密
    ''' </summary>
    ''' <param name="cleanString">需要加密的字符串</param>
    ''' <returns>加密后的字符串</returns>
    ''' <remarks>生成32位的MD5密码</remarks>
    Public Shared Function EncryptMD5(ByVal cleanString As String) As String
        ' UnicodeEncoding gives UTF-16 little-endian bytes, so the hash differs from one taken
        ' over UTF-8 or ASCII bytes of the same text.
        Dim clearBytes As [Byte]() = New UnicodeEncoding().GetBytes(cleanString)
        Dim hashedBytes As [Byte]() = (CType(CryptoConfig.CreateFromName("MD5"), HashAlgorithm)).ComputeHash(clearBytes)
        ' BitConverter.ToString writes uppercase hex pairs joined by hyphens, 47 characters for
        ' the 16-byte hash.
        Dim hashedString As String = BitConverter.ToString(hashedBytes)
        Return hashedString
    End Function

    Public Function EncryptDVbbsMD5(ByVal str As String, ByVal code As Integer) As String
        ' The helper returns 32 uppercase hex characters. Code 16 keeps the 16 lowercased
        ' characters starting at index 8, code 32 keeps all of them, and any other code returns a
        ' fixed string of 32 zeros.
        If code = 16 Then Return FormsAuthentication.HashPasswordForStoringInConfigFile(str, "MD5").ToLower.Substring(8, 16)
        If code = 32 Then Return FormsAuthentication.HashPasswordForStoringInConfigFile(str, "MD5").ToLower
        Return "00000000000000000000000000000000"
    End Function

    ''' <summary>
    ''' 加密URL中的参数 
    ''' </summary>
    ''' <param name="QueryString">需要参数</param>
    ''' <returns>加密后的已经Encode URL的参数</returns>
    ''' <remarks>加密URL参数中的敏感参数信息，防止URL传参中的暴力破解</remarks>
    Public Function EncryptQueryString(ByVal QueryString As String) As String
        ' Base64 output can contain +, / and =, so it is URL-encoded before going into a query
        ' string.
        Return HttpContext.Current.Server.UrlEncode(EncryptString(QueryString, _QueryStringKey))
    End Function

    ''' <summary>
    ''' 解密URL中的参数 
    ''' </summary>
    ''' <param name="QueryString">需要解密的URL参数</param>
    ''' <returns>未加密的Encode URL参数</returns>
    ''' <remarks>加密URL参数中的敏感参数信息，防止URL传参中的暴力破解</remarks>
    Public Function DecryptQueryString(ByVal QueryString As String) As String
        ' No URL decoding happens here; the value must already be plain Base64.
        Return DecryptString(QueryString, _QueryStringKey)
    End Function

    ''' <summary>
    ''' 加密密码
    ''' </summary>
    ''' <param name="PassWord">需要加密的密码</param>
    ''' <returns>加密的密码</returns>
    ''' <remarks>作为服务器端登陆密码使用，加密密码信息，安全可靠</remarks>
    Public Function EncryptPassWord(ByVal PassWord As String) As String
        Return EncryptString(PassWord, _PassWordKey)
    End Function

    ''' <summary>
    ''' 解密密码
    ''' </summary>
    ''' <param name="PassWord">密文</param>
    ''' <returns>解密的密码</returns>
    ''' <remarks>作为服务器端登陆密码使用，加密密码信息，安全可靠</remarks>
    Function DecryptPassWord(ByVal PassWord As String) As String
        Return DecryptString(PassWord, _PassWordKey)
    End Function

    ''' <summary> 
    ''' DES加密 
    ''' </summary> 
    ''' <param name="pToEncrypt">待加密的字符串</param> 
    ''' <param name="sKey">密钥，8字节</param> 
    ''' <returns>加密后的BASE64编码文本</returns> 
    ''' <remarks>适用于SQLSERVER数据库的DES加密 TripleDES</remarks> 
    Public Function Encrypt(ByVal pToEncrypt As [String], ByVal sKey As [String]) As [String]

        Dim des As New DESCryptoServiceProvider
        '把字符串放入byte数组
        Dim inputByteArray As Byte()

        ' Encrypt and Decrypt use Encoding.Default text and hex output, while EncryptString and
        ' DecryptString use UTF-8 and Base64. The output of one pair cannot be read by the other.
        inputByteArray = (Encoding.Default.GetBytes(pToEncrypt))

        '建立加密对象的密钥和偏移量，用于使加密后的数据可以被解密 
        des.Key = ASCIIEncoding.ASCII.GetBytes(sKey)
        des.IV = ASCIIEncoding.ASCII.GetBytes(sKey)

        Dim ms As New System.IO.MemoryStream
        Dim cs As New CryptoStream(ms, des.CreateEncryptor, CryptoStreamMode.Write)

        cs.Write(inputByteArray, 0, inputByteArray.Length)
        cs.FlushFinalBlock()

        Dim b As Byte
        Dim ret As StringBuilder = New StringBuilder
        For Each b In ms.ToArray
            ' Each cipher byte becomes two uppercase hex digits, so 10 becomes 0A.
            ret.AppendFormat("{0:X2}", b)
        Next

        Return ret.ToString()

    End Function

    ''' <summary> 
    ''' DES解密 
    ''' </summary> 
    ''' <param name="pToDecrypt">待解密的字符串</param> 
    ''' <param name="sKey">密钥，8字节，和加密时的密钥匹配</param> 
    ''' <returns>解密后的字符串</returns> 
    Public Function Decrypt(ByVal pToDecrypt As [String], ByVal sKey As [String]) As [String]

        Dim des As New DESCryptoServiceProvider

        '把字符串放入byte数组 
        Dim inputByteArray(pToDecrypt.Length / 2 - 1) As Byte
        Dim x, i As Integer
        For x = 0 To pToDecrypt.Length / 2 - 1
            i = Convert.ToInt32(pToDecrypt.Substring(x * 2, 2), 16)
            inputByteArray(x) = CType(i, Byte)
        Next

        '建立加密对象的密钥和偏移量，此值重要，不能修改 
        des.Key = ASCIIEncoding.ASCII.GetBytes(sKey)
        des.IV = ASCIIEncoding.ASCII.GetBytes(sKey)
        Dim ms As New System.IO.MemoryStream
        Dim cs As New CryptoStream(ms, des.CreateDecryptor, CryptoStreamMode.Write)
        cs.Write(inputByteArray, 0, inputByteArray.Length)
        cs.FlushFinalBlock()
        Return System.Text.Encoding.Default.GetString(ms.ToArray)

    End Function

    ''' <summary>
    ''' 密码匹配校验
    ''' </summary>
    ''' <param name="EnString">密文密码</param>
    ''' <param name="FoString">明文密码</param>
    ''' <param name="Mode">密码匹配的类型 1:表示QueryString密码验证 2:表示PassWord密码校验</param>
    ''' <returns>TRUE:通过;FALSE:不通过;</returns>
    Public Function ValidateString(ByVal EnString As String, ByVal FoString As String, ByVal Mode As Integer) As Boolean
        ' Modes other than 1 and 2 fall out of the Select and return False. Input that is not
        ' Base64 throws FormatException instead of returning False.
        Select Case Mode
            Case 1
                If DecryptString(EnString, _QueryStringKey) = FoString.ToString Then Return True Else Return False
            Case 2
                If DecryptString(EnString, _PassWordKey) = FoString.ToString Then Return True Else Return False
        End Select
    End Function

    Public Function EncryptString(ByVal Value As String, ByVal sKey As String) As String
        Dim DES As New DESCryptoServiceProvider
        Dim Buff() As Byte

        Dim Transform As ICryptoTransform
        Dim CryptStream As CryptoStream

        DES.Key = ASCIIEncoding.ASCII.GetBytes(sKey)
        DES.IV = ASCIIEncoding.ASCII.GetBytes(sKey)

        ' DESCryptoServiceProvider defaults to CBC mode with PKCS7 padding, so output grows to the
        ' next multiple of 8 bytes. 5 input bytes become 8 bytes and 12 Base64 characters; 8 bytes
        ' become 16 and 24.
        Transform = DES.CreateEncryptor(DES.Key, DES.IV)
        Buff = Encoding.UTF8.GetBytes(Value)
        Dim Stream As New IO.MemoryStream
        CryptStream = New CryptoStream(Stream, Transform, CryptoStreamMode.Write)
        CryptStream.Write(Buff, 0, Buff.Length)
        ' FlushFinalBlock writes the padded last block before the stream is read; ToArray still
        ' works on the closed MemoryStream.
        CryptStream.FlushFinalBlock()
        CryptStream.Close()
        Return Convert.ToBase64String(Stream.ToArray)
    End Function

    Public Function DecryptString(ByVal Value As String, ByVal sKey As String) As String
        Dim DES As New DESCryptoServiceProvider

        Dim Buff() As Byte

        Dim Transform As ICryptoTransform
        Dim CryptStream As CryptoStream

        DES.Key = ASCIIEncoding.ASCII.GetBytes(sKey)
        DES.IV = ASCIIEncoding.ASCII.GetBytes(sKey)

        Transform = DES.CreateDecryptor(DES.Key, DES.IV)
        ' Input that is not Base64 throws FormatException here. A wrong key or altered text can
        ' make FlushFinalBlock throw CryptographicException.
        Buff = Convert.FromBase64String(Value)
        Dim Stream As New IO.MemoryStream
        CryptStream = New CryptoStream(Stream, Transform, CryptoStreamMode.Write)
        CryptStream.Write(Buff, 0, Buff.Length)
        CryptStream.FlushFinalBlock()
        CryptStream.Close()
        Return Encoding.UTF8.GetString(Stream.ToArray)
    End Function


End Class
