Imports System
Imports System.Runtime.InteropServices
Imports System.Diagnostics '   Process
Imports System.Text
Imports System.IO
Imports System.Net
Imports Microsoft.Win32

''' <summary>
''' Holds the shared state and helpers that the forms read and write directly. InitSoft and InitReg
''' fill the fields from setup.ini and the registry, SetRegUser writes the login fields back, and
''' the search code uses GetHttpPage and GetMemo to fetch pages and cut values out of them.
''' </summary>
Module BaseFun

    ''' <summary>
    ''' Subkey under HKEY_CURRENT_USER used by both InitReg and SetRegUser; each creates it when it
    ''' is missing.
    ''' </summary>
    Public RegPath As String = "Software\TaltaTix\Config"
#Region ""
    ''' <summary>
    ''' ANSI entry points; lpReturnedString must be a string already padded to nSize characters,
    ''' because the API writes into that buffer in place.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    Private Const EWX_LOGOFF As Short = 0
    Private Const EWX_SHUTDOWN As Short = 1
    Private Const EWX_REBOOT As Short = 2
    Private Const EWX_FORCE As Short = 4
    Private Declare Function ExitWindowsEx Lib "user32" (ByVal uFlags As Integer, ByVal dwReserved As Integer) As Integer

    ''' <summary>
    ''' Returns lpDefault when the section or key is missing; values longer than 255 characters come
    ''' back cut short, since the API fills at most nSize-1 characters and then a null.
    ''' </summary>
    Public Function GetINI(ByVal Section As String, ByVal AppName As String, ByVal lpDefault As String, ByVal FileName As String) As String
        ' A buffer of 256 spaces for the API to write into.
        Dim TempStr As String = Space(256)
        GetPrivateProfileString(Section, AppName, lpDefault, TempStr, Len(TempStr), FileName)
        ' The API ends the value with a null character, so the text before it is the result: value
        ' "abc" gives "abc" + null + spaces, InStr returns 4, and Left keeps 3 characters.
        GetINI = Left(TempStr, InStr(TempStr, vbNullChar) - 1)
    End Function
    ' 写初使化文件函数。 
    Public Function WriteINI(ByVal Section As String, ByVal AppName As String, ByVal lpDefault As String, ByVal FileName As String) As Long
        ' Despite its name, lpDefault is the value that gets stored; the call returns nonzero when
        ' the write succeeds.
        WriteINI = WritePrivateProfileString(Section, AppName, lpDefault, FileName)
    End Function
    ' 传入需要被写入的标准化文件名，函数用来创建或读取一个标部化的 ini 文件， 
