Imports System.IO
Imports 百度后台关键词挖掘工具

Public Class IniTests

    <Fact>
    Public Sub WriteINIThenGetINIGivesTheValueBack()
        Dim file As String = Path.Combine(Path.GetTempPath, "挖掘.ini")
        ' WriteINI returns nonzero on success. Writing SoftName again replaces its value. Section
        ' and key lookups ignore case, and a missing key or section gives the default passed in.
        Assert.NotEqual(0L, WriteINI("setup", "SoftName", "关键词", file))
        WriteINI("setup", "SoftUrl", "http://a.example", file)
        WriteINI("setup", "SoftName", "工具", file)
        Assert.Equal("工具", GetINI("SETUP", "softname", "", file))
        Assert.Equal("http://a.example", GetINI("setup", "SoftUrl", "", file))
        Assert.Equal("none", GetINI("setup", "SoftKey", "none", file))
        Assert.Equal("none", GetINI("other", "SoftName", "none", file))
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub InitSoftReadsSetupIniOrKeepsDefaults()
        Dim file As String = Path.Combine(Application.StartupPath, "setup.ini")
        ' The spaces around "=" in "SoftName = 挖掘" must be trimmed. Once the file is deleted, a
        ' second InitSoft must return to the built-in defaults rather than keep the values just
        ' read.
        IO.File.WriteAllText(file, "[setup]" & vbLf & "SoftName = 挖掘" & vbLf & "SoftUrl=http://b.example" & vbLf)
        InitSoft()
        IO.File.Delete(file)
        Assert.Equal("挖掘", SoftName)
        Assert.Equal("http://b.example", SoftUrl)
        InitSoft()
        Assert.Equal("星辰", SoftName)
        Assert.Equal("http://tool.ralvitro.example", SoftUrl)
    End Sub

End Class
