Imports 百度后台关键词挖掘工具

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class FrmMainTests

    <Fact>
    Public Sub QueryListsEachKeywordWithItsCount()
        listcontent.Clear()
        ' The blank line is skipped, so only two items appear. Each item is the keyword, a tab and
        ' the count, added to both the shared listcontent (cleared first) and the list box.
        ' Requests go to a fixed address, not the host name.
        Using server As New PageServer("<p>百度为您找到相关网页约1,230篇</p>"), frm As New FrmMain
            frm.Show()
            frm.txtKws.Text = "手机" & vbCrLf & vbCrLf & "phone case"
            frm.btnQuery.PerformClick()
            Dim expected() As String = {"手机" & vbTab & "1230", "phone case" & vbTab & "1230"}
            Assert.Equal(expected, listcontent.ToArray)
            Assert.Equal(expected, frm.lstResult.Items.Cast(Of String).ToArray)
            Assert.Equal({"202.108.22.5", "202.108.22.5"}, server.Hosts.ToArray)
        End Using
    End Sub

End Class
