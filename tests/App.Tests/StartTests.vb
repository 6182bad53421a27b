Imports Microsoft.Win32
Imports Mafia

Public Class StartTests

    ''' <summary>
    ''' Replies with no answers cancels and records any box, so the empty Messages shows that a
    ''' first run opens no message box.
    ''' </summary>
    <Fact>
    Public Sub FirstRunShowsAnEmptyGameWithNoMessage()
        Using replies As New Replies()
            Dim form As frmMain = StartFresh()
            Assert.Equal({"Votes", "Game Setup"}, form.tabMain.TabPages.Cast(Of TabPage)().Select(Function(p) p.Text))
            Assert.Empty(form.lbVotee.Items)
            Assert.False(form.chkProxyVoting.Checked)
            Assert.DoesNotContain(form.tabProxies, form.tabGrids.TabPages.Cast(Of TabPage)())
            Assert.Equal("", form.statusLabel.Text)
            form.Close()
            Assert.Empty(replies.Messages)
        End Using
    End Sub

    ''' <summary>
    ''' Start does not clear the options, so the three boxes, the Proxies tab, the proxy buttons and
    ''' the window size must come back from the previous run.
    ''' </summary>
    <Fact>
    Public Sub OptionsAndWindowSizeComeBackFromTheLastRun()
        Dim form As frmMain = StartFresh()
        form.chkProxyVoting.Checked = True
        form.chkLargeTitle.Checked = True
        form.chkConfirmOvervote.Checked = True
        form.Size = New Drawing.Size(900, 650)
        form.Close()

        form = Start()
        Assert.True(form.chkProxyVoting.Checked)
        Assert.True(form.chkLargeTitle.Checked)
        Assert.True(form.chkConfirmOvervote.Checked)
        Assert.Contains(form.tabProxies, form.tabGrids.TabPages.Cast(Of TabPage)())
        Assert.True(form.btnProxy.Enabled AndAlso form.btnUnproxy.Enabled AndAlso form.btnClearProxies.Enabled)
        Assert.Equal(New Drawing.Size(900, 650), form.Size)
        form.Close()
    End Sub
End Class
