Imports Mafia

Public Class PlayerTests

    ''' <summary>
    ''' Bob is entered twice: the second insert fails and sets the Insert failed status, and the
    ''' list comes out in alphabetical order, not in the order entered. Start does not clear the
    ''' database, so the players are still listed after the restart.
    ''' </summary>
    <Fact>
    Public Sub AddedPlayersAreListedOnceAndStayAfterARestart()
        Dim form As frmMain = StartWith("Bob", "Alice", "Bob")
        Assert.Equal({"Alice", "Bob"}, Players(form))
        Assert.Equal(2, form.gridPlayers.Rows.Count)
        Assert.Equal(2, form.MafiaDataSet.Proxy.Rows.Count)
        Assert.Equal("Insert failed", form.statusLabel.Text)
        form.Close()

        form = Start()
        Assert.Equal({"Alice", "Bob"}, Players(form))
        form.Close()
    End Sub

    ''' <summary>
    ''' The Replies is made before the click, so its timer runs inside the dialog's modal loop and
    ''' the action fills the text box and presses OK or Cancel there. The caller disposes of the
    ''' returned Replies once the click has returned.
    ''' </summary>
    Private Shared Function AddMultiple(ByVal form As frmMain, ByVal names As String, ByVal ok As Boolean) As Replies
        Dim replies As New Replies(New Action(Of Form)(
            Sub(window)
                Dim dialog As dlgMultipleUsers = CType(window, dlgMultipleUsers)
                dialog.txtPlayers.Text = names
                If ok Then dialog.OK_Button.PerformClick() Else dialog.Cancel_Button.PerformClick()
            End Sub))
        form.ToolStripMenuItem1.PerformClick()
        Return replies
    End Function

    <Fact>
    Public Sub AddMultiplePlayersAddsEachNewNameOnce()
        Dim form As frmMain = StartWith("Bob")
        ' The text has an empty line, the existing Bob and a padded Alice. The dialog trims each
        ' line and skips empty ones, and Bob's duplicate insert fails without a message, so three
        ' players result.
        AddMultiple(form, "Carol" & vbNewLine & vbNewLine & "Bob" & vbNewLine & " Alice ", True).Dispose()
        Assert.Equal({"Alice", "Bob", "Carol"}, Players(form))
        Assert.Equal(3, form.MafiaDataSet.Proxy.Rows.Count)
        Assert.Equal(3, form.lbGSPlayers.Items.Count)

        ' Cancel adds nothing, so Dave never appears.
        AddMultiple(form, "Dave", False).Dispose()
        Assert.Equal({"Alice", "Bob", "Carol"}, Players(form))
        form.Close()
    End Sub

    ''' <summary>
    ''' Kill with No asks once and removes nobody. Delete with Yes removes Alice and takes her vote
    ''' off Bob, which drops him from 2 votes (Alice, Carol) to 1 (Carol), and it clears Dave's vote
    ''' on Alice.
    ''' </summary>
    <Fact>
    Public Sub RemovingAPlayerIsConfirmedAndTakesTheirVotesOff()
        Dim form As frmMain = StartWith("Alice", "Bob", "Carol", "Dave", "Eve")
        Choose(form, "Alice", "Bob") : form.btnVote.PerformClick()
        Choose(form, "Carol", "Bob") : form.btnVote.PerformClick()
        Choose(form, "Dave", "Alice") : form.btnVote.PerformClick()

        form.lbVotee.SelectedIndex = form.lbVotee.FindStringExact("Alice")
        Using replies As New Replies(MsgBoxResult.No)
            form.btnKillPlayer.PerformClick()
            Assert.Equal({"Do you really want to delete Alice?"}, replies.Messages)
        End Using
        Assert.Equal(5, Players(form).Length)

        form.tabMain.SelectedTab = form.tabSetup
        form.lbVotee.SelectedIndex = form.lbVotee.FindStringExact("Alice")
        Using New Replies(MsgBoxResult.Yes)
            form.btnDelPlayer.PerformClick()
        End Using
        Assert.Equal({"Bob", "Carol", "Dave", "Eve"}, Players(form))
        Assert.Equal(1, Row(form, "Bob")("VoteQuantity"))
        Assert.Equal("Carol", Row(form, "Bob")("VotedBy"))
        Assert.Equal("", Row(form, "Dave")("Voter"))
        Assert.Equal(4, form.MafiaDataSet.Proxy.Rows.Count)
        form.Close()
    End Sub

    ''' <summary>
    ''' The last seven characters of the status text, once sorted, must read 1234567, so each of the
    ''' seven players gets a different number from 1 to 7.
    ''' </summary>
    <Fact>
    Public Sub RandomizingASevenPlayerGameNumbersEachPlayerOnce()
        Dim form As frmMain = StartWith("Alice", "Bob", "Carol", "Dave", "Eve", "Frank", "Grace")
        form.tabMain.SelectedTab = form.tabSetup
        form.rbC9.Checked = True
        form.btnRandomize.Enabled = True
        form.btnRandomize.Visible = True
        form.btnRandomize.PerformClick()
        Dim numbers As String = form.txtRandomizeStatus.Text.Substring(form.txtRandomizeStatus.Text.Length - 7)
        Assert.Equal("1234567", String.Concat(numbers.OrderBy(Function(c) c)))
        form.Close()
    End Sub
End Class
