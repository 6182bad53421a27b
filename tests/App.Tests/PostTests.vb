Imports Mafia

Public Class PostTests

    ''' <summary>
    ''' With five players the post asks for 3 votes to lynch, and L-n is the number of votes still
    ''' needed: Bob with 2 votes is L-1 and Eve with 1 is L-2. Bob and Eve are listed as not voting
    ''' because only Alice, Carol and Dave cast votes.
    ''' </summary>
    <Fact>
    Public Sub ThePostCountsVotesAndListsThoseNotVoting()
        Dim form As frmMain = StartWith("Alice", "Bob", "Carol", "Dave", "Eve")
        Choose(form, "Alice", "Bob") : form.btnVote.PerformClick()
        Choose(form, "Carol", "Bob") : form.btnVote.PerformClick()
        Choose(form, "Dave", "Eve") : form.btnVote.PerformClick()
        form.btnGeneratePost.PerformClick()
        Assert.Equal({"[b]Official Vote Count[/b]",
                      "[i]Players needed to lynch: 3[/i]",
                      "",
                      "[b]Bob[/b] - 2 - Alice, Carol - (L-1)",
                      "[b]Eve[/b] - 1 - Dave - (L-2)",
                      "",
                      "Players not voting: Bob, Eve"}, form.txtPost.Lines)
        Assert.Equal("Post generated!", form.statusLabel.Text)

        form.btnCopy.PerformClick()
        Assert.Equal(form.txtPost.Text, Clipboard.GetText())

        form.chkLargeTitle.Checked = True
        form.btnGeneratePost.PerformClick()
        Assert.Equal("[size=7][b]Official Vote Count[/b][/size]", form.txtPost.Lines(0))
        form.Close()
    End Sub

    ''' <summary>
    ''' With no votes the post is title, lynch line and two empty lines, so Skip(4) begins at the
    ''' not voting line. With one vote, Skip(3) begins at the vote line. Alice's vote is starred
    ''' because she has a proxy.
    ''' </summary>
    <Fact>
    Public Sub WithProxiesThePostMarksProxiedVotesAndListsTheProxies()
        Dim form As frmMain = StartWith("Alice", "Bob", "Carol")
        form.chkProxyVoting.Checked = True
        form.btnGeneratePost.PerformClick()
        Assert.Equal({"Players not voting: Alice, Bob, Carol", "", "[i]Current Proxy List[/i]", "No current proxies"}, form.txtPost.Lines.Skip(4))

        Choose(form, "Carol", "Alice") : form.btnProxy.PerformClick()
        Choose(form, "Alice", "Bob") : form.btnVote.PerformClick()
        form.btnGeneratePost.PerformClick()
        Assert.Equal({"[b]Bob[/b] - 1 - Alice* - (L-1)",
                      "",
                      "Players not voting: Bob, Carol",
                      "",
                      "[i]Current Proxy List[/i]",
                      "Alice* has proxied to Carol"}, form.txtPost.Lines.Skip(3))
        form.Close()
    End Sub
End Class
