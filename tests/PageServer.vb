Imports System.Net
Imports System.Text

''' <summary>
''' Serves the page a test gives, in gb2312, on this machine, and is made the default proxy, so the
''' search engine's host and fixed addresses are never called. Hosts holds each host asked for.
''' </summary>
Public Class PageServer
    Implements IDisposable

    Public Const Port As Integer = 18181
    Public Page As String
    Public Hosts As New List(Of String)
    Private listener As New HttpListener

    Public Sub New(ByVal text As String)
        Page = text
        listener.Prefixes.Add("http://*:" & Port & "/")
        listener.Start()
        listener.BeginGetContext(AddressOf Answer, Nothing)
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", Port)
    End Sub

    Private Sub Answer(ByVal ar As IAsyncResult)
        Dim ctx As HttpListenerContext
        Try
            ctx = listener.EndGetContext(ar)
            listener.BeginGetContext(AddressOf Answer, Nothing)
        Catch ex As Exception
            Exit Sub
        End Try
        SyncLock Hosts
            Hosts.Add(ctx.Request.Url.Host)
        End SyncLock
        Dim bytes() As Byte = Encoding.GetEncoding("gb2312").GetBytes(Page)
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
    End Sub

End Class
