Imports System.Reflection
Imports Microsoft.Win32
Imports Mafia

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the vote counter as its first run on a clean machine would: no database, no options and
''' no saved window size (the test run has a HOME of its own).
''' </summary>
Friend Module Ui

    Friend Function StartFresh() As frmMain
        Dim database As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "MafiaDB.sdf")
        If IO.File.Exists(database) Then IO.File.Delete(database)
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\MafiaVC", False)
        Registry.CurrentUser.DeleteSubKeyTree("Software\VB and VBA Program Settings", False)
        Return Start()
    End Function

    ''' <summary>Opens the main window on what the last run left.</summary>
    Friend Function Start() As frmMain
        Dim form As New frmMain()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>Adds players through Game Setup, as a person would.</summary>
    Friend Function StartWith(ByVal ParamArray names() As String) As frmMain
        Dim form As frmMain = StartFresh()
        form.tabMain.SelectedTab = form.tabSetup
        For Each name As String In names
            form.txtPlayerName.Text = name
            form.btnAdd.PerformClick()
        Next
        form.tabMain.SelectedTab = form.tabVoting
        Application.DoEvents()
        Return form
    End Function

    Friend Sub Choose(ByVal form As frmMain, ByVal voter As String, ByVal votee As String)
        form.lbVoter.SelectedItem = voter
        form.lbVotee.SelectedIndex = form.lbVotee.FindStringExact(votee)
    End Sub

    ''' <summary>The player's row as the grid shows it.</summary>
    Friend Function Row(ByVal form As frmMain, ByVal player As String) As DataRow
        Return form.MafiaDataSet.Players.Rows.Find(player)
    End Function

    Friend Function Players(ByVal form As frmMain) As String()
        Return form.lbVoter.Items.Cast(Of String)().ToArray()
    End Function
End Module

''' <summary>
''' Answers, in order, the modal windows that a click opens, from a timer that runs inside their
''' message loop: a MsgBoxResult for a message box, whose text it keeps, or an action for a
''' dialog. A window that comes when no answer is left is cancelled, and its text kept.
''' </summary>
Friend Class Replies
    Implements IDisposable

    Private ReadOnly answers As Queue(Of Object)
    Private WithEvents timer As New Timer()
    Private handled As Form
    Friend ReadOnly Messages As New List(Of String)

    Friend Sub New(ByVal ParamArray answers() As Object)
        Me.answers = New Queue(Of Object)(answers)
        timer.Interval = 20
        timer.Start()
    End Sub

    Private Sub timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer.Tick
        For Each window As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If window.Modal AndAlso window.Visible AndAlso window IsNot handled Then
                handled = window
                Dim answer As Object = If(answers.Count > 0, answers.Dequeue(), MsgBoxResult.Cancel)
                If TypeOf answer Is Action(Of Form) Then
                    CType(answer, Action(Of Form))(window)
                Else
                    Dim text As FieldInfo = window.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    Messages.Add(If(text Is Nothing, window.Text, CStr(text.GetValue(window))))
                    window.DialogResult = CType(CInt(answer), DialogResult)
                End If
                Return
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class
