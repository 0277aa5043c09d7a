' Stand-in for the search engine's result pages, for runs on this machine: the program reaches it
' as its proxy, and for /s it counts the lines of pages.txt that hold every word of wd.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web

Module Search

    Sub Main(ByVal args() As String)
        Dim port As String = "18080"
        If args.Length > 0 Then port = args(0)
        Dim gb As Encoding = Encoding.GetEncoding("gb2312")
        Dim pages() As String = File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "pages.txt"))
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://*:" & port & "/")
        listener.Start()
        Console.WriteLine("search stand-in on port " & port)
        Do
            Dim ctx As HttpListenerContext = listener.GetContext
            Dim page As String = "访问出错了"
            If ctx.Request.Url.AbsolutePath = "/s" Then
                Dim wd As String = HttpUtility.ParseQueryString(ctx.Request.Url.Query, gb)("wd")
                Dim n As Integer = CountPages(pages, wd)
                If n > 0 Then
                    page = "百度为您找到相关结果约" & n.ToString("#,0") & "个"
                Else
                    page = "抱歉，没有找到与" & ChrW(&H201C) & wd & ChrW(&H201D) & "相关的网页。"
                End If
            End If
            Dim bytes() As Byte = gb.GetBytes("<html><body>" & page & "</body></html>")
            ctx.Response.ContentType = "text/html; charset=gb2312"
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        Loop
    End Sub

    ' 含有 wd 每个词的行数
    Function CountPages(ByVal pages() As String, ByVal wd As String) As Integer
        Dim n As Integer = 0
        Dim words() As String = Split(Trim(wd), " ")
        For Each line As String In pages
            Dim all As Boolean = True
            For Each word As String In words
                If word <> "" And InStr(line, word, CompareMethod.Text) = 0 Then all = False
            Next
            If all Then n = n + 1
        Next
        Return n
    End Function

End Module
