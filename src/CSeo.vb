Imports System
Imports System.Text.Encoding
Imports 百度后台关键词挖掘工具.BaseFun

''' <summary>
''' Reads search result counts for a keyword. GetBaiduS1 falls back to GetBaiduS2, and the two flags
''' are exposed through the CheckS1 and CheckS2 properties.
''' </summary>
Public Class CSeo

    Public s1 As Boolean
    Public s2 As Boolean


    Public Property CheckS1() As Boolean
        Get
            Return s1
        End Get
        Set(ByVal Value As Boolean)
            s1 = Value
        End Set
    End Property

    Public Property CheckS2() As Boolean
        Get
            Return s2
        End Get
        Set(ByVal Value As Boolean)
            s2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Queries the search engine's public host with the keyword encoded as gb2312 and one result
    ''' per page. It cuts the count out of the result-count text, removes the approximate prefix and
    ''' thousands separators (so "约1,230" gives "1230"), and returns "-1" on an empty page or the
    ''' error page text.
    ''' </summary>
    Public Function GetBaiduS(ByVal q As String) As String
        On Error Resume Next
        Dim myStr As String
        Dim mystring As String
        Dim url As String
        url = "http://www.baidu.com/s?wd=" & System.Web.HttpUtility.UrlEncode(q, System.Text.Encoding.GetEncoding("gb2312")) & "&rn=1&tn=sogouie_dg"
        myStr = GetHttpPage(url, "gb2312")
        If myStr = "" Then
            GetBaiduS = "-1"
        Else
            If InStr(myStr, "访问出错了") <> 0 Then
                GetBaiduS = "-1"
            Else
                mystring = Trim(GetMemo(myStr, "找到相关结果", "个"))
                mystring = Replace(mystring, "约", "")
                mystring = Replace(mystring, ",", "")
                GetBaiduS = mystring
            End If
        End If
    End Function




    ''' <summary>
    ''' Tries the older "pages" count text first; if that does not give a positive number it tries
    ''' the "results" text. An empty page or the no-result text hands the keyword to GetBaiduS2.
    ''' </summary>
    Public Function GetBaiduS1(ByVal q As String) As String
        On Error Resume Next
        Dim myStr As String
        Dim mystring As String
        Dim url As String
        url = "http://202.108.22.5/s?wd=" & System.Web.HttpUtility.UrlEncode(q, System.Text.Encoding.GetEncoding("gb2312")) & "&rn=1&tn=sogouie_dg"
        myStr = GetHttpPage(url, "gb2312")
        If myStr = "" Then
            GetBaiduS1 = GetBaiduS2(q)
        Else
            If InStr(myStr, "抱歉，没有找到与") <> 0 Then
                GetBaiduS1 = GetBaiduS2(q)
                Exit Function
            Else
                mystring = Trim(GetMemo(myStr, "找到相关网页", "篇"))
                mystring = Replace(mystring, "约", "")
                mystring = Replace(mystring, ",", "")
                If Checknum(mystring) = False Then
                    mystring = Trim(GetMemo(myStr, "找到相关结果", "个"))
                    mystring = Replace(mystring, "约", "")
                    mystring = Replace(mystring, ",", "")
                End If
                GetBaiduS1 = mystring
            End If
        End If
    End Function

    ''' <summary>
    ''' Last step of the fallback chain: it parses the same way as GetBaiduS1 but returns "0"
    ''' instead of delegating, and it clears s2 first.
    ''' </summary>
    Public Function GetBaiduS2(ByVal q As String) As String
        On Error Resume Next
        s2 = False
        Dim myStr As String
        Dim mystring As String
        Dim url As String
        url = "http://119.75.213.61/s?wd=" & System.Web.HttpUtility.UrlEncode(q, System.Text.Encoding.GetEncoding("gb2312")) & "&rn=1&tn=sogouie_dg"
        myStr = GetHttpPage(url, "gb2312")
        If myStr = "" Then
            GetBaiduS2 = "0"
        Else
            If InStr(myStr, "抱歉，没有找到与") <> 0 Then
                GetBaiduS2 = "0"
                Exit Function
            Else
                mystring = Trim(GetMemo(myStr, "找到相关网页", "篇"))
                mystring = Replace(mystring, "约", "")
                mystring = Replace(mystring, ",", "")
                If Checknum(mystring) = False Then
                    mystring = Trim(GetMemo(myStr, "找到相关结果", "个"))
                    mystring = Replace(mystring, "约", "")
                    mystring = Replace(mystring, ",", "")
                End If
                GetBaiduS2 = mystring
            End If
        End If
    End Function

    ''' <summary>
    ''' False for a blank value, "0" or anything that is not numeric; this is what makes GetBaiduS1
    ''' and GetBaiduS2 fall back to the second count text.
    ''' </summary>
    Private Function Checknum(ByVal v As String) As Boolean
        If Trim(v) = "" Or Trim(v) = "0" Or Not IsNumeric(v) Then
            Return False
        Else
            Return True
        End If
    End Function

End Class
