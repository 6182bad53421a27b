Imports Mafia

Public Class VoteTests

    ''' <summary>
    ''' A vote raises the votee's VoteQuantity, adds the voter to VotedBy in the order the votes
    ''' came, and sets the voter's Voter column. With overvote confirmation on, Alice's second vote
    ''' shows one OK box and moves her vote: Bob goes from 2 to 1 and Dave from 0 to 1.
    ''' </summary>
    <Fact>
    Public Sub VotesAreCountedAndASecondVoteMoves()
        Dim form As frmMain = StartWith("Alice", "Bob", "Carol", "Dave", "Eve")
        Choose(form, "Alice", "Bob") : form.btnVote.PerformClick()
        Assert.Equal("Alice's vote on Bob has been added.", form.statusLabel.Text)
        Choose(form, "Carol", "Bob") : form.btnVote.PerformClick()
        Assert.Equal(2, Row(form, "Bob")("VoteQuantity"))
        Assert.Equal("Alice, Carol", Row(form, "Bob")("VotedBy"))
        Assert.Equal("Bob", Row(form, "Alice")("Voter"))

        form.chkConfirmOvervote.Checked = True
        Using replies As New Replies(MsgBoxResult.Ok)
            Choose(form, "Alice", "Dave") : form.btnVote.PerformClick()
            Assert.Equal({"Alice has already voted for Bob but will unvote and vote Dave instead."}, replies.Messages)
        End Using
        Assert.Equal(1, Row(form, "Bob")("VoteQuantity"))
        Assert.Equal("Carol", Row(form, "Bob")("VotedBy"))
        Assert.Equal(1, Row(form, "Dave")("VoteQuantity"))
        Assert.Equal("Alice", Row(form, "Dave")("VotedBy"))
        Assert.Equal("Dave", Row(form, "Alice")("Voter"))
        form.Close()
    End Sub

    ''' <summary>
    ''' Among four players, the third vote on Bob brings the lynch prompt at L-0, and No keeps all
    ''' three votes. Carol voting Bob again leaves the count at 3 and asks again; Yes to the kill
    ''' but No to the delete keeps Bob.
    ''' </summary>
    <Fact>
    Public Sub AMajorityOffersTheLynchThenKillsAndGoesToNight()
        Dim form As frmMain = StartWith("Alice", "Bob", "Carol", "Dave")
        Choose(form, "Alice", "Bob") : form.btnVote.PerformClick()
        Choose(form, "Carol", "Bob") : form.btnVote.PerformClick()
        Using replies As New Replies(MsgBoxResult.No)
            Choose(form, "Dave", "Bob") : form.btnVote.PerformClick()
            Assert.Equal({"We have a lynch. Player Bob is at L-0. Would you like to kill this player now?"}, replies.Messages)
        End Using
        Assert.Equal(3, Row(form, "Bob")("VoteQuantity"))

        Choose(form, "Bob", "Alice") : form.btnVote.PerformClick()
        Using replies As New Replies(MsgBoxResult.Yes, MsgBoxResult.No)
            Choose(form, "Carol", "Bob") : form.btnVote.PerformClick()
            Assert.Equal({"We have a lynch. Player Bob is at L-0. Would you like to kill this player now?", "Do you really want to delete Bob?"}, replies.Messages)
        End Using
        Assert.Equal(4, Players(form).Length)
        Assert.Equal(3, Row(form, "Bob")("VoteQuantity"))
        Assert.Equal("Carol's vote on Bob has been added.", form.statusLabel.Text)

        ' Only two boxes come, the lynch prompt and the delete confirmation, since a third would
        ' be cancelled and counted. The move to Night after the kill asks nothing here, yet it
        ' sets every VoteQuantity to 0.
        Using replies As New Replies(MsgBoxResult.Yes, MsgBoxResult.Yes)
            Choose(form, "Alice", "Bob") : form.btnVote.PerformClick()
            Assert.Equal(2, replies.Messages.Count)
        End Using
        Assert.Equal({"Alice", "Carol", "Dave"}, Players(form))
        Assert.All(form.MafiaDataSet.Players.Rows.Cast(Of DataRow)(), Sub(r) Assert.Equal(0, r("VoteQuantity")))
        Assert.Equal("Went to Night!", form.statusLabel.Text)
        form.Close()
    End Sub

    ''' <summary>
    ''' With no voter chosen, the vote is refused with a message and neither player gets a vote.
    ''' </summary>
    <Fact>
    Public Sub VoteWithNoVoterChosenSaysSo()
        Dim form As frmMain = StartWith("Alice", "Bob")
        form.lbVoter.SelectedIndex = -1
        Using replies As New Replies(MsgBoxResult.Ok)
            form.btnVote.PerformClick()
            Assert.Equal({"Please choose a player to vote for the votee."}, replies.Messages)
        End Using
        Assert.Equal(0, Row(form, "Alice")("VoteQuantity"))
        Assert.Equal(0, Row(form, "Bob")("VoteQuantity"))
        form.Close()
    End Sub

    ''' <summary>
    ''' Unvoting Alice takes her name from Bob's VotedBy and clears her Voter column. Unvoting Carol
    ''' then brings Bob to 0 and an empty VotedBy.
    ''' </summary>
    <Fact>
    Public Sub UnvoteTakesTheVoteOff()
        Dim form As frmMain = StartWith("Alice", "Bob", "Carol", "Dave", "Eve")
        Choose(form, "Alice", "Bob") : form.btnVote.PerformClick()
        Choose(form, "Carol", "Bob") : form.btnVote.PerformClick()
        Choose(form, "Alice", "Bob") : form.btnUnvote.PerformClick()
        Assert.Equal(1, Row(form, "Bob")("VoteQuantity"))
        Assert.Equal("Carol", Row(form, "Bob")("VotedBy"))
        Assert.Equal("", Row(form, "Alice")("Voter"))
        Assert.Equal("Bob's vote by Alice has been removed.", form.statusLabel.Text)

        Choose(form, "Carol", "Bob") : form.btnUnvote.PerformClick()
        Assert.Equal(0, Row(form, "Bob")("VoteQuantity"))
        Assert.Equal("", Row(form, "Bob")("VotedBy"))
        form.Close()
    End Sub

    ''' <summary>
    ''' Carol has no votes, so the first unvote is refused. With no voter chosen, the unvote on Bob
    ''' asks for a correct voter. Neither changes Alice's vote or the status set by her vote.
    ''' </summary>
    <Fact>
    Public Sub UnvoteWithNoVotesOrTheWrongVoterSaysSo()
        Dim form As frmMain = StartWith("Alice", "Bob", "Carol")
        Choose(form, "Alice", "Bob") : form.btnVote.PerformClick()
        Using replies As New Replies(MsgBoxResult.Ok, MsgBoxResult.Ok)
            Choose(form, "Alice", "Carol") : form.btnUnvote.PerformClick()
            form.lbVoter.SelectedIndex = -1
            form.lbVotee.SelectedIndex = form.lbVotee.FindStringExact("Bob")
            form.btnUnvote.PerformClick()
            Assert.Equal({"Cannot unvote as there are no votes on current player", "Please choose a correct Voter for that Votee"}, replies.Messages)
        End Using
        Assert.Equal(1, Row(form, "Bob")("VoteQuantity"))
        Assert.Equal("Bob", Row(form, "Alice")("Voter"))
        Assert.Equal("Alice's vote on Bob has been added.", form.statusLabel.Text)
        form.Close()
    End Sub
End Class
