Namespace Mafia
Public Class dlgMultipleUsers

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim playersTableAdapter As New Mafia.MafiaDataSetTableAdapters.PlayersTableAdapter
        Dim proxyTableAdapter As New Mafia.MafiaDataSetTableAdapters.ProxyTableAdapter

        ' Each name gets a row in both tables, as btnAdd_Click gives it. A name already in the
        ' game fails its insert and is passed over, and so is an empty line.
        For Each strName As String In txtPlayers.Lines
            strName = strName.Trim()
            If strName <> "" Then
                Try
                    playersTableAdapter.AddPlayer(strName, "", 0, "")
                    proxyTableAdapter.AddPlayer(strName)
                Catch ex As Exception
                End Try
            End If
        Next
        txtPlayers.Clear()

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
End Namespace
