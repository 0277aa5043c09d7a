''' <summary>
''' Main window, built in code: keywords one a line, a button that reads their result counts, and
''' the list of results.
''' </summary>
Public Class FrmMain
    Inherits Form

    Friend txtKws As New TextBox
    Friend WithEvents btnQuery As New Button
    Friend lstResult As New ListBox

    Public Sub New()
        Me.Text = SoftName & " " & ver
        Me.ClientSize = New Drawing.Size(540, 360)
        txtKws.Multiline = True
        txtKws.ScrollBars = ScrollBars.Vertical
        txtKws.SetBounds(10, 10, 200, 300)
        btnQuery.Text = "查询"
        btnQuery.SetBounds(10, 320, 200, 30)
        lstResult.SetBounds(220, 10, 310, 340)
        Me.Controls.AddRange(New Control() {txtKws, btnQuery, lstResult})
    End Sub

    ' 每行一个关键词，查询收录数
    Private Sub btnQuery_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnQuery.Click
        Dim seo As New CSeo
        Dim line As String
        For Each line In txtKws.Lines
            Dim kw As String = Trim(checkstrs(line))
            If kw <> "" Then
                Dim item As String = kw & vbTab & seo.GetBaiduS1(kw)
                listcontent.Add(item)
                lstResult.Items.Add(item)
            End If
        Next
    End Sub

End Class
