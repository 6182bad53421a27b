' Runs a vote counter for a forum Mafia game, keeping each player's vote count, comma-separated
' voter list and proxy in a SQL Server Compact database reached through typed table adapters. Each
' handler changes rows through adapter queries and then calls RefreshDataset, which reloads the
' tables and rebuilds the voter list. A vote goes through btnVote_Click: it first calls Unvote to
' withdraw any earlier vote by the same voter, then appends the voter to the votee's list. When
' the votee reaches half the players plus one, it may call KillPlayer and GoToNight.
' btnGeneratePost reads the same rows to write a BBCode vote-count post, marking proxied voters
' with stars. Options are "0"/"1" strings under HKCU\SOFTWARE\MafiaVC, read in frmMain_Load and
' written through ChangeBoolOptionInReg, while window bounds go through SaveSetting and
' GetSetting.
Imports Microsoft.VisualBasic.Interaction
Imports Microsoft.Win32
Imports System.Data.SqlServerCe


Namespace Mafia
''' <summary>
''' Two list boxes drive every action: lbVotee is read after the Players table is refilled and names
''' the player acted on, while lbVoter is rebuilt from lbVotee's displayed names and names the
''' acting player. A player's voters are stored as one string joined with ", ", so each handler
''' splits on commas and trims before comparing names.
''' </summary>
Public Class frmMain
    ''' <summary>
    ''' Most vote reads and writes in this form go through this adapter's query methods, so changes
    ''' go straight to the database rather than through edits to the bound dataset.
    ''' </summary>
    Public mafiaTableAdapter As New Mafia.MafiaDataSetTableAdapters.PlayersTableAdapter
    ''' <summary>
    ''' Removing a TabPage from TabPages leaves the object alive, so holding this reference lets
    ''' chkProxyVoting_CheckedChanged add the same page back when proxy voting is turned on again.
    ''' </summary>
    Public tabPageCache As TabPage 'used to hold tabProxies if disabled

    ''' <summary>
    ''' The insert is skipped when lbVotee already lists the typed name. A new player gets a Players
    ''' row with a zero vote count and empty strings in the other fields, plus a matching Proxy row.
    ''' A failure only changes the status text, and RefreshDataset runs in every case so the lists
    ''' match the database.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If lbVotee.Items.Contains(txtPlayerName.Text) = False Then
            Try
                mafiaTableAdapter.AddPlayer(txtPlayerName.Text, "", 0, "")
                ProxyTableAdapter.AddPlayer(txtPlayerName.Text)
                statusLabel.Text = "Player " & txtPlayerName.Text & " added..."
                txtPlayerName.Text = ""
            Catch ex As Exception
                statusLabel.Text = "Insert failed"
            End Try
        End If
        RefreshDataset()
    End Sub

    ''' <summary>
    ''' Persists the window bounds on close so that GetFormSize can restore them in frmMain_Load.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        SaveFormSize(Me)
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Points the DataDirectory AppDomain value at the user's roaming application-data folder.
        ' A |DataDirectory| token in a connection string resolves against this value, so it must
        ' be set before the first Fill in RefreshDataset.
        AppDomain.CurrentDomain.SetData("DataDirectory", System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData))

        ' Restores the saved bounds before the form is shown; on the first run the current
        ' designer values are used.
        GetFormSize(Me)

        'registry values
        Dim regkey As RegistryKey

        ' Opening SOFTWARE writable and calling CreateSubKey makes sure the MafiaVC key exists
        ' (CreateSubKey opens it if it is already there), so the writable OpenSubKey below and
        ' later ChangeBoolOptionInReg calls get a key rather than Nothing.
        regkey = Registry.CurrentUser.OpenSubKey("SOFTWARE", True)
        regkey.CreateSubKey("MafiaVC")
        regkey.Close()

        regkey = Registry.CurrentUser.OpenSubKey("SOFTWARE\MafiaVC", True)

        ' Captured before the tab may be removed below, so it can be re-added later.
        tabPageCache = tabProxies
        With regkey
            Try
                ' Anything other than "1", including a missing value, is treated as off and "0" is
                ' written back, so after the first run every option exists in the key. Setting
                ' Checked raises the CheckedChanged handler when the value changes, and that
                ' handler writes the same value back through ChangeBoolOptionInReg.
                If regkey.GetValue("AllowProxyVoting") = "1" Then
                    chkProxyVoting.Checked = True
                Else
                    regkey.SetValue("AllowProxyVoting", "0")
                    chkProxyVoting.Checked = False

                    ' With proxy voting off, the proxy tab and proxy buttons are hidden from the
                    ' start.
                    tabGrids.TabPages.Remove(tabProxies)
                    btnProxy.Visible = False
                    btnUnproxy.Visible = False
                End If
                ' Only the on case enables the proxy buttons; the off case hides them instead and
                ' leaves their Enabled state as designed.
                If chkProxyVoting.Checked = True Then
                    btnProxy.Enabled = True
                    btnUnproxy.Enabled = True
                    btnClearProxies.Enabled = True
                End If

                If regkey.GetValue("UseLargeTitle") = "1" Then
                    chkLargeTitle.Checked = True
                Else
                    regkey.SetValue("UseLargeTitle", "0")
                    chkLargeTitle.Checked = False
                End If

                ' ConfirmOvervote checks "0" explicitly, so only a missing or unexpected value is
                ' rewritten; the end result matches the other two options.
                If regkey.GetValue("ConfirmOvervote") = "1" Then
                    chkConfirmOvervote.Checked = True
                ElseIf regkey.GetValue("ConfirmOvervote") = "0" Then
                    chkConfirmOvervote.Checked = False
                Else
                    regkey.SetValue("ConfirmOvervote", "0")
                    chkConfirmOvervote.Checked = False
                End If

            Catch ex As Exception
                ' One Try wraps all three reads, so an error stops the remaining options from
                ' being read and they keep their designer state.
                MsgBox("Unable to read from registry")
            End Try
        End With


        ' Reached on both paths, including after the catch, so the key is always flushed and
        ' closed.
        regkey.Flush()
        regkey.Close()

        ' First load of the tables, which depends on DataDirectory having been set above.
        RefreshDataset()
        statusLabel.Text = ""
    End Sub

    ''' <summary>
    ''' Reloads Players and Proxy from the database and rebuilds lbVoter from lbVotee's names,
    ''' keeping both selections by index. Almost every handler calls this after changing rows, so
    ''' the lists stay in step with the stored votes.
    ''' </summary>
    Private Sub RefreshDataset()
        Dim intVoteeIndex As Integer = lbVotee.SelectedIndex
        Dim intVoterIndex As Integer = lbVoter.SelectedIndex

        Dim votee As String
        Try
            ' Constraints are turned off before filling, so rows that break dataset constraints
            ' don't make Fill throw.
            Me.MafiaDataSet.EnforceConstraints = False
            Me.mafiaTableAdapter.Fill(Me.MafiaDataSet.Players)
            Me.ProxyTableAdapter.Fill(Me.MafiaDataSet.Proxy)

            lbVoter.Items.Clear()

            ' lbVotee's names are read by selecting each row in turn and taking Text, its
            ' displayed text. This moves the selection, which is why the original indexes are
            ' saved first and restored below.
            For i As Integer = 0 To lbVotee.Items.Count - 1
                lbVotee.SelectedIndex = i
                votee = lbVotee.Text
                lbVoter.Items.Add(votee)
            Next
            txtPost.Clear()
            ' Math.Min clamps a saved index to the last row, so deleting the last player selects
            ' the new last one. Example: index 4 with 4 players left gives 3. A saved -1 stays -1
            ' (no selection), and an empty list also gives -1.
            lbVotee.SelectedIndex = Math.Min(intVoteeIndex, lbVotee.Items.Count - 1)
            lbVoter.SelectedIndex = Math.Min(intVoterIndex, lbVoter.Items.Count - 1)
        Catch ex As Exception
            ' Any failure, including one in Fill, is shown with the full exception text, and the
            ' lists may be left partly rebuilt.
            MsgBox("There was a problem refreshing the data, please close the application and reopen it." & vbNewLine & ex.ToString, vbCritical)
        End Try

    End Sub

    ''' <summary>
    ''' Validate commits the focused control, EndEdit commits the binding source's current row, and
    ''' UpdateAll then sends every changed table of the dataset back to the database.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Validate()
        Me.PlayersBindingSource.EndEdit()
        Me.TableAdapterManager.UpdateAll(Me.MafiaDataSet)
    End Sub

    ''' <summary>
    ''' Records lbVoter's player as voting for lbVotee's player. Any earlier vote by that voter is
    ''' withdrawn through Unvote, then the votee's count rises by one and the voter is appended to
    ''' its list. When the new count reaches the lynch threshold, the user may kill the votee and
    ''' move to Night.
    ''' </summary>
    Private Sub btnVote_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVote.Click
        Dim ret As MsgBoxResult = MsgBoxResult.No
        Dim strLynchedPlayer As String = ""

        Dim intThePlayer As Integer
        Dim strThePlayer As String
        Dim VotedBy() As String
        Dim votee As String
        Dim votedbythis As String

        Dim intVoteeSelectedIndex As Integer = lbVotee.SelectedIndex
        Dim intVoterSelectedIndex As Integer = lbVoter.SelectedIndex

        ' SelectedItem is Nothing when nothing is selected, and Nothing compares equal to "" here,
        ' so this also catches an empty selection.
        If lbVoter.SelectedItem = "" Then
            MsgBox("Please choose a player to vote for the votee.", vbCritical, "Error with vote")
            Exit Sub
        End If

        votedbythis = mafiaTableAdapter.GetVotedBy(lbVotee.Text)
        ' The loop bound comes from lbVotee but items are read from lbVoter; both have the same
        ' count because RefreshDataset builds lbVoter from lbVotee.
        intThePlayer = lbVotee.Items.Count

        ' Scans every player's voter list for the current voter. A repeat vote for the same votee
        ' also matches, so that vote is removed here and added back below.
        For i As Integer = 0 To intThePlayer - 1
            strThePlayer = lbVoter.Items(i)
            votee = CType(mafiaTableAdapter.GetVotedBy(strThePlayer), String)

            If votee <> "" Then
                VotedBy = votee.Split(",")

                'Lets trim np this array
                For j As Integer = 0 To VotedBy.Length - 1
                    VotedBy(j) = VotedBy(j).Trim()
                Next

                If VotedBy.Contains(lbVoter.Text) = True Then
                    ' The message only informs; the unvote runs whether or not this option is on.
                    If chkConfirmOvervote.Checked = True Then
                        MsgBox(lbVoter.Text + " has already voted for " + lbVoter.Items(i) + " but will unvote and vote " + lbVotee.Text + " instead.", vbInformation, "Vote Information")
                    End If

                    'unvote and then vote
                    'saved so Votee and Voter aren't messed up
                    Dim strSavedVoter As String = lbVoter.Text
                    Dim strSavedVotee As String = lbVotee.Text

                    ' Unvote calls RefreshDataset, which moves the selections, so the saved texts
                    ' are put back for the lines below. votedbythis is then re-read because the
                    ' votee's own list changes when the earlier vote was on this same player.
                    Unvote(lbVotee.Text, lbVoter.Items(i), lbVoter.Text, True)

                    lbVoter.Text = strSavedVoter
                    lbVotee.Text = strSavedVotee

                    'Update VotedBy variable
                    votedbythis = mafiaTableAdapter.GetVotedBy(lbVotee.Text)


                End If
            End If

        Next

        ' The count is handled as a string. "0" means the votee had no votes, so the voter becomes
        ' the whole list; otherwise ", voter" is appended to the existing one.
        Dim quant As String = mafiaTableAdapter.GetVoteQuantity(lbVotee.Text)

        If quant <> "0" Then
            mafiaTableAdapter.UpdateVote(CType(quant, Double) + 1, votedbythis & ", " & lbVoter.Text, lbVotee.Text)
            ' The lynch threshold is half the listed players rounded down, plus one; unlike
            ' btnGeneratePost, a "Night" entry is not subtracted here. Example: 7 players give
            ' Int(3.5)+1 = 4, and with 3 earlier votes the remaining distance is 4 - 4 = 0, so the
            ' prompt appears. Only this branch checks, so a votee's first vote never prompts.
            Dim StrLynch As String = Int(lbVotee.Items.Count / 2) + 1
            Dim StrLRemaining As String = CDbl(StrLynch) - (CDbl(quant) + 1)
            If CDbl(StrLRemaining) <= 0 Then
                ret = MsgBox("We have a lynch. Player " & lbVotee.Text & " is at L-" & StrLRemaining & ". Would you like to kill this player now?", MsgBoxStyle.YesNo, "Lynch Status")
                If ret = MsgBoxResult.Yes Then
                    strLynchedPlayer = lbVotee.Text
                    ' A delete declined in KillPlayer counts as a declined lynch.
                    If Not KillPlayer(strLynchedPlayer) Then ret = MsgBoxResult.No
                End If
            End If
        Else
            mafiaTableAdapter.UpdateVote(CType(quant, Double) + 1, lbVoter.Text, lbVotee.Text)
        End If

        ' Recorded after the count update and after any kill. btnGeneratePost reads this VotedFor
        ' value to decide who is not voting.
        mafiaTableAdapter.AddVotedFor(lbVotee.Text, lbVoter.Text)

        ' After a lynch, GoToNight(False) clears the votes without asking and refreshes. Otherwise
        ' the lists are refreshed and the positions from before the vote are restored, since
        ' Unvote may have moved them.
        If ret = MsgBoxResult.Yes Then
            statusLabel.Text = strLynchedPlayer & " has been killed."
            GoToNight(False)
        Else
            statusLabel.Text = lbVoter.Text & "'s vote on " & lbVotee.Text & " has been added."
            'refreshes PostBox
            RefreshDataset()
            lbVotee.SelectedIndex = intVoteeSelectedIndex
            lbVoter.SelectedIndex = intVoterSelectedIndex
        End If

    End Sub
    ''' <summary>
    ''' False makes Unvote act on the selected votee's row, so OldVotee is passed empty and not
    ''' used.
    ''' </summary>
    Private Sub btnUnvote_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnvote.Click
        Unvote(lbVotee.Text, "", lbVoter.Text, False)
    End Sub

    ''' <summary>
    ''' Builds a BBCode vote-count post in txtPost with a header giving the votes needed, then one
    ''' line per player with votes showing the count, voters and lynch distance. It then lists the
    ''' players not voting and, when proxy voting is on, the proxies. It only reads rows and changes
    ''' none.
    ''' </summary>
    Private Sub btnGeneratePost_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGeneratePost.Click
        Dim scount As String = ""
        Dim ts As Integer = 1
        Dim p As Integer = 1
        Dim strNotVoting As String = ""
        ' Proxied voters found below are stored here; the array has intNumProxies + 1 slots
        ' because VB array bounds are inclusive.
        Dim intNumProxies As Integer = CType(ProxyTableAdapter.GetNumProxies, Integer)
        Dim aryProxyPlayerTable(intNumProxies) As String

        Dim intTotalNumPlayers As Integer = lbVotee.Items.Count
        ' A "Night" entry is not a player, so it is left out of the head count. Example: 8 names
        ' including Night give 7 players and a limit of Int(3.5)+1 = 4.
        If lbVoter.Items.Contains("Night") = True Then intTotalNumPlayers -= 1

        Dim intVoteLimit As Integer = Int(intTotalNumPlayers / 2) + 1

        Dim strLynchDistance As String 'L-3, L-2, L-1 or L-0
        Dim strVoted As String
        Dim strLineText As String
        txtPost.Clear()
        txtPost.Multiline = True
        If chkLargeTitle.Checked = False Then
            txtPost.AppendText("[b]Official Vote Count[/b]" & vbNewLine)
        Else
            txtPost.AppendText("[size=7][b]Official Vote Count[/b][/size]" & vbNewLine)
        End If
        txtPost.AppendText("[i]Players needed to lynch: " & intVoteLimit.ToString & "[/i]" & vbNewLine & vbNewLine)

        Try

            Dim VotedArray() As String

            For Each votee As String In lbVoter.Items

                Dim strQuant As String = CType(mafiaTableAdapter.GetVoteQuantity(votee), String)


                Dim strVotedFor As String = mafiaTableAdapter.GetVotedFor(votee) 'makes sure you don't add back to defeated

                ' An empty VotedFor means the player has no vote out. p is the 1-based position in
                ' the list, so the last entry gets no trailing comma; a ", " left when the last
                ' entry is a voter or Night is cut after the loop.
                If strVotedFor = "" AndAlso votee <> "Night" Then
                    If p <> lbVoter.Items.Count Then
                        strNotVoting &= votee & ", "
                    Else
                        strNotVoting &= votee
                    End If
                End If


                If strQuant <> "0" Then
                    strVoted = mafiaTableAdapter.GetVotedBy(votee)
                    If chkProxyVoting.Checked = True Then
                        VotedArray = strVoted.Split(",")
                        '-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-

                        For i As Integer = 0 To VotedArray.Length - 1
                            VotedArray(i) = VotedArray(i).Trim
                        Next

                        'RetNewString filled with prox*

                        For i As Integer = 0 To VotedArray.GetLength(0) - 1
                            ' scount grows by one star for each proxied voter found anywhere in
                            ' the post, so the first is marked "*", the second "**" and so on, and
                            ' each marker stays unique across players. The marked name is stored
                            ' at ts - 1 for the proxy list.
                            Dim proxyPlayerName As String = ProxyTableAdapter.GetProxy(VotedArray(i))
                            If proxyPlayerName <> "" Then
                                scount = scount & "*"
                                VotedArray(i) = VotedArray(i) & scount 'adds the * to the end if proxied
                                aryProxyPlayerTable(ts - 1) = VotedArray(i) 'Adds that player and their proxy
                                ts = ts + 1 'for the Table counter
                            End If

                        Next
                        ' Rejoins the voters with ", " so the star-marked names replace the
                        ' originals in the printed line.
                        Dim NewVotedString As String = ""
                        For Each strPlayer As String In VotedArray
                            If NewVotedString <> "" Then
                                NewVotedString = NewVotedString & ", " & strPlayer
                            Else
                                NewVotedString = strPlayer
                            End If
                        Next
                        strVoted = NewVotedString
                        '-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-
                    End If
                    ' Distance is the limit minus the current votes. Example: a limit of 4 and 3
                    ' votes print "(L-1)"; a player at or past the limit shows 0 or a negative
                    ' number.
                    strLynchDistance = CType(intVoteLimit - CDbl(strQuant), String)
                    strLineText = "[b]" & votee & "[/b]" & " - " & strQuant & " - " & strVoted & " - (L-" & strLynchDistance & ")" & vbNewLine
                    txtPost.AppendText(strLineText)

                End If
                p = p + 1
            Next


            'p counter to show not voting players
            If strNotVoting.EndsWith(", ") Then
                strNotVoting = strNotVoting.Remove(strNotVoting.Length - 2, 2)
            End If
            If strNotVoting = "" Then
                strNotVoting = "[i]None[/i]"
            End If
            txtPost.AppendText(vbNewLine & "Players not voting: " & strNotVoting)

            If chkProxyVoting.Checked = True Then
                txtPost.AppendText(vbNewLine & vbNewLine & "[i]Current Proxy List[/i]")
                If intNumProxies = 0 Then
                    txtPost.AppendText(vbNewLine & "No current proxies")
                End If

                ' Select() with no filter returns every row of the table that GetVoteesWithProxy
                ' returns.
                Dim ProxyData As DataRow() = ProxyTableAdapter.GetVoteesWithProxy.Select
                'loop to Votees who are proxied
                For i As Integer = 0 To ProxyData.GetUpperBound(0)
                    'Create a copy of the array for comparison
                    Dim strCompare() As String = aryProxyPlayerTable.ToArray
                    'trim all players in just proxy array
                    For a As Integer = 0 To strCompare.GetLength(0) - 1
                        ' Stars are trimmed from a copy so that plain names can be matched, while
                        ' the marked originals stay for printing; empty slots are left alone.
                        If strCompare(a) <> "" Then strCompare(a) = strCompare(a).Trim("*"c)

                    Next
                    'If player is proxied add to list
                    Dim ProxiedPlayer As String = CType(ProxyData(i)("Votee"), String)
                    Dim strProxy As String = ProxyTableAdapter.GetProxy(ProxiedPlayer)

                    ' Only proxied players who appear as a voter somewhere in this post are
                    ' listed. IndexOf gives the first match, and the printed name keeps its star
                    ' so readers can tie it to the vote lines.
                    Dim aryLoc As Integer = Array.IndexOf(strCompare, ProxiedPlayer)
                    If strCompare.Contains(ProxiedPlayer) AndAlso strProxy <> "" Then
                        txtPost.AppendText(vbNewLine & aryProxyPlayerTable(aryLoc) & " has proxied to " & strProxy)
                    End If

                Next
            End If

        Catch ex As Exception
            ' Both boxes appear on any error, and the status line below is set either way.
            MsgBox("Problem Generating Post")
            MsgBox("Please submit this error message to amorgan@mail.example" & vbNewLine & ex.ToString)
        End Try

        statusLabel.Text = "Post generated!"
    End Sub

    ''' <summary>
    ''' Shared by the delete and kill buttons; both go through KillPlayer, which asks for
    ''' confirmation.
    ''' </summary>
    Private Sub btnDelPlayer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelPlayer.Click, btnKillPlayer.Click
        If lbVotee.Text <> "" Then
            KillPlayer(lbVotee.Text)

        Else
            MsgBox("Please select a player to remove.")
        End If
    End Sub

    Private Sub btnNight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNight.Click
        GoToNight(True)
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Dim ret As MsgBoxResult = MsgBox("Are you sure you want to exit?", vbYesNo, "Exit?")
        If ret = MsgBoxResult.Yes Then Application.Exit()
    End Sub

    Private Sub NewGameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewGameToolStripMenuItem.Click
        Dim ret As MsgBoxResult = MsgBox("Are you sure you start a new game?", vbYesNo, "New Game")
        If ret = MsgBoxResult.Yes Then
            ' Each adapter's NewGame query resets its table, and the lists are then rebuilt.
            mafiaTableAdapter.NewGame()
            ProxyTableAdapter.NewGame()
            RefreshDataset()
        End If
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        MsgBox("Mafia Vote Counter created by Alex Morgan, Please send Questions or comments to amorgan@mail.example", MsgBoxStyle.OkOnly, "About")
    End Sub

    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        dlgMultipleUsers.ShowDialog()
        ' The dialog is modal, and only an OK result reloads the tables.
        If dlgMultipleUsers.DialogResult = Windows.Forms.DialogResult.OK Then RefreshDataset()
    End Sub

    Private Sub HomepageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HomepageToolStripMenuItem.Click
        ' Opens the homepage address with the system's default handler.
        Process.Start("http://www.votecounter.example/mafiavc")
    End Sub

    ''' <summary>
    ''' Picks one of four role setups at random for the chosen game type. For the seven-player type
    ''' it also prints a random ordering of the numbers 1 to 7 to txtRandomizeStatus. Each type
    ''' needs an exact player count in lbGSPlayers, and the custom type does nothing.
    ''' </summary>
    Private Sub btnRandomize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRandomize.Click
        'allows user to set up game with x# of players

        Dim intGameType As Integer = 0
        ' Rnd returns a value from 0 up to but not including 1, so 4 * Rnd() + 1 lies in [1, 5)
        ' and Int gives 1 to 4, one value per role setup.
        Dim intGameStart As Integer = Int(4 * Rnd() + 1)

        If rbC9.Checked Then intGameType = 1

        If rbF11.Checked Then intGameType = 2

        If rbCustom.Checked Then intGameType = 3

        Select Case intGameType
            Case 1 'C9
                If lbGSPlayers.Items.Count <> 7 Then
                    MsgBox("Please add or remove players to make the total 7")
                    Exit Sub
                End If
                Select Case intGameStart
                    Case 1
                        txtRandomizeStatus.AppendText("Roles: 1 Cop, 1 Doc, 3 Townies, 2 Mafia Goons")
                    Case 2
                        txtRandomizeStatus.AppendText("Roles: 1 Cop, 4 Townies, 2 Mafia Goons")
                    Case 3
                        txtRandomizeStatus.AppendText("Roles: 1 Doc, 4 Townies, 2 Mafia Goons")
                    Case 4
                        txtRandomizeStatus.AppendText("Roles: 5 Townies, 2 Mafia Goons")
                End Select

                ' Draws without replacement. The numbers 1 to 7 go into a 1-based Collection, and
                ' each pass picks a random position among those left, takes its number and removes
                ' it, so every number appears exactly once. Example: with 7 left, position 3
                ' yields 3, and the next draw is over 6 items whose third is now 4.
                Dim colNumbers As New Collection
                Dim NumberArray(6) As Integer
                Randomize()

                For intCounter As Integer = 1 To 7
                    colNumbers.Add(intCounter)

                Next

                Dim intRnd As Integer
                For intCounter As Integer = 0 To 6
                    intRnd = RandomInteger(1, colNumbers.Count)
                    NumberArray(intCounter) = CType(colNumbers(intRnd), Integer)

                    colNumbers.Remove(intRnd)
                    ' The numbers are appended with no separator between them.
                    txtRandomizeStatus.AppendText(NumberArray(intCounter).ToString)
                Next


            Case 2    ''''''''''''''''''''''''F11
                If lbGSPlayers.Items.Count <> 9 Then
                    MsgBox("Please add or remove players to make the total 7")
                    Exit Sub
                End If
                Select Case intGameStart
                    Case 1
                        txtRandomizeStatus.AppendText("Roles: 1 Cop, 1 Doc, 5 Townies, 1 Mafia Goon, 1 Mafia Roleblocker")
                    Case 2
                        txtRandomizeStatus.AppendText("Roles: 7 Townies, 1 Mafia Goon, 1 Mafia Roleblocker")
                    Case 3
                        txtRandomizeStatus.AppendText("Roles: 1 Cop, 6 Townies, 2 Mafia Goons")
                    Case 4
                        txtRandomizeStatus.AppendText("Roles: 1 Doc, 6 Townies, 2 Mafia Goons")

                End Select

            Case 3 ''''''''''''''''''''''Custom



            Case Else
                MsgBox("Please select a game type.")
                Exit Sub

        End Select

    End Sub

    ''' <summary>
    ''' Returns an integer from Lowerbound to Upperbound inclusive. Example: (1, 3) computes Int(3 *
    ''' Rnd() + 1), where 3 * Rnd() + 1 lies in [1, 4), so the result is 1, 2 or 3.
    ''' </summary>
    Private Function RandomInteger(ByVal Lowerbound As Integer, ByVal Upperbound As Integer) As Integer
        Return Int((Upperbound - Lowerbound + 1) * Rnd() + Lowerbound)
    End Function

    ''' <summary>
    ''' Saves the option and shows or hides the proxy controls and tab. The Contains check keeps the
    ''' tab from being added twice; this matters because the handler also runs when frmMain_Load
    ''' sets Checked to True with the tab still present.
    ''' </summary>
    Private Sub chkProxyVoting_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkProxyVoting.CheckedChanged
        tabPageCache = tabProxies
        'Change this setting in the registry
        If chkProxyVoting.Checked = True Then
            ChangeBoolOptionInReg("AllowProxyVoting", "1")
            btnProxy.Enabled = True
            btnUnproxy.Enabled = True
            btnProxy.Visible = True
            btnUnproxy.Visible = True
            btnClearProxies.Enabled = True
            If Not tabGrids.TabPages.Contains(tabProxies) Then tabGrids.TabPages.Add(tabPageCache)
        Else
            ChangeBoolOptionInReg("AllowProxyVoting", "0")
            btnProxy.Visible = False
            btnUnproxy.Visible = False

            btnClearProxies.Enabled = False

            tabGrids.TabPages.Remove(tabProxies)
        End If
    End Sub

    ''' <summary>
    ''' Makes lbVoter's player the proxy of lbVotee's player, using the same (proxy, player)
    ''' argument order as btnUnproxy_Click. Errors are swallowed, and the lists are refreshed either
    ''' way.
    ''' </summary>
    Private Sub btnProxy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProxy.Click
        Try
            Dim votee As String = lbVotee.Text
            Dim voter As String = lbVoter.Text
            ProxyTableAdapter.SetProxy(voter, votee)

        Catch ex As Exception

        End Try
        RefreshDataset()
    End Sub

    ''' <summary>
    ''' Clears the proxy of lbVotee's player. If the stored proxy differs from the one selected in
    ''' lbVoter, the user must confirm first; declining leaves the proxy, sets a failure status and
    ''' skips the refresh. The matching case stores an empty string, while the confirmed case passes
    ''' Nothing.
    ''' </summary>
    Private Sub btnUnproxy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnproxy.Click
        Try
            Dim strPlayer As String
            Dim strSelectedProxy As String
            Dim strCurrentProxy As String
            Dim proxyMsg As MsgBoxResult

            strPlayer = lbVotee.Text
            strSelectedProxy = lbVoter.Text
            strCurrentProxy = ProxyTableAdapter.GetProxy(strPlayer)

            If strCurrentProxy = strSelectedProxy Then
                ProxyTableAdapter.SetProxy("", strPlayer)
                statusLabel.Text = "Proxy added, Player: " & strPlayer & " Proxy: " & strSelectedProxy
            Else
                proxyMsg = MsgBox("Current Proxy is " & strCurrentProxy & " and selected Proxy is " & strSelectedProxy & ". Do you still want to continue?", vbYesNo, "Proxy Mismatch")
                If proxyMsg = vbYes Then
                    ProxyTableAdapter.SetProxy(Nothing, strPlayer)
                    statusLabel.Text = "Proxy added, Player: " & strPlayer & " Proxy: " & strSelectedProxy
                Else
                    statusLabel.Text = "Unproxy failed!"
                    Exit Sub
                End If
            End If
        Catch ex As Exception

        End Try
        RefreshDataset()
    End Sub


    Private Sub btnClearProxies_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearProxies.Click
        Dim ret As MsgBoxResult = MsgBox("Do you want to remove all current proxies?", vbYesNo, "Remove Proxies")
        If ret = MsgBoxResult.Yes Then
            ' Reuses the proxy adapter's GoToNight query, the same call GoToNight makes when the
            ' user chooses to clear proxies.
            ProxyTableAdapter.GoToNight()
            RefreshDataset()
        End If
    End Sub

    ''' <summary>
    ''' Persists the option; btnGeneratePost reads the checkbox on every post to choose the header
    ''' size.
    ''' </summary>
    Private Sub chkLargeTitle_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLargeTitle.CheckedChanged
        If chkLargeTitle.Checked = True Then
            ChangeBoolOptionInReg("UseLargeTitle", "1")
        Else
            ChangeBoolOptionInReg("UseLargeTitle", "0")
        End If
    End Sub

    ''' <summary>
    ''' Deletes a player after confirmation and returns True only when the user confirmed. Before
    ''' the delete, the name is taken out of every other player's voter list and those counts drop
    ''' by one, so no count still includes the removed player.
    ''' </summary>
    Private Function KillPlayer(ByVal strPlayerName As String) As Boolean

        Dim strRet As String = ""
        Dim confirm As MsgBoxResult = MsgBox("Do you really want to delete " & strPlayerName & "?", vbYesNo, "Confirm Delete")
        If confirm = MsgBoxResult.Yes Then
            Dim strVoteQuant As String
            Dim strVotedArray() As String

            For Each votee As String In lbVoter.Items
                strVoteQuant = mafiaTableAdapter.GetVoteQuantity(votee)
                If strVoteQuant <> "0" Then
                    Dim strVotedBy As String = mafiaTableAdapter.GetVotedBy(votee)
                    strVotedArray = strVotedBy.Split(",")
                    For ab As Integer = 0 To strVotedArray.Length - 1
                        strVotedArray(ab) = strVotedArray(ab).Trim
                    Next
                    If strVotedArray.Contains(strPlayerName) = True Then
                        ' A count of 1 with the name present means the list holds only this
                        ' player, so the row is simply cleared and zeroed. Example: "A, B" with a
                        ' count of 2 and B removed becomes "A" with a count of 1.
                        If CType(strVoteQuant, Double) = 1 Then
                            mafiaTableAdapter.ClearVotedBy(votee)
                            mafiaTableAdapter.ChangeVoteQuantity(0, votee)
                        Else
                            mafiaTableAdapter.ClearVotedBy(votee)
                            strRet = ""
                            For Each player As String In strVotedArray
                                If player <> strPlayerName And player <> "" Then
                                    If strRet <> "" Then
                                        strRet = strRet & ", " & player
                                    Else
                                        strRet = player
                                    End If
                                End If
                            Next
                            mafiaTableAdapter.UpdateVote(CDbl(strVoteQuant) - 1, strRet, votee)
                            statusLabel.Text = strPlayerName & " has been removed."
                        End If
                    End If
                End If
            Next
            ' Once the votes are cleaned, the player is removed through the Players adapter
            ' (DeletePlayer, ClearVotedFor) and the Proxy adapter.
            mafiaTableAdapter.DeletePlayer(strPlayerName)
            mafiaTableAdapter.ClearVotedFor(strPlayerName)
            ProxyTableAdapter.DeletePlayer(strPlayerName)

            If chkProxyVoting.Checked = True Then
                Dim msgrem As MsgBoxResult = MsgBox("Do you want to remove this all votes proxied to this player?", vbYesNo, "Remove Proxied Votes?")
                If msgrem = MsgBoxResult.Yes Then
                    ProxyTableAdapter.RemoveAllProxiedVotesFromPlayer(lbVotee.Text)
                End If
            End If

            RefreshDataset()
        End If
        Return confirm = MsgBoxResult.Yes
    End Function

    ''' <summary>
    ''' Clears all votes for a new night and may clear all proxies. Passing False skips the first
    ''' prompt, which btnVote_Click does after the user has already accepted a lynch. The proxy
    ''' prompt appears only when proxy voting is on, and the lists are refreshed even when the user
    ''' declines.
    ''' </summary>
    Private Sub GoToNight(ByVal confirm As Boolean)

        Dim ret As MsgBoxResult
        Dim proxyClean As MsgBoxResult

        If confirm = True Then
            ret = MsgBox("Do you really want to go to Night? All votes will be cleared!", MsgBoxStyle.YesNo, "Confirm Night")
        Else
            ret = MsgBoxResult.Yes
        End If

        If ret = MsgBoxResult.Yes Then


            mafiaTableAdapter.GoToNight()
            If chkProxyVoting.Checked = True Then
                proxyClean = MsgBox("Do you want to clear all proxies?", MsgBoxStyle.YesNo, "Remove Proxies?")
            Else
                proxyClean = MsgBoxResult.No
            End If
            If proxyClean = MsgBoxResult.Yes Then
                ProxyTableAdapter.GoToNight()
            End If
            txtPost.Clear()
            statusLabel.Text = "Went to Night!"

        End If

        RefreshDataset()
    End Sub

    ''' <summary>
    ''' Removes Voter's name from one player's voter list and lowers that count by one. With
    ''' fromVoteButton True it acts on OldVotee's row, which btnVote_Click needs when moving a vote;
    ''' with False it acts on NewVotee's row, the selected player. RefreshDataset runs on every
    ''' path.
    ''' </summary>
    Private Sub Unvote(ByVal NewVotee As String, ByVal OldVotee As String, ByVal Voter As String, ByVal fromVoteButton As Boolean)
        Dim strMessage As String = ""
        Dim VotedBy() As String
        Dim strVote As String
        Dim voteCounter As String
        Dim player As String
        'Goes to the last person voted for
        If fromVoteButton = True Then
            strVote = mafiaTableAdapter.GetVotedBy(OldVotee)
            voteCounter = CType(mafiaTableAdapter.GetVoteQuantity(OldVotee), String)
        Else 'goes to what's currently selected
            strVote = mafiaTableAdapter.GetVotedBy(NewVotee)
            voteCounter = CType(mafiaTableAdapter.GetVoteQuantity(NewVotee), String)
        End If

        ' voteCounter is a string, so this is a text comparison; "0" and an empty value both count
        ' as no votes.
        If voteCounter <= "0" Then
            MsgBox("Cannot unvote as there are no votes on current player", MsgBoxStyle.Exclamation, "Error with unvote")
        Else
            VotedBy = strVote.Split(",")

            ' When the count is 1 but the text splits into exactly two pieces, the two pieces are
            ' joined with a space into the first slot before trimming.
            If voteCounter = "1" And VotedBy.Length = 2 Then VotedBy.SetValue(VotedBy.GetValue(0) + " " + VotedBy.GetValue(1), 0)

            For i As Integer = 0 To VotedBy.Length - 1
                VotedBy(i) = VotedBy(i).Trim()
            Next

            '==============================
            '/goes to the last person
            If VotedBy.Contains(Voter) = True Then

                ' A single vote means the list is only this voter, so clearing the list and
                ' zeroing the count is enough. Otherwise the list is rebuilt without the voter and
                ' the count drops by one. Example: "A, B, C" with a count of 3 and voter B becomes
                ' "A, C" with a count of 2.
                If CType(voteCounter, Double) = 1 Then

                    If fromVoteButton = True Then
                        mafiaTableAdapter.ClearVotedBy(OldVotee)
                        mafiaTableAdapter.ChangeVoteQuantity(0, OldVotee)
                    Else
                        mafiaTableAdapter.ClearVotedBy(NewVotee)
                        mafiaTableAdapter.ChangeVoteQuantity(0, NewVotee)
                    End If
                Else
                    If fromVoteButton = True Then
                        mafiaTableAdapter.ClearVotedBy(OldVotee)
                    Else
                        mafiaTableAdapter.ClearVotedBy(NewVotee)
                    End If
                    For Each player In VotedBy
                        ' Empty pieces, such as those from doubled commas, are dropped while the
                        ' list is rebuilt.
                        If player <> Voter And player <> "" Then
                            If strMessage <> "" Then
                                strMessage = strMessage & ", " & player
                            Else
                                strMessage = player
                            End If
                        End If
                    Next
                    If fromVoteButton = True Then
                        mafiaTableAdapter.UpdateVote(CDbl(voteCounter) - 1, strMessage, OldVotee)
                    Else
                        mafiaTableAdapter.UpdateVote(CDbl(voteCounter) - 1, strMessage, NewVotee)
                    End If
                End If
                ' Once the vote is off, the voter's recorded target is cleared. In the vote path,
                ' btnVote records the new target afterwards.
                mafiaTableAdapter.AddVotedFor("", Voter)

                If fromVoteButton = True Then
                    statusLabel.Text = OldVotee & "'s vote by " & Voter & " has been removed."
                Else
                    statusLabel.Text = NewVotee & "'s vote by " & Voter & " has been removed."
                End If

            Else
                ' The voter is not in that player's list, so nothing changes apart from the
                ' refresh below.
                MsgBox("Please choose a correct Voter for that Votee", MsgBoxStyle.Exclamation, "Error with Unvote")
            End If
        End If

        RefreshDataset()
    End Sub

    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        ' Allows user to copy whole text if no text selected, OR
        ' copy selection without changing selection

        Dim selstart As Integer
        Dim sellength As Integer

        If txtPost.SelectionLength = 0 Then
            txtPost.SelectAll()
            txtPost.Copy()
        Else
            selstart = txtPost.SelectionStart
            sellength = txtPost.SelectionLength
            txtPost.Copy()
            txtPost.Select(selstart, sellength)
        End If
        ' Runs after both branches, so the caret stays where the selection started and nothing is
        ' left highlighted.
        txtPost.SelectionLength = 0
    End Sub

    ''' <summary>
    ''' Stores the form's bounds and state with SaveSetting under the product name and a
    ''' FormPositions section, keyed by form name. Bounds are saved only in the Normal state, so a
    ''' maximized form keeps its last normal bounds and updates only its state; a minimized form
    ''' saves nothing.
    ''' </summary>
    Sub SaveFormSize(ByVal frmAny As Form)
        If frmAny.WindowState.ToString = "Normal" Then
            SaveSetting(Application.ProductName, "FormPositions", frmAny.Name & "_Top", (frmAny.Top.ToString))
            SaveSetting(Application.ProductName, "FormPositions", frmAny.Name & "_Left", (frmAny.Left.ToString))
            SaveSetting(Application.ProductName, "FormPositions", frmAny.Name & "_Height", (frmAny.Height.ToString))
            SaveSetting(Application.ProductName, "FormPositions", frmAny.Name & "_Width", (frmAny.Width.ToString))
            SaveSetting(Application.ProductName, "FormPositions", frmAny.Name & "_WindowState", CInt(FormWindowState.Normal))
        End If
        If frmAny.WindowState.ToString = "Maximized" Then SaveSetting(Application.ProductName, "FormPositions", frmAny.Name & "_WindowState", CInt(FormWindowState.Maximized))

    End Sub

    ''' <summary>
    ''' Each value is read with the form's current value as the default, so with no saved settings
    ''' the form keeps its designer bounds. WindowState is read last, so a saved Maximized state
    ''' applies after the normal bounds are set.
    ''' </summary>
    Sub GetFormSize(ByVal frmAny As Form)
        frmAny.Top = CInt(GetSetting(Application.ProductName, "FormPositions", frmAny.Name & "_Top", frmAny.Top.ToString))
        frmAny.Left = CInt(GetSetting(Application.ProductName, "FormPositions", frmAny.Name & "_Left", frmAny.Left.ToString))
        frmAny.Height = CInt(GetSetting(Application.ProductName, "FormPositions", frmAny.Name & "_Height", frmAny.Height.ToString))
        frmAny.Width = CInt(GetSetting(Application.ProductName, "FormPositions", frmAny.Name & "_Width", frmAny.Width.ToString))
        frmAny.WindowState = CInt(GetSetting(Application.ProductName, "FormPositions", frmAny.Name & "_WindowState", CInt(FormWindowState.Normal)))
    End Sub

    ''' <summary>
    ''' Persists the option; it only decides whether btnVote_Click shows an informational message
    ''' when a vote is moved.
    ''' </summary>
    Private Sub chkConfirmOvervote_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkConfirmOvervote.CheckedChanged
        If chkConfirmOvervote.Checked = True Then
            ChangeBoolOptionInReg("ConfirmOvervote", "1")
        Else
            ChangeBoolOptionInReg("ConfirmOvervote", "0")
        End If

    End Sub

    ''' <summary>
    ''' Writes one option string into the MafiaVC key and relies on frmMain_Load having created it.
    ''' OpenSubKey returns Nothing when the key is missing, so SetValue then throws and the catch
    ''' shows the error.
    ''' </summary>
    Public Sub ChangeBoolOptionInReg(ByVal KeyName As String, ByVal Value As String)
        'This function is used to change a setting in the MafiaVC Registry keys.

        Try
            Dim regkey As RegistryKey
            'change regs
            regkey = Registry.CurrentUser.OpenSubKey("SOFTWARE\MafiaVC", True)
            regkey.SetValue(KeyName, Value)
            regkey.Flush()
            ' Left open: under Mono, closing this key also closes frmMain_Load's key to the same place.

        Catch ex As Exception
            MsgBox("Problem updating registry" & ex.ToString, vbCritical)
        End Try
    End Sub

End Class
End Namespace
