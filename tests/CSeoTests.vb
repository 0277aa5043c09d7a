Imports System.Net
Imports 百度后台关键词挖掘工具

Public Class CSeoTests

    <Fact>
    Public Sub GetBaiduSReadsTheResultCountOrMinusOneOnTheErrorPage()
        Using server As New PageServer("百度为您找到相关结果约1,230个")
            Assert.Equal("1230", New CSeo().GetBaiduS("手机"))
            server.Page = "<title>访问出错了</title>"
            Assert.Equal("-1", New CSeo().GetBaiduS("手机"))
            Assert.Equal({"www.baidu.com", "www.baidu.com"}, server.Hosts.ToArray)
            WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", PageServer.Port + 1)
            Assert.Equal("-1", New CSeo().GetBaiduS("手机"))
        End Using
    End Sub

    <Fact>
    Public Sub GetBaiduS1ReadsPagesFirstThenResults()
        Using server As New PageServer("找到相关网页约2,001篇，找到相关结果约7个")
            ' The 网页 count wins even when a 结果 count follows it. Only a 网页 count of 0 lets the 结果
            ' count through, giving "1234567".
            Assert.Equal("2001", New CSeo().GetBaiduS1("手机"))
            server.Page = "找到相关网页约0篇，找到相关结果约1,234,567个"
            Assert.Equal("1234567", New CSeo().GetBaiduS1("手机"))
        End Using
    End Sub

    <Fact>
    Public Sub NoResultTextFallsBackToGetBaiduS2()
        Using server As New PageServer("抱歉，没有找到与 zzzz 相关的网页。")
            Dim seo As New CSeo
            seo.CheckS2 = True
            ' With CheckS2 set, the no-result text leads to a request to each of the two fixed
            ' addresses in turn. The result is "0", and CheckS2 ends up False.
            Assert.Equal("0", seo.GetBaiduS1("zzzz"))
            Assert.False(seo.CheckS2)
            Assert.Equal({"202.108.22.5", "119.75.213.61"}, server.Hosts.ToArray)
        End Using
    End Sub

End Class
