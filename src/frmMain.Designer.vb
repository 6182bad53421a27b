Namespace Mafia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.PlayersBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.MafiaDataSet = New Mafia.MafiaDataSet
        Me.PlayersTableAdapter = New Mafia.MafiaDataSetTableAdapters.PlayersTableAdapter
        Me.TableAdapterManager = New Mafia.MafiaDataSetTableAdapters.TableAdapterManager
        Me.ProxyTableAdapter = New Mafia.MafiaDataSetTableAdapters.ProxyTableAdapter
        Me.gridPlayers = New System.Windows.Forms.DataGridView
        Me.VoteeDataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.VoterDataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.VoteQuantityDataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.VotedByDataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.VotedByDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.VoteQuantityDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.VoterDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.VoteeDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.NewGameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HomepageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.tabMain = New System.Windows.Forms.TabControl
        Me.tabVoting = New System.Windows.Forms.TabPage
        Me.btnCopy = New System.Windows.Forms.Button
        Me.btnClearProxies = New System.Windows.Forms.Button
        Me.btnKillPlayer = New System.Windows.Forms.Button
        Me.tabGrids = New System.Windows.Forms.TabControl
        Me.tabVotes = New System.Windows.Forms.TabPage
        Me.tabProxies = New System.Windows.Forms.TabPage
        Me.ProxyDataGridView = New System.Windows.Forms.DataGridView
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ProxyBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnUnproxy = New System.Windows.Forms.Button
        Me.btnProxy = New System.Windows.Forms.Button
        Me.btnNight = New System.Windows.Forms.Button
        Me.btnGeneratePost = New System.Windows.Forms.Button
        Me.btnUnvote = New System.Windows.Forms.Button
        Me.lbVotee = New System.Windows.Forms.ListBox
        Me.btnVote = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.lbVoter = New System.Windows.Forms.ListBox
        Me.txtPost = New System.Windows.Forms.TextBox
        Me.tabSetup = New System.Windows.Forms.TabPage
        Me.chkLargeTitle = New System.Windows.Forms.CheckBox
        Me.chkProxyVoting = New System.Windows.Forms.CheckBox
        Me.txtRandomizeStatus = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rbCustom = New System.Windows.Forms.RadioButton
        Me.rbF11 = New System.Windows.Forms.RadioButton
        Me.rbC9 = New System.Windows.Forms.RadioButton
        Me.Label5 = New System.Windows.Forms.Label
        Me.lbGSPlayers = New System.Windows.Forms.ListBox
        Me.btnRandomize = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnDelPlayer = New System.Windows.Forms.Button
        Me.btnAdd = New System.Windows.Forms.Button
        Me.txtPlayerName = New System.Windows.Forms.TextBox
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.statusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.grpboxOptions = New System.Windows.Forms.GroupBox
        Me.chkConfirmOvervote = New System.Windows.Forms.CheckBox
        CType(Me.PlayersBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MafiaDataSet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridPlayers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tabVoting.SuspendLayout()
        Me.tabGrids.SuspendLayout()
        Me.tabVotes.SuspendLayout()
        Me.tabProxies.SuspendLayout()
        CType(Me.ProxyDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProxyBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSetup.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.grpboxOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'PlayersBindingSource
        '
        Me.PlayersBindingSource.DataMember = "Players"
        Me.PlayersBindingSource.DataSource = Me.MafiaDataSet
        '
        'MafiaDataSet
        '
        Me.MafiaDataSet.DataSetName = "MafiaDataSet"
        Me.MafiaDataSet.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'PlayersTableAdapter
        '
        Me.PlayersTableAdapter.ClearBeforeFill = True
        '
        'TableAdapterManager
        '
        Me.TableAdapterManager.BackupDataSetBeforeUpdate = False
        Me.TableAdapterManager.PlayersTableAdapter = Me.PlayersTableAdapter
        Me.TableAdapterManager.ProxyTableAdapter = Me.ProxyTableAdapter
        Me.TableAdapterManager.RolesTableAdapter = Nothing
        Me.TableAdapterManager.UpdateOrder = Mafia.MafiaDataSetTableAdapters.TableAdapterManager.UpdateOrderOption.InsertUpdateDelete
        '
        'ProxyTableAdapter
        '
        Me.ProxyTableAdapter.ClearBeforeFill = True
        '
        'gridPlayers
        '
        Me.gridPlayers.AllowUserToAddRows = False
        Me.gridPlayers.AllowUserToDeleteRows = False
        Me.gridPlayers.AllowUserToOrderColumns = True
        Me.gridPlayers.AutoGenerateColumns = False
        Me.gridPlayers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridPlayers.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.VoteeDataGridViewTextBoxColumn1, Me.VoterDataGridViewTextBoxColumn1, Me.VoteQuantityDataGridViewTextBoxColumn1, Me.VotedByDataGridViewTextBoxColumn1})
        Me.gridPlayers.DataSource = Me.PlayersBindingSource
        Me.gridPlayers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridPlayers.Location = New System.Drawing.Point(3, 3)
        Me.gridPlayers.Name = "gridPlayers"
        Me.gridPlayers.ReadOnly = True
        Me.gridPlayers.Size = New System.Drawing.Size(755, 211)
        Me.gridPlayers.TabIndex = 11
        '
        'VoteeDataGridViewTextBoxColumn1
        '
        Me.VoteeDataGridViewTextBoxColumn1.DataPropertyName = "Votee"
        Me.VoteeDataGridViewTextBoxColumn1.HeaderText = "Player"
        Me.VoteeDataGridViewTextBoxColumn1.Name = "VoteeDataGridViewTextBoxColumn1"
        Me.VoteeDataGridViewTextBoxColumn1.ReadOnly = True
        '
        'VoterDataGridViewTextBoxColumn1
        '
        Me.VoterDataGridViewTextBoxColumn1.DataPropertyName = "Voter"
        Me.VoterDataGridViewTextBoxColumn1.HeaderText = "Voted For"
        Me.VoterDataGridViewTextBoxColumn1.Name = "VoterDataGridViewTextBoxColumn1"
        Me.VoterDataGridViewTextBoxColumn1.ReadOnly = True
        '
        'VoteQuantityDataGridViewTextBoxColumn1
        '
        Me.VoteQuantityDataGridViewTextBoxColumn1.DataPropertyName = "VoteQuantity"
        Me.VoteQuantityDataGridViewTextBoxColumn1.HeaderText = "Number of Votes"
        Me.VoteQuantityDataGridViewTextBoxColumn1.Name = "VoteQuantityDataGridViewTextBoxColumn1"
        Me.VoteQuantityDataGridViewTextBoxColumn1.ReadOnly = True
        Me.VoteQuantityDataGridViewTextBoxColumn1.Width = 125
        '
        'VotedByDataGridViewTextBoxColumn1
        '
        Me.VotedByDataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.VotedByDataGridViewTextBoxColumn1.DataPropertyName = "VotedBy"
        Me.VotedByDataGridViewTextBoxColumn1.HeaderText = "Voted By..."
        Me.VotedByDataGridViewTextBoxColumn1.Name = "VotedByDataGridViewTextBoxColumn1"
        Me.VotedByDataGridViewTextBoxColumn1.ReadOnly = True
        '
        'VotedByDataGridViewTextBoxColumn
        '
        Me.VotedByDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.VotedByDataGridViewTextBoxColumn.DataPropertyName = "VotedBy"
        Me.VotedByDataGridViewTextBoxColumn.HeaderText = "Voted By..."
        Me.VotedByDataGridViewTextBoxColumn.Name = "VotedByDataGridViewTextBoxColumn"
        Me.VotedByDataGridViewTextBoxColumn.ReadOnly = True
        '
        'VoteQuantityDataGridViewTextBoxColumn
        '
        Me.VoteQuantityDataGridViewTextBoxColumn.DataPropertyName = "VoteQuantity"
        Me.VoteQuantityDataGridViewTextBoxColumn.HeaderText = "Number of Votes"
        Me.VoteQuantityDataGridViewTextBoxColumn.Name = "VoteQuantityDataGridViewTextBoxColumn"
        Me.VoteQuantityDataGridViewTextBoxColumn.ReadOnly = True
        '
        'VoterDataGridViewTextBoxColumn
        '
        Me.VoterDataGridViewTextBoxColumn.DataPropertyName = "Voter"
        Me.VoterDataGridViewTextBoxColumn.HeaderText = "Voter"
        Me.VoterDataGridViewTextBoxColumn.Name = "VoterDataGridViewTextBoxColumn"
        Me.VoterDataGridViewTextBoxColumn.ReadOnly = True
        Me.VoterDataGridViewTextBoxColumn.Visible = False
        '
        'VoteeDataGridViewTextBoxColumn
        '
        Me.VoteeDataGridViewTextBoxColumn.DataPropertyName = "Votee"
        Me.VoteeDataGridViewTextBoxColumn.HeaderText = "Player"
        Me.VoteeDataGridViewTextBoxColumn.Name = "VoteeDataGridViewTextBoxColumn"
        Me.VoteeDataGridViewTextBoxColumn.ReadOnly = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.MenuStrip1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(783, 24)
        Me.MenuStrip1.TabIndex = 17
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.NewGameToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(181, 22)
        Me.ToolStripMenuItem1.Text = "Add Multiple Players"
        '
        'NewGameToolStripMenuItem
        '
        Me.NewGameToolStripMenuItem.Name = "NewGameToolStripMenuItem"
        Me.NewGameToolStripMenuItem.Size = New System.Drawing.Size(181, 22)
        Me.NewGameToolStripMenuItem.Text = "New Game"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(181, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutToolStripMenuItem, Me.HomepageToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'HomepageToolStripMenuItem
        '
        Me.HomepageToolStripMenuItem.Name = "HomepageToolStripMenuItem"
        Me.HomepageToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.HomepageToolStripMenuItem.Text = "Homepage"
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tabVoting)
        Me.tabMain.Controls.Add(Me.tabSetup)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.HotTrack = True
        Me.tabMain.Location = New System.Drawing.Point(0, 24)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(783, 604)
        Me.tabMain.TabIndex = 18
        '
        'tabVoting
        '
        Me.tabVoting.AutoScroll = True
        Me.tabVoting.BackColor = System.Drawing.SystemColors.Control
        Me.tabVoting.Controls.Add(Me.btnCopy)
        Me.tabVoting.Controls.Add(Me.btnClearProxies)
        Me.tabVoting.Controls.Add(Me.btnKillPlayer)
        Me.tabVoting.Controls.Add(Me.tabGrids)
        Me.tabVoting.Controls.Add(Me.btnUnproxy)
        Me.tabVoting.Controls.Add(Me.btnProxy)
        Me.tabVoting.Controls.Add(Me.btnNight)
        Me.tabVoting.Controls.Add(Me.btnGeneratePost)
        Me.tabVoting.Controls.Add(Me.btnUnvote)
        Me.tabVoting.Controls.Add(Me.lbVotee)
        Me.tabVoting.Controls.Add(Me.btnVote)
        Me.tabVoting.Controls.Add(Me.Label1)
        Me.tabVoting.Controls.Add(Me.Label2)
        Me.tabVoting.Controls.Add(Me.lbVoter)
        Me.tabVoting.Controls.Add(Me.txtPost)
        Me.tabVoting.Location = New System.Drawing.Point(4, 22)
        Me.tabVoting.Name = "tabVoting"
        Me.tabVoting.Padding = New System.Windows.Forms.Padding(3)
        Me.tabVoting.Size = New System.Drawing.Size(775, 578)
        Me.tabVoting.TabIndex = 0
        Me.tabVoting.Text = "Votes"
        '
        'btnCopy
        '
        Me.btnCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.btnCopy.Location = New System.Drawing.Point(474, 290)
        Me.btnCopy.MaximumSize = New System.Drawing.Size(75, 25)
        Me.btnCopy.MinimumSize = New System.Drawing.Size(75, 25)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(75, 25)
        Me.btnCopy.TabIndex = 35
        Me.btnCopy.Text = "Copy"
        Me.btnCopy.UseVisualStyleBackColor = True
        '
        'btnClearProxies
        '
        Me.btnClearProxies.Enabled = False
        Me.btnClearProxies.Location = New System.Drawing.Point(575, 33)
        Me.btnClearProxies.Name = "btnClearProxies"
        Me.btnClearProxies.Size = New System.Drawing.Size(75, 38)
        Me.btnClearProxies.TabIndex = 34
        Me.btnClearProxies.Text = "Clear All Proxies"
        Me.btnClearProxies.UseVisualStyleBackColor = True
        '
        'btnKillPlayer
        '
        Me.btnKillPlayer.Location = New System.Drawing.Point(474, 33)
        Me.btnKillPlayer.Name = "btnKillPlayer"
        Me.btnKillPlayer.Size = New System.Drawing.Size(75, 23)
        Me.btnKillPlayer.TabIndex = 33
        Me.btnKillPlayer.Text = "Kill Player"
        Me.btnKillPlayer.UseVisualStyleBackColor = True
        '
        'tabGrids
        '
        Me.tabGrids.Anchor = CType(((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.tabGrids.Controls.Add(Me.tabVotes)
        Me.tabGrids.Controls.Add(Me.tabProxies)
        Me.tabGrids.Location = New System.Drawing.Point(3, 314)
        Me.tabGrids.Multiline = True
        Me.tabGrids.Name = "tabGrids"
        Me.tabGrids.SelectedIndex = 0
        Me.tabGrids.Size = New System.Drawing.Size(769, 243)
        Me.tabGrids.TabIndex = 32
        '
        'tabVotes
        '
        Me.tabVotes.Controls.Add(Me.gridPlayers)
        Me.tabVotes.Location = New System.Drawing.Point(4, 22)
        Me.tabVotes.Name = "tabVotes"
        Me.tabVotes.Padding = New System.Windows.Forms.Padding(3)
        Me.tabVotes.Size = New System.Drawing.Size(761, 217)
        Me.tabVotes.TabIndex = 0
        Me.tabVotes.Text = "Votes"
        Me.tabVotes.UseVisualStyleBackColor = True
        '
        'tabProxies
        '
        Me.tabProxies.AutoScroll = True
        Me.tabProxies.Controls.Add(Me.ProxyDataGridView)
        Me.tabProxies.Location = New System.Drawing.Point(4, 22)
        Me.tabProxies.Name = "tabProxies"
        Me.tabProxies.Padding = New System.Windows.Forms.Padding(3)
        Me.tabProxies.Size = New System.Drawing.Size(761, 217)
        Me.tabProxies.TabIndex = 1
        Me.tabProxies.Text = "Proxies"
        Me.tabProxies.UseVisualStyleBackColor = True
        '
        'ProxyDataGridView
        '
        Me.ProxyDataGridView.AllowUserToAddRows = False
        Me.ProxyDataGridView.AllowUserToDeleteRows = False
        Me.ProxyDataGridView.AllowUserToOrderColumns = True
        Me.ProxyDataGridView.AutoGenerateColumns = False
        Me.ProxyDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ProxyDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2})
        Me.ProxyDataGridView.DataSource = Me.ProxyBindingSource
        Me.ProxyDataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProxyDataGridView.Location = New System.Drawing.Point(3, 3)
        Me.ProxyDataGridView.Name = "ProxyDataGridView"
        Me.ProxyDataGridView.ReadOnly = True
        Me.ProxyDataGridView.Size = New System.Drawing.Size(755, 211)
        Me.ProxyDataGridView.TabIndex = 0
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "Votee"
        Me.DataGridViewTextBoxColumn1.HeaderText = "Player"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "Proxy"
        Me.DataGridViewTextBoxColumn2.HeaderText = "Proxy"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'ProxyBindingSource
        '
        Me.ProxyBindingSource.DataMember = "Proxy"
        Me.ProxyBindingSource.DataSource = Me.MafiaDataSet
        '
        'btnUnproxy
        '
        Me.btnUnproxy.Enabled = False
        Me.btnUnproxy.Location = New System.Drawing.Point(379, 62)
        Me.btnUnproxy.Name = "btnUnproxy"
        Me.btnUnproxy.Size = New System.Drawing.Size(75, 23)
        Me.btnUnproxy.TabIndex = 31
        Me.btnUnproxy.Text = "Unproxy"
        Me.btnUnproxy.UseVisualStyleBackColor = True
        '
        'btnProxy
        '
        Me.btnProxy.Enabled = False
        Me.btnProxy.Location = New System.Drawing.Point(379, 33)
        Me.btnProxy.Name = "btnProxy"
        Me.btnProxy.Size = New System.Drawing.Size(75, 23)
        Me.btnProxy.TabIndex = 30
        Me.btnProxy.Text = "Proxy"
        Me.btnProxy.UseVisualStyleBackColor = True
        '
        'btnNight
        '
        Me.btnNight.Location = New System.Drawing.Point(474, 62)
        Me.btnNight.Name = "btnNight"
        Me.btnNight.Size = New System.Drawing.Size(75, 23)
        Me.btnNight.TabIndex = 29
        Me.btnNight.Text = "Night"
        '
        'btnGeneratePost
        '
        Me.btnGeneratePost.Location = New System.Drawing.Point(656, 33)
        Me.btnGeneratePost.Name = "btnGeneratePost"
        Me.btnGeneratePost.Size = New System.Drawing.Size(75, 38)
        Me.btnGeneratePost.TabIndex = 26
        Me.btnGeneratePost.Text = "Generate Post"
        Me.btnGeneratePost.UseVisualStyleBackColor = True
        '
        'btnUnvote
        '
        Me.btnUnvote.Location = New System.Drawing.Point(286, 62)
        Me.btnUnvote.Name = "btnUnvote"
        Me.btnUnvote.Size = New System.Drawing.Size(75, 23)
        Me.btnUnvote.TabIndex = 25
        Me.btnUnvote.Text = "Unvote"
        Me.btnUnvote.UseVisualStyleBackColor = True
        '
        'lbVotee
        '
        Me.lbVotee.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbVotee.DataSource = Me.PlayersBindingSource
        Me.lbVotee.DisplayMember = "Votee"
        Me.lbVotee.FormattingEnabled = True
        Me.lbVotee.Location = New System.Drawing.Point(143, 33)
        Me.lbVotee.MaximumSize = New System.Drawing.Size(134, 260)
        Me.lbVotee.MinimumSize = New System.Drawing.Size(134, 251)
        Me.lbVotee.Name = "lbVotee"
        Me.lbVotee.Size = New System.Drawing.Size(134, 251)
        Me.lbVotee.TabIndex = 17
        '
        'btnVote
        '
        Me.btnVote.Location = New System.Drawing.Point(286, 33)
        Me.btnVote.Name = "btnVote"
        Me.btnVote.Size = New System.Drawing.Size(75, 23)
        Me.btnVote.TabIndex = 24
        Me.btnVote.Text = "Vote"
        Me.btnVote.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(177, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(54, 16)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Votees"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(40, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 16)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Voters"
        '
        'lbVoter
        '
        Me.lbVoter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbVoter.FormattingEnabled = True
        Me.lbVoter.Location = New System.Drawing.Point(3, 33)
        Me.lbVoter.MaximumSize = New System.Drawing.Size(134, 260)
        Me.lbVoter.MinimumSize = New System.Drawing.Size(134, 251)
        Me.lbVoter.Name = "lbVoter"
        Me.lbVoter.Size = New System.Drawing.Size(134, 251)
        Me.lbVoter.TabIndex = 20
        '
        'txtPost
        '
        Me.txtPost.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPost.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPost.Location = New System.Drawing.Point(283, 91)
        Me.txtPost.MaximumSize = New System.Drawing.Size(6000, 193)
        Me.txtPost.MinimumSize = New System.Drawing.Size(445, 193)
        Me.txtPost.Multiline = True
        Me.txtPost.Name = "txtPost"
        Me.txtPost.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtPost.Size = New System.Drawing.Size(445, 193)
        Me.txtPost.TabIndex = 23
        '
        'tabSetup
        '
        Me.tabSetup.BackColor = System.Drawing.SystemColors.Control
        Me.tabSetup.Controls.Add(Me.grpboxOptions)
        Me.tabSetup.Controls.Add(Me.txtRandomizeStatus)
        Me.tabSetup.Controls.Add(Me.GroupBox1)
        Me.tabSetup.Controls.Add(Me.Label5)
        Me.tabSetup.Controls.Add(Me.lbGSPlayers)
        Me.tabSetup.Controls.Add(Me.btnRandomize)
        Me.tabSetup.Controls.Add(Me.Label3)
        Me.tabSetup.Controls.Add(Me.btnDelPlayer)
        Me.tabSetup.Controls.Add(Me.btnAdd)
        Me.tabSetup.Controls.Add(Me.txtPlayerName)
        Me.tabSetup.Location = New System.Drawing.Point(4, 22)
        Me.tabSetup.Name = "tabSetup"
        Me.tabSetup.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSetup.Size = New System.Drawing.Size(775, 578)
        Me.tabSetup.TabIndex = 1
        Me.tabSetup.Text = "Game Setup"
        '
        'chkLargeTitle
        '
        Me.chkLargeTitle.AutoSize = True
        Me.chkLargeTitle.Location = New System.Drawing.Point(15, 42)
        Me.chkLargeTitle.Name = "chkLargeTitle"
        Me.chkLargeTitle.Size = New System.Drawing.Size(98, 17)
        Me.chkLargeTitle.TabIndex = 42
        Me.chkLargeTitle.Text = "Use Large Title"
        Me.chkLargeTitle.UseVisualStyleBackColor = True
        '
        'chkProxyVoting
        '
        Me.chkProxyVoting.AutoSize = True
        Me.chkProxyVoting.Location = New System.Drawing.Point(15, 19)
        Me.chkProxyVoting.Name = "chkProxyVoting"
        Me.chkProxyVoting.Size = New System.Drawing.Size(113, 17)
        Me.chkProxyVoting.TabIndex = 41
        Me.chkProxyVoting.Text = "Allow Proxy Voting"
        Me.chkProxyVoting.UseVisualStyleBackColor = True
        '
        'txtRandomizeStatus
        '
        Me.txtRandomizeStatus.Enabled = False
        Me.txtRandomizeStatus.Location = New System.Drawing.Point(355, 188)
        Me.txtRandomizeStatus.Multiline = True
        Me.txtRandomizeStatus.Name = "txtRandomizeStatus"
        Me.txtRandomizeStatus.Size = New System.Drawing.Size(332, 91)
        Me.txtRandomizeStatus.TabIndex = 40
        Me.txtRandomizeStatus.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbCustom)
        Me.GroupBox1.Controls.Add(Me.rbF11)
        Me.GroupBox1.Controls.Add(Me.rbC9)
        Me.GroupBox1.Enabled = False
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(380, 25)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(200, 100)
        Me.GroupBox1.TabIndex = 39
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Game Type -- Coming Soon"
        Me.GroupBox1.Visible = False
        '
        'rbCustom
        '
        Me.rbCustom.AutoSize = True
        Me.rbCustom.Enabled = False
        Me.rbCustom.Location = New System.Drawing.Point(13, 65)
        Me.rbCustom.Name = "rbCustom"
        Me.rbCustom.Size = New System.Drawing.Size(69, 17)
        Me.rbCustom.TabIndex = 2
        Me.rbCustom.TabStop = True
        Me.rbCustom.Text = "Custom..."
        Me.rbCustom.UseVisualStyleBackColor = True
        '
        'rbF11
        '
        Me.rbF11.AutoSize = True
        Me.rbF11.Enabled = False
        Me.rbF11.Location = New System.Drawing.Point(13, 42)
        Me.rbF11.Name = "rbF11"
        Me.rbF11.Size = New System.Drawing.Size(43, 17)
        Me.rbF11.TabIndex = 1
        Me.rbF11.TabStop = True
        Me.rbF11.Text = "F11"
        Me.rbF11.UseVisualStyleBackColor = True
        '
        'rbC9
        '
        Me.rbC9.AutoSize = True
        Me.rbC9.Enabled = False
        Me.rbC9.Location = New System.Drawing.Point(13, 19)
        Me.rbC9.Name = "rbC9"
        Me.rbC9.Size = New System.Drawing.Size(38, 17)
        Me.rbC9.TabIndex = 0
        Me.rbC9.TabStop = True
        Me.rbC9.Text = "C9"
        Me.rbC9.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(239, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(78, 13)
        Me.Label5.TabIndex = 37
        Me.Label5.Text = "Current Players"
        '
        'lbGSPlayers
        '
        Me.lbGSPlayers.DataSource = Me.PlayersBindingSource
        Me.lbGSPlayers.DisplayMember = "Votee"
        Me.lbGSPlayers.FormattingEnabled = True
        Me.lbGSPlayers.Location = New System.Drawing.Point(215, 25)
        Me.lbGSPlayers.Name = "lbGSPlayers"
        Me.lbGSPlayers.Size = New System.Drawing.Size(127, 251)
        Me.lbGSPlayers.TabIndex = 36
        '
        'btnRandomize
        '
        Me.btnRandomize.Enabled = False
        Me.btnRandomize.Location = New System.Drawing.Point(426, 131)
        Me.btnRandomize.Name = "btnRandomize"
        Me.btnRandomize.Size = New System.Drawing.Size(105, 23)
        Me.btnRandomize.TabIndex = 35
        Me.btnRandomize.Text = "Randomize Game"
        Me.btnRandomize.UseVisualStyleBackColor = True
        Me.btnRandomize.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 25)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 13)
        Me.Label3.TabIndex = 32
        Me.Label3.Text = "Player Name:"
        '
        'btnDelPlayer
        '
        Me.btnDelPlayer.Image = My.Resources.ButtonIcons.Critical
        Me.btnDelPlayer.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDelPlayer.Location = New System.Drawing.Point(106, 61)
        Me.btnDelPlayer.Name = "btnDelPlayer"
        Me.btnDelPlayer.Size = New System.Drawing.Size(78, 31)
        Me.btnDelPlayer.TabIndex = 31
        Me.btnDelPlayer.Text = "Remove"
        Me.btnDelPlayer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDelPlayer.UseVisualStyleBackColor = True
        '
        'btnAdd
        '
        Me.btnAdd.BackColor = System.Drawing.SystemColors.Control
        Me.btnAdd.Image = My.Resources.ButtonIcons.OK
        Me.btnAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAdd.Location = New System.Drawing.Point(22, 61)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(78, 31)
        Me.btnAdd.TabIndex = 30
        Me.btnAdd.Text = "Add"
        Me.btnAdd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'txtPlayerName
        '
        Me.txtPlayerName.Location = New System.Drawing.Point(84, 22)
        Me.txtPlayerName.Name = "txtPlayerName"
        Me.txtPlayerName.Size = New System.Drawing.Size(100, 20)
        Me.txtPlayerName.TabIndex = 29
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statusLabel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 606)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(783, 22)
        Me.StatusStrip1.TabIndex = 19
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'statusLabel
        '
        Me.statusLabel.Name = "statusLabel"
        Me.statusLabel.Size = New System.Drawing.Size(111, 17)
        Me.statusLabel.Text = "ToolStripStatusLabel1"
        '
        'grpboxOptions
        '
        Me.grpboxOptions.Controls.Add(Me.chkConfirmOvervote)
        Me.grpboxOptions.Controls.Add(Me.chkProxyVoting)
        Me.grpboxOptions.Controls.Add(Me.chkLargeTitle)
        Me.grpboxOptions.Location = New System.Drawing.Point(22, 110)
        Me.grpboxOptions.Name = "grpboxOptions"
        Me.grpboxOptions.Size = New System.Drawing.Size(162, 203)
        Me.grpboxOptions.TabIndex = 43
        Me.grpboxOptions.TabStop = False
        Me.grpboxOptions.Text = "Options"
        '
        'chkConfirmOvervote
        '
        Me.chkConfirmOvervote.AutoSize = True
        Me.chkConfirmOvervote.Location = New System.Drawing.Point(15, 65)
        Me.chkConfirmOvervote.Name = "chkConfirmOvervote"
        Me.chkConfirmOvervote.Size = New System.Drawing.Size(145, 17)
        Me.chkConfirmOvervote.TabIndex = 43
        Me.chkConfirmOvervote.Text = "Confirm Overwriten Votes"
        Me.chkConfirmOvervote.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(783, 628)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(785, 500)
        Me.Name = "frmMain"
        Me.Text = "Mafia Vote Counter"
        CType(Me.PlayersBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MafiaDataSet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PlayersBindingSource.Sort = "Votee"
        CType(Me.gridPlayers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.tabMain.ResumeLayout(False)
        Me.tabVoting.ResumeLayout(False)
        Me.tabVoting.PerformLayout()
        Me.tabGrids.ResumeLayout(False)
        Me.tabVotes.ResumeLayout(False)
        Me.tabProxies.ResumeLayout(False)
        CType(Me.ProxyDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProxyBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSetup.ResumeLayout(False)
        Me.tabSetup.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.grpboxOptions.ResumeLayout(False)
        Me.grpboxOptions.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MafiaDataSet As Mafia.MafiaDataSet
    Friend WithEvents PlayersBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents PlayersTableAdapter As Mafia.MafiaDataSetTableAdapters.PlayersTableAdapter
    Friend WithEvents TableAdapterManager As Mafia.MafiaDataSetTableAdapters.TableAdapterManager
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gridPlayers As System.Windows.Forms.DataGridView
    Friend WithEvents VotedByDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VoteQuantityDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VoterDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VoteeDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewGameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HomepageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tabVoting As System.Windows.Forms.TabPage
    Friend WithEvents tabSetup As System.Windows.Forms.TabPage
    Friend WithEvents btnNight As System.Windows.Forms.Button
    Friend WithEvents btnGeneratePost As System.Windows.Forms.Button
    Friend WithEvents btnUnvote As System.Windows.Forms.Button
    Friend WithEvents txtPost As System.Windows.Forms.TextBox
    Friend WithEvents lbVotee As System.Windows.Forms.ListBox
    Friend WithEvents btnVote As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lbVoter As System.Windows.Forms.ListBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnDelPlayer As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents txtPlayerName As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lbGSPlayers As System.Windows.Forms.ListBox
    Friend WithEvents btnRandomize As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbCustom As System.Windows.Forms.RadioButton
    Friend WithEvents rbF11 As System.Windows.Forms.RadioButton
    Friend WithEvents rbC9 As System.Windows.Forms.RadioButton
    Friend WithEvents txtRandomizeStatus As System.Windows.Forms.TextBox
    Friend WithEvents chkProxyVoting As System.Windows.Forms.CheckBox
    Friend WithEvents btnUnproxy As System.Windows.Forms.Button
    Friend WithEvents btnProxy As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tabGrids As System.Windows.Forms.TabControl
    Friend WithEvents tabVotes As System.Windows.Forms.TabPage
    Friend WithEvents tabProxies As System.Windows.Forms.TabPage
    Friend WithEvents ProxyTableAdapter As Mafia.MafiaDataSetTableAdapters.ProxyTableAdapter
    Friend WithEvents ProxyBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents ProxyDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnKillPlayer As System.Windows.Forms.Button
    Friend WithEvents btnClearProxies As System.Windows.Forms.Button
    Friend WithEvents chkLargeTitle As System.Windows.Forms.CheckBox
    Friend WithEvents btnCopy As System.Windows.Forms.Button
    Friend WithEvents VoteeDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VoterDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VoteQuantityDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VotedByDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents statusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents grpboxOptions As System.Windows.Forms.GroupBox
    Friend WithEvents chkConfirmOvervote As System.Windows.Forms.CheckBox

End Class
End Namespace