#End Region


    Public BaseName As String = "百度后台关键词挖掘工具"
    Public SoftName As String = ""
    Public SoftKey As String = ""
    Public CurrentVer As String = "1.0"

    Public chkloginUrl As String = "http://203.0.113.10/softlogin/Fengchaokws_user.asp"
    Public chkloginUrl1 As String = "http://203.0.113.10/softlogin/Fengchaokws_user1.asp"



    Public isSetting As Boolean
    Public myConn As System.Data.OleDb.OleDbConnection
    Public IndexConn As System.Data.SqlClient.SqlConnection
    Public SSLConn As System.Data.SqlClient.SqlConnection
    Public RechaConn As System.Data.SqlClient.SqlConnection
    Public CheckConn As System.Data.SqlClient.SqlConnection
    Public HardCode As String
    Public ServerCode1 As String
    Public ServerCode0 As String

    Public NowHardCode1 As String
    Public NowHardCode0 As String

    Public isexit As Boolean
    Public maxIndex As Integer
    Public maxRank As Integer
    Public requpdate As Boolean

    Public chayun As String
    Public chayundate As String
    Public forbid As String

    Public isSB As Boolean

    Public ver As String
    Public remotever As String
    Public SoftUrl As String
    Public SoftInfo As String
    Public SoftHelpUrl As String
    Public SoftBuyUrl As String
    Public SoftPostUrl As String
    Public SoftVer As String

    Public adurl1 As String
    Public adurl2 As String

    Public maxyun As Integer
    Public regdate As String
    Public regqq As String
    Public expdate As String
    Public todaylogins As String
    Public hardcodes As String

    ''' <summary>
    ''' The setting_* fields hold every option as a string, including flags and numbers such as "0"
    ''' or "10"; InitReg fills them and SetRegUser persists the login-related ones.
    ''' </summary>
    Public setting_issave As String
    Public setting_autologin As String
    Public setting_htmlogin As String
    Public setting_user As String
    Public setting_pass As String
    Public setting_topnum As String
    Public setting_loginmode As String
    Public setting_index As String

    Public savepath As String
    Public savetype As String
    Public savemaxnum As String
    Public onlykws As String
    Public autoflush As String
    Public setting_autosave As String '0 无 1 批量挖掘 2 手工挖掘
    Public setting_autosavetype As String  '0 txt 1 excel 
    Public setting_autosavepath As String
    Public setting_autosavenum As String
    Public setting_trytime As String
    Public setting_autoscroll As String
    Public silentexit As Boolean
    Public TryLoginTime As Integer

    Public setting_setse As String

    ''' <summary>
    ''' Module-wide list shared by every caller, so all forms see the same contents.
    ''' </summary>
    Public listcontent As New List(Of String)


    ''' <summary>
    ''' Opens the Access database db.mdb in the program folder through the Jet provider; errors are
    ''' ignored, so after a failure myConn may be Nothing or closed, and callers must check it
    ''' before use.
    ''' </summary>
    Public Sub GetConnected()
        On Error Resume Next
        Dim connStr As String = "Provider = Microsoft.Jet.OLEDB.4.0; Data Source =" & Application.StartupPath & "\db.mdb"
        myConn = New System.Data.OleDb.OleDbConnection(connStr)
        myConn.Open()
    End Sub


    ''' <summary>
    ''' Queries WMI for network adapter settings and takes the MAC address of the first adapter with
    ''' IP enabled, for example "00:1A:2B:3C:4D:5E" becomes "00-1A-2B-3C-4D-5E"; the all-zero string
    ''' comes back when no such adapter exists.
    ''' </summary>
    Public Function GetMac() As String
        Dim objMc As New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration")
        Dim objMo As Object
        Dim sNic As String = "00-00-00-00-00-00"
        For Each objMo In objMc.GetInstances
            If objMo("IPEnabled") Then
                sNic = objMo.Properties("MACAddress").Value.ToString
                sNic = sNic.Replace(":", "-")
                Exit For
            End If
        Next
        Return sNic
    End Function


    ''' <summary>
    ''' Persists only the six login fields; the other settings written by InitReg are not updated
    ''' here, and any registry error is skipped silently.
    ''' </summary>
    Public Sub SetRegUser()
        On Error Resume Next
        Dim rgkey, theKey As RegistryKey
        theKey = Registry.CurrentUser
        ' Opening with write access is needed for SetValue; if the key is missing it is created
        ' and reopened.
        rgkey = theKey.OpenSubKey(RegPath, True)
        If rgkey Is Nothing Then
            theKey.CreateSubKey(RegPath)         '创建记录 
            rgkey = theKey.OpenSubKey(RegPath, True)
        End If
        rgkey.SetValue("setting_user", setting_user)
        ' The password is kept encrypted for the current user (DPAPI), not in clear text.
        rgkey.SetValue("setting_pass", Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(setting_pass), Nothing, DataProtectionScope.CurrentUser)))
        rgkey.SetValue("setting_htmlogin", setting_htmlogin)
        rgkey.SetValue("setting_issave", setting_issave)
        rgkey.SetValue("setting_autologin", setting_autologin)
        rgkey.SetValue("setting_loginmode", setting_loginmode)
        theKey.Close()
        rgkey.Close()
    End Sub


    ''' <summary>
    ''' Loads branding and link values from setup.ini in the program folder, putting in defaults
    ''' where a value is empty; SoftKey and SoftVer stay empty when they are absent.
    ''' </summary>
    Public Sub InitSoft()
        On Error Resume Next

        SoftInfo = "支持常规挖掘、批量挖掘、手工挖掘、多线程挖掘、云挖掘等多种长尾词挖掘方式，瞬间可挖掘成千上外的相关关键词，同时可显示关键词的百度指数、搜索量等。此外软件还提供强大的关键词辅助分析功能：关键词对比分析、关键词排名查询、关键词竞争度分析、百度热门关键词等。"

        Dim inifile As String = Application.StartupPath & "\setup.ini"

        SoftKey = GetINI("setup", "SoftKey", "", inifile)

        SoftName = GetINI("setup", "SoftName", "", inifile)
        ' GetINI never returns Nothing, so in practice only the empty-string test matters here.
        If SoftName Is Nothing Or SoftName = "" Then
            SoftName = "星辰"
        End If

        SoftUrl = GetINI("setup", "SoftUrl", "", inifile)
        SoftHelpUrl = GetINI("setup", "SoftHelpUrl", "", inifile)
        SoftBuyUrl = GetINI("setup", "SoftBuyUrl", "", inifile)
        SoftPostUrl = GetINI("setup", "SoftPostUrl", "", inifile)
        SoftVer = GetINI("setup", "SoftVer", "", inifile)


        If SoftUrl Is Nothing Or SoftUrl = "" Then
            SoftUrl = "http://tool.ralvitro.example"
        End If

        If SoftHelpUrl Is Nothing Or SoftHelpUrl = "" Then
            SoftHelpUrl = "http://tool.ralvitro.example/help.html"
        End If

        If SoftBuyUrl Is Nothing Or SoftBuyUrl = "" Then
            SoftBuyUrl = "http://tool.ralvitro.example/buy.html"
        End If

        If SoftPostUrl Is Nothing Or SoftPostUrl = "" Then
            SoftPostUrl = ""
        End If

    End Sub

    ''' <summary>
    ''' Loads the stored settings into the module fields. A value that is missing (GetValue gives
    ''' Nothing) is written back with its default, so after the first run the key holds every value;
    ''' a value stored as an empty string is kept as it is.
    ''' </summary>
    Public Sub InitReg()
        On Error Resume Next
        Dim rgkey, theKey As RegistryKey
        theKey = Registry.CurrentUser
        rgkey = theKey.OpenSubKey(RegPath, True)
        If rgkey Is Nothing Then
            theKey.CreateSubKey(RegPath)         '创建记录 
            rgkey = theKey.OpenSubKey(RegPath, True)
        End If


        ' The stored version is overwritten with CurrentVer on every start instead of being read.
        ver = CurrentVer
        rgkey.SetValue("ver", ver)
        forbid = rgkey.GetValue("forbid")
        If forbid Is Nothing Then
            forbid = ""
            rgkey.SetValue("forbid", "")
        End If
        setting_autologin = rgkey.GetValue("setting_autologin")
        If setting_autologin Is Nothing Then
            rgkey.SetValue("setting_autologin", "")
            setting_autologin = ""
        End If
        setting_issave = rgkey.GetValue("setting_issave")
        If setting_issave Is Nothing Then
            rgkey.SetValue("setting_issave", "")
            setting_issave = ""
        End If
        setting_htmlogin = rgkey.GetValue("setting_htmlogin")
        If setting_htmlogin Is Nothing Then
            rgkey.SetValue("setting_htmlogin", "")
            setting_htmlogin = ""
        End If
        setting_user = rgkey.GetValue("setting_user")
        If setting_user Is Nothing Then
            rgkey.SetValue("setting_user", "")
            setting_user = ""
        End If
        setting_pass = rgkey.GetValue("setting_pass")
        If setting_pass Is Nothing Then
            rgkey.SetValue("setting_pass", "")
            setting_pass = ""
        End If
        ' Decrypts what SetRegUser stored; a value that does not decrypt (an older clear-text one)
        ' is kept as it is.
        setting_pass = Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(setting_pass), Nothing, DataProtectionScope.CurrentUser))

        ' Defaults differ per setting: login mode "0", retry time "10", auto scroll "0", setse
        ' "1", index "0" and topnum "0"; the remaining ones default to an empty string.
        setting_loginmode = rgkey.GetValue("setting_loginmode")
        If setting_loginmode Is Nothing Then
            rgkey.SetValue("setting_loginmode", "0")
            setting_loginmode = "0"
        End If

        setting_trytime = rgkey.GetValue("setting_trytime")
        If setting_trytime Is Nothing Then
            rgkey.SetValue("setting_trytime", "10")
            setting_trytime = "10"
        End If


        setting_autoscroll = rgkey.GetValue("setting_autoscroll")
        If setting_autoscroll Is Nothing Then
            rgkey.SetValue("setting_autoscroll", "0")
            setting_autoscroll = "0"
        End If

        setting_setse = rgkey.GetValue("setting_setse")
        If setting_setse Is Nothing Then
            rgkey.SetValue("setting_setse", "1")
            setting_setse = "1"
        End If

        setting_index = rgkey.GetValue("setting_index")
        If setting_index Is Nothing Then
            rgkey.SetValue("setting_index", "0")
            setting_index = "0"
        End If

        setting_topnum = rgkey.GetValue("setting_topnum")
        If setting_topnum Is Nothing Then
            rgkey.SetValue("setting_topnum", "0")
            setting_topnum = "0"
        End If
        rgkey.Close()

    End Sub

    ' 抓取内容
    Public Function GetMemo(ByVal temp As String, ByVal firststr As String, ByVal endstr As String) As String
        ' Returns the text between the first firststr and the next endstr after it, or an empty
        ' string when either one is missing.
        On Error Resume Next

        Dim lastnum As Integer
        Dim firstnum As Integer
        Dim indexfind As Integer

        If InStr(temp, firststr) > 0 Then
            firstnum = InStr(temp, firststr)
            If firstnum = 0 Then
                GetMemo = ""
                Exit Function
            End If
            ' The search for endstr starts just past the marker, so an endstr inside firststr is
            ' not matched; for "a[12]b" with "[" and "]", firstnum is 2, indexfind 3, lastnum 5,
            ' and Mid takes 2 characters, giving "12".
            indexfind = firstnum + Len(firststr)
            lastnum = InStr(indexfind, temp, endstr)
            If lastnum = 0 Then
                GetMemo = ""
                Exit Function
            End If
            GetMemo = Mid(temp, indexfind, lastnum - indexfind)
        Else
            GetMemo = ""
        End If
    End Function

    ''' <summary>
    ''' Fetches a page directly with 5-second connect and read timeouts and decodes it using the
    ''' code page named by encode, for example "gb2312". On any failure it returns an empty string.
    ''' </summary>
    Public Function GetHttpPage(ByVal url As String, ByVal encode As String) As String
        Try
            '超时等待  
            Dim req1 As HttpWebRequest
            req1 = HttpWebRequest.Create(url)
            'Cookie域 
            '此处为发送包的头部信息
            req1.CookieContainer = New CookieContainer
            req1.Timeout = 5000
            req1.UserAgent = "Mozilla/5.0 (Windows; U; Windows NT 6.0; zh-CN; rv:1.9.0.3) Gecko/2008092417 Firefox/3.0.3 (.NET CLR 3.5.30729)"
            req1.ReadWriteTimeout = 5000
            '发送请求   
            Dim myWebStream As System.IO.Stream = req1.GetResponse.GetResponseStream
            Dim myStreamReader As New StreamReader(myWebStream, System.Text.Encoding.GetEncoding(encode))

            GetHttpPage = myStreamReader.ReadToEnd
            myStreamReader.Close()
        Catch ex As Exception
            GetHttpPage = ""

        End Try

    End Function



