Imports Mafia

Public Class NightAndProxyTests

    ''' <summary>
    ''' Find looks the row up by the table's primary key, here the player's name, and returns that
    ''' row's Proxy column.
    ''' </summary>
    Private Shared Function Proxy(ByVal form As frmMain, ByVal player As String) As Object
        Return form.MafiaDataSet.Proxy.Rows.Find(player)("Proxy")
    End Function

    ''' <summary>
    ''' Night asks two questions in order: whether to clear the votes, then whether to clear the
    ''' proxies. No to the first keeps Bob's vote; Yes then No clears the votes but keeps Alice's
    ''' proxy to Carol; Yes and Yes clears the proxy too.
    ''' </summary>
    <Fact>
    Public Sub NightClearsVotesAndProxiesOnlyWhenAgreed()
        Dim form As frmMain = StartWith("Alice", "Bob", "Carol")
        form.chkProxyVoting.Checked = True
        ' Carol as voter and Alice as votee records Carol in Alice's Proxy column, as the check
        ' below shows.
        Choose(form, "Carol", "Alice") : form.btnProxy.PerformClick()
        Choose(form, "Alice", "Bob") : form.btnVote.PerformClick()

        Using New Replies(MsgBoxResult.No)
            form.btnNight.PerformClick()
        End Using
        Assert.Equal(1, Row(form, "Bob")("VoteQuantity"))

        Using replies As New Replies(MsgBoxResult.Yes, MsgBoxResult.No)
            form.btnNight.PerformClick()
            Assert.Equal({"Do you really want to go to Night? All votes will be cleared!", "Do you want to clear all proxies?"}, replies.Messages)
        End Using
        Assert.Equal(0, Row(form, "Bob")("VoteQuantity"))
        Assert.Equal("", Row(form, "Bob")("VotedBy"))
        Assert.Equal("", Row(form, "Alice")("Voter"))
        Assert.Equal("Carol", Proxy(form, "Alice"))

        Using New Replies(MsgBoxResult.Yes, MsgBoxResult.Yes)
            form.btnNight.PerformClick()
        End Using
        Assert.Equal("", Proxy(form, "Alice"))
        Assert.Equal("Went to Night!", form.statusLabel.Text)
        form.Close()
    End Sub

    ''' <summary>
    ''' Bob's proxy is Carol, so unproxying Bob with Alice chosen asks before going on. No leaves
    ''' the proxy and sets the Unproxy failed status; clicking again and answering Yes clears it
    ''' even though Alice is not the current proxy.
    ''' </summary>
    <Fact>
    Public Sub ProxiesAreSetClearedAndClearedAll()
        Dim form As frmMain = StartWith("Alice", "Bob", "Carol")
        form.chkProxyVoting.Checked = True
        Choose(form, "Carol", "Alice") : form.btnProxy.PerformClick()
        Choose(form, "Carol", "Bob") : form.btnProxy.PerformClick()
        Assert.Equal("Carol", Proxy(form, "Alice"))

        Choose(form, "Carol", "Alice") : form.btnUnproxy.PerformClick()
        Assert.Equal("", Proxy(form, "Alice"))

        Using replies As New Replies(MsgBoxResult.No, MsgBoxResult.Yes)
            Choose(form, "Alice", "Bob") : form.btnUnproxy.PerformClick()
            Assert.Equal("Unproxy failed!", form.statusLabel.Text)
            Assert.Equal("Carol", Proxy(form, "Bob"))
            form.btnUnproxy.PerformClick()
            Assert.Equal("Current Proxy is Carol and selected Proxy is Alice. Do you still want to continue?", replies.Messages(0))
        End Using
        ' Alice's proxy was cleared earlier, so after the forced unproxy no row keeps a non-empty
        ' proxy.
        Assert.Equal(0, form.MafiaDataSet.Proxy.Select("Proxy <> ''").Length)

        Choose(form, "Alice", "Bob") : form.btnProxy.PerformClick()
        Using New Replies(MsgBoxResult.Yes)
            form.btnClearProxies.PerformClick()
        End Using
        Assert.Equal("", Proxy(form, "Bob"))
        form.Close()
    End Sub

    ''' <summary>
    ''' Carol holds Alice's proxy. The first Yes deletes Carol, and the second removes the proxies
    ''' held by her, which leaves Alice's empty.
    ''' </summary>
    <Fact>
    Public Sub KillingAPlayerCanClearTheProxiesTheyHeld()
        Dim form As frmMain = StartWith("Alice", "Bob", "Carol")
        form.chkProxyVoting.Checked = True
        Choose(form, "Carol", "Alice") : form.btnProxy.PerformClick()
        Using replies As New Replies(MsgBoxResult.Yes, MsgBoxResult.Yes)
            form.lbVotee.SelectedIndex = form.lbVotee.FindStringExact("Carol")
            form.btnKillPlayer.PerformClick()
            Assert.Equal({"Do you really want to delete Carol?", "Do you want to remove this all votes proxied to this player?"}, replies.Messages)
        End Using
        Assert.Equal({"Alice", "Bob"}, Players(form))
        Assert.Equal(2, form.gridPlayers.Rows.Count)
        Assert.Equal("", Proxy(form, "Alice"))
        form.Close()
    End Sub

    <Fact>
    Public Sub TheProxyOptionShowsAndHidesTheProxiesTabAndButtons()
        Dim form As frmMain = StartWith("Alice")
        form.chkProxyVoting.Checked = True
        Assert.Contains(form.tabProxies, form.tabGrids.TabPages.Cast(Of TabPage)())
        Assert.True(form.btnProxy.Visible AndAlso form.btnUnproxy.Visible AndAlso form.btnClearProxies.Enabled)

        form.chkProxyVoting.Checked = False
        Assert.DoesNotContain(form.tabProxies, form.tabGrids.TabPages.Cast(Of TabPage)())
        Assert.False(form.btnProxy.Visible OrElse form.btnUnproxy.Visible OrElse form.btnClearProxies.Enabled)

        form.chkProxyVoting.Checked = True
        ' Two pages after checking the box again shows that the Proxies tab is added back once,
        ' not twice.
        Assert.Equal(2, form.tabGrids.TabPages.Count)
        form.Close()
    End Sub
End Class
