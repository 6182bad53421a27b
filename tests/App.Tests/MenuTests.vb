Imports Mafia

Public Class MenuTests

    ''' <summary>
    ''' Answering No to the New Game prompt must leave both players listed, and answering Yes must
    ''' empty the voter list and the Proxy table. Each Replies block holds one answer, and any
    ''' further box would be cancelled and its text recorded, so the Messages checks also prove that
    ''' only one prompt came.
    ''' </summary>
    <Fact>
    Public Sub NewGameEmptiesBothTablesWhenAgreed()
        Dim form As frmMain = StartWith("Alice", "Bob")
        Choose(form, "Bob", "Bob")
        Using replies As New Replies(MsgBoxResult.No)
            form.NewGameToolStripMenuItem.PerformClick()
            Assert.Equal({"Are you sure you start a new game?"}, replies.Messages)
        End Using
        ' Players reads lbVoter's items, so this counts what the list shows, not the data set's
        ' rows.
        Assert.Equal(2, Players(form).Length)

        Using replies As New Replies(MsgBoxResult.Yes)
            form.NewGameToolStripMenuItem.PerformClick()
            Assert.Equal({"Are you sure you start a new game?"}, replies.Messages)
        End Using
        Assert.Empty(Players(form))
        Assert.Equal(0, form.MafiaDataSet.Proxy.Rows.Count)
        form.Close()
    End Sub

    <Fact>
    Public Sub ExitAsksFirst()
        Dim form As frmMain = StartFresh()
        Using New Replies(MsgBoxResult.No)
            form.ExitToolStripMenuItem.PerformClick()
        End Using
        Assert.True(form.Visible)

        Using replies As New Replies(MsgBoxResult.Yes)
            form.ExitToolStripMenuItem.PerformClick()
            Assert.Equal({"Are you sure you want to exit?"}, replies.Messages)
        End Using
        ' Pumps pending messages so that whatever the Yes answer set going has run before Visible
        ' is read.
        Application.DoEvents()
        Assert.False(form.Visible)
    End Sub

    <Fact>
    Public Sub AboutAndHomepage()
        Dim form As frmMain = StartFresh()
        Using replies As New Replies(MsgBoxResult.Ok)
            form.AboutToolStripMenuItem.PerformClick()
            Assert.StartsWith("Mafia Vote Counter created by", replies.Messages.Single())
        End Using

        ' Builds a fake xdg-open in a fresh temp folder and puts that folder first on PATH. The
        ' Process stub runs xdg-open by name without the shell, so it finds this script, which
        ' writes its first argument to a file named url.
        Dim browser As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(browser)
        IO.File.WriteAllText(IO.Path.Combine(browser, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > """ & browser & "/url""" & vbLf)
        ' The last argument makes Shell wait, so the script is executable before the click.
        Shell("chmod +x " & IO.Path.Combine(browser, "xdg-open"), AppWinStyle.Hide, True)
        Dim path As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", browser & ":" & path)
        Try
            form.HomepageToolStripMenuItem.PerformClick()
            ' The script runs as a separate process, so this polls up to 100 times at 50 ms, about
            ' five seconds, for the file to appear.
            For wait As Integer = 1 To 100
                If IO.File.Exists(IO.Path.Combine(browser, "url")) Then Exit For
                Threading.Thread.Sleep(50)
            Next
            ' Trim drops the newline that echo adds.
            Assert.Equal("http://www.votecounter.example/mafiavc", IO.File.ReadAllText(IO.Path.Combine(browser, "url")).Trim())
        Finally
            ' Restoring PATH in Finally keeps the fake xdg-open away from later tests even when an
            ' assertion fails.
            Environment.SetEnvironmentVariable("PATH", path)
        End Try
        form.Close()
    End Sub
End Class