#Region ""
    '通过proxy读取网页 
    Public Function GetHttpProxy(ByVal url As String, ByVal encode As String, ByVal proxy As String) As String
        Dim req1 As HttpWebRequest
        Dim myWebStream As System.IO.Stream
        Dim myStreamReader As StreamReader
        Try
            req1 = HttpWebRequest.Create(url)
            'Cookie域 
            '此处为发送包的头部信息
            req1.CookieContainer = New CookieContainer

            req1.Proxy = New WebProxy(proxy.Split(":")(0), CInt(proxy.Split(":")(1)))

            req1.Timeout = 10000
            req1.ReadWriteTimeout = 10000
            req1.UserAgent = "Mozilla/5.0 (Windows; U; Windows NT 6.0; zh-CN; rv:1.9.0.3) Gecko/2008092417 Firefox/3.0.3 (.NET CLR 3.5.30729)"
            '发送请求   
            myWebStream = req1.GetResponse.GetResponseStream
            myStreamReader = New StreamReader(myWebStream, System.Text.Encoding.GetEncoding(encode))

            GetHttpProxy = myStreamReader.ReadToEnd
            myStreamReader.Close()
        Catch ex As Exception
            GetHttpProxy = ""
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Reads the whole file as raw bytes and decodes them with the system ANSI code page; an empty
    ''' name or any I/O error gives an empty string.
    ''' </summary>
    Public Function LoadFile(ByVal FileName As String) As String
        If FileName = "" Then
            LoadFile = ""
            Exit Function
        End If
        Try
            Dim bin() As Byte
            Dim s As IO.FileStream
            s = IO.File.Open(FileName, FileMode.Open, FileAccess.Read)
            ReDim bin(s.Length - 1)
            s.Read(bin, 0, s.Length)
            s.Close()
            LoadFile = New String(Encoding.Default.GetChars(bin))
        Catch ex As Exception
            LoadFile = ""
        End Try
    End Function

    ''' <summary>
    ''' Creates or overwrites the file with the text encoded in the system ANSI code page; an empty
    ''' name or any error returns without any signal to the caller.
    ''' </summary>
    Public Sub SaveToFile(ByRef Content As String, ByVal FileName As String)
        If FileName = "" Then
            Exit Sub
        End If
        Try
            Dim stream As IO.FileStream
            stream = IO.File.Create(FileName)

            Dim bytes() As Byte = Encoding.Default.GetBytes(Content)
            stream.Write(bytes, 0, bytes.Length)
            stream.Close()
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub


    '检测关键词中是否含有某个字符
    Public Function checkinkws(ByVal str1 As String, ByVal str2 As String) As Boolean
        Dim keyws() As String = Split(str1, vbCrLf)
        checkinkws = False
        Dim m As Integer
        For m = 0 To UBound(keyws)
            Dim kw As String = checkstrs(keyws(m))
            If kw <> "" Then
                If InStr(str2, kw) > 0 Then
                    checkinkws = True
                    Exit For
                End If
            End If
        Next
    End Function

    '检测是否关键词所有单词都在str2中
    Public Function checkinkws1(ByVal str1 As String, ByVal str2 As String) As Boolean
        Dim keyws() As String = Split(str1, vbCrLf)
        checkinkws1 = True
        Dim m As Integer
        For m = 0 To UBound(keyws)
            Dim kw As String = checkstrs(keyws(m))
            If kw <> "" Then
                If InStr(str2, kw) <= 0 Then
                    checkinkws1 = False
                    Exit For
                End If
            End If
        Next
    End Function




    ''' <summary>
    ''' Drops control characters, codes 0 to 31 such as tabs or stray carriage returns, so keywords
    ''' compare cleanly after splitting.
    ''' </summary>
    Public Function checkstrs(ByVal k As String) As String
        Dim result As String = ""
        Dim i As Integer
        For i = 1 To Len(k)
            Dim ch As String = Mid(k, i, 1)
            ' The >= 0 test keeps characters whose Asc code comes back negative, which double-byte
            ' characters can produce under a double-byte ANSI code page.
            If Not (Asc(ch) < 32 And Asc(ch) >= 0) Then
                result = result & ch
            End If
        Next
        Return result
    End Function


End Module
