Imports System.IO
Imports System.Net
Imports Microsoft.Win32
Imports 百度后台关键词挖掘工具

Public Class BaseFunTests

    <Fact>
    Public Sub GetMemoCutsBetweenMarkers()
        ' GetMemo gives the text between the first start marker and the next end marker. For
        ' "a[12]b[34]" that is "12", and the second pair is ignored. When either marker is missing
        ' it gives "".
        Assert.Equal("12", GetMemo("a[12]b[34]", "[", "]"))
        Assert.Equal("", GetMemo("a12]b", "[", "]"))
        Assert.Equal("", GetMemo("a[12b", "[", "]"))
    End Sub

    <Fact>
    Public Sub GetHttpPageDecodesGb2312AndGivesEmptyWhenClosed()
        Using server As New PageServer("找到相关结果约7个")
            ' each fetch gives its connection back, so a third one in a row still gets through
            For i As Integer = 1 To 3
                Assert.Equal("找到相关结果约7个", GetHttpPage("http://www.baidu.com/", "gb2312"))
            Next
            ' The default proxy now points at Port+1, where nothing listens, so the fetch fails
            ' and GetHttpPage is expected to return "" instead of throwing.
            WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", PageServer.Port + 1)
            Assert.Equal("", GetHttpPage("http://www.baidu.com/", "gb2312"))
        End Using
    End Sub

    <Fact>
    Public Sub GetHttpProxyFetchesThroughTheProxyItIsGiven()
        Using server As New PageServer("找到相关网页约5篇")
            ' The default proxy is broken on purpose, so the page can only arrive if GetHttpProxy
            ' uses the "host:port" proxy passed to it. Hosts shows it still asks for the original
            ' host.
            WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", PageServer.Port + 1)
            Assert.Equal("找到相关网页约5篇", GetHttpProxy("http://www.baidu.com/", "gb2312", "127.0.0.1:" & PageServer.Port))
            Assert.Equal({"www.baidu.com"}, server.Hosts.ToArray)
            ' A given proxy with no listener behind it gives "".
            Assert.Equal("", GetHttpProxy("http://www.baidu.com/", "gb2312", "127.0.0.1:" & (PageServer.Port + 1)))
        End Using
    End Sub

    <Fact>
    Public Sub SaveToFileThenLoadFileGivesTheTextBack()
        Dim file As String = Path.GetTempFileName
        Dim text As String = "关键词" & vbCrLf & "kw"
        ' GetTempFileName has already created the file, so SaveToFile must overwrite it. The CR LF
        ' inside the text must survive the round trip.
        SaveToFile(text, file)
        Assert.Equal(text, LoadFile(file))
        IO.File.Delete(file)
        ' An empty path makes LoadFile give "" rather than fail.
        Assert.Equal("", LoadFile(""))
    End Sub

    <Fact>
    Public Sub CheckinkwsMatchesAnyLineAndCheckinkws1EveryLine()
        ' The blank middle line must not count as a match in checkinkws, and checkinkws1 must not
        ' require it. The tab-joined line is met by "case" but not by "phone".
        Dim kws As String = "手机" & vbCrLf & vbCrLf & "ca" & vbTab & "se"
        Assert.True(checkinkws(kws, "phone case"))
        Assert.False(checkinkws(kws, "phone"))
        Assert.True(checkinkws1(kws, "手机 case"))
        Assert.False(checkinkws1(kws, "phone case"))
    End Sub

    <Fact>
    Public Sub GetMacGivesTheAddressOfAnAdapterThatIsUp()
        Dim mac As String = GetMac()
        Assert.Matches("^[0-9A-F]{2}(-[0-9A-F]{2}){5}$", mac)
        Assert.NotEqual("00-00-00-00-00-00", mac)
    End Sub

    <Fact>
    Public Sub InitRegWritesDefaultsAndReadsBackSetRegUser()
        ' The test points RegPath at its own key and removes it first, so InitReg starts from
        ' nothing and must write defaults. False lets the delete pass when the key is absent.
        RegPath = "Software\TaltaTix\Test"
        Registry.CurrentUser.DeleteSubKeyTree(RegPath, False)
        InitReg()
        Assert.Equal("10", setting_trytime)
        Assert.Equal("1", setting_setse)
        Assert.Equal("10", Registry.CurrentUser.OpenSubKey(RegPath).GetValue("setting_trytime"))
        ' a password stored in clear text before still reads
        Registry.CurrentUser.OpenSubKey(RegPath, True).SetValue("setting_pass", "pass1234")
        InitReg()
        Assert.Equal("pass1234", setting_pass)

        setting_user = "user1" : setting_pass = "pass1" : setting_htmlogin = "1"
        setting_issave = "1" : setting_autologin = "1" : setting_loginmode = "2"
        SetRegUser()
        ' SetRegUser stores the password so that "pass1" does not appear in the raw value. The
        ' fields are blanked before InitReg, so the values asserted next can only come from the
        ' registry.
        Assert.DoesNotContain("pass1", CStr(Registry.CurrentUser.OpenSubKey(RegPath).GetValue("setting_pass")))
        setting_user = "" : setting_pass = "" : setting_loginmode = ""
        InitReg()
        Assert.Equal({"user1", "pass1", "1", "1", "1", "2"}, {setting_user, setting_pass, setting_htmlogin, setting_issave, setting_autologin, setting_loginmode})
        Registry.CurrentUser.DeleteSubKeyTree(RegPath, False)
    End Sub

End Class
