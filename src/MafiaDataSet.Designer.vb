Imports System.ComponentModel
Imports System.Data.SqlServerCe
Imports System.IO

Namespace Mafia

    ''' <summary>
    ''' The game: its players with their votes, and the proxies.
    ''' </summary>
    <DesignerCategory("code")> _
    Partial Public Class MafiaDataSet
        Inherits DataSet

        Public Sub New()
            DataSetName = "MafiaDataSet"
            Tables.Add(New PlayersDataTable())
            Tables.Add(New ProxyDataTable())
        End Sub

        Public ReadOnly Property Players() As PlayersDataTable
            Get
                Return CType(Tables("Players"), PlayersDataTable)
            End Get
        End Property

        Public ReadOnly Property Proxy() As ProxyDataTable
            Get
                Return CType(Tables("Proxy"), ProxyDataTable)
            End Get
        End Property

        ''' <summary>
        ''' Votee is the player, Voter the player they voted for, VotedBy the names of those who
        ''' voted for them ("a, b, c") and VoteQuantity how many they are.
        ''' </summary>
        Public Class PlayersDataTable
            Inherits DataTable

            Public Sub New()
                MyBase.New("Players")
                Columns.Add("Votee", GetType(String))
                Columns.Add("Voter", GetType(String))
                Columns.Add("VoteQuantity", GetType(Integer))
                Columns.Add("VotedBy", GetType(String))
                PrimaryKey = New DataColumn() {Columns("Votee")}
            End Sub
        End Class

        ''' <summary>
        ''' Each player, with the player who holds their vote by proxy, if any.
        ''' </summary>
        Public Class ProxyDataTable
            Inherits DataTable

            Public Sub New()
                MyBase.New("Proxy")
                Columns.Add("Votee", GetType(String))
                Columns.Add("Proxy", GetType(String))
                PrimaryKey = New DataColumn() {Columns("Votee")}
            End Sub
        End Class
    End Class
End Namespace

Namespace Mafia.MafiaDataSetTableAdapters

    ''' <summary>
    ''' Runs the table adapters' SQL on the program's database, with the values as parameters @p0,
    ''' @p1, … A first run makes the database from the schema that ships with the program.
    ''' </summary>
    Friend Module MafiaDatabase

        Private Function NewCommand(ByVal sql As String, ByVal values() As Object) As SqlCeCommand
            Dim connection As New SqlCeConnection(My.Settings.MafiaDBConnectionString)
            If Not File.Exists(connection.DataSource) Then CreateDatabase(connection)
            connection.Open()
            Dim command As New SqlCeCommand(sql, connection)
            For i As Integer = 0 To values.Length - 1
                command.Parameters.Add(New SqlCeParameter("@p" & i, values(i)))
            Next
            Return command
        End Function

        Private Sub CreateDatabase(ByVal connection As SqlCeConnection)
            Directory.CreateDirectory(Path.GetDirectoryName(connection.DataSource))
            Dim engine As New SqlCeEngine(connection.ConnectionString)
            engine.CreateDatabase()
            Dim schema As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MafiaDB.sql"))
            For Each statement As String In schema.Split(";"c)
                If statement.Trim() <> "" Then NonQuery(statement)
            Next
        End Sub

        Friend Function NonQuery(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
            Dim command As SqlCeCommand = NewCommand(sql, values)
            Try
                Return command.ExecuteNonQuery()
            Finally
                command.Connection.Close()
            End Try
        End Function

        ''' <summary>The first column of the first row; Nothing for no row or a NULL.</summary>
        Friend Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
            Dim command As SqlCeCommand = NewCommand(sql, values)
            Try
                Dim value As Object = command.ExecuteScalar()
                If value Is DBNull.Value Then Return Nothing
                Return value
            Finally
                command.Connection.Close()
            End Try
        End Function

        Friend Function Fill(ByVal dataTable As DataTable, ByVal sql As String) As Integer
            Dim command As SqlCeCommand = NewCommand(sql, New Object() {})
            Try
                Return New SqlCeDataAdapter(command).Fill(dataTable)
            Finally
                command.Connection.Close()
            End Try
        End Function
    End Module

    <DesignerCategory("code")> _
    Partial Public Class PlayersTableAdapter
        Inherits Component

        Public Property ClearBeforeFill As Boolean = True

        Public Function Fill(ByVal dataTable As MafiaDataSet.PlayersDataTable) As Integer
            If ClearBeforeFill Then dataTable.Clear()
            Return MafiaDatabase.Fill(dataTable, "SELECT Votee, Voter, VoteQuantity, VotedBy FROM Players")
        End Function

        Public Function AddPlayer(ByVal Votee As String, ByVal Voter As String, ByVal VoteQuantity As Integer, ByVal VotedBy As String) As Integer
            Return NonQuery("INSERT INTO Players (Votee, Voter, VoteQuantity, VotedBy) VALUES (@p0, @p1, @p2, @p3)", Votee, Voter, VoteQuantity, VotedBy)
        End Function

        Public Function GetVotedBy(ByVal Votee As String) As Object
            Return Scalar("SELECT VotedBy FROM Players WHERE Votee = @p0", Votee)
        End Function

        Public Function GetVoteQuantity(ByVal Votee As String) As Object
            Return Scalar("SELECT VoteQuantity FROM Players WHERE Votee = @p0", Votee)
        End Function

        ''' <summary>The player that Votee voted for.</summary>
        Public Function GetVotedFor(ByVal Votee As String) As Object
            Return Scalar("SELECT Voter FROM Players WHERE Votee = @p0", Votee)
        End Function

        Public Function UpdateVote(ByVal VoteQuantity As Integer, ByVal VotedBy As String, ByVal Votee As String) As Integer
            Return NonQuery("UPDATE Players SET VoteQuantity = @p0, VotedBy = @p1 WHERE Votee = @p2", VoteQuantity, VotedBy, Votee)
        End Function

        ''' <summary>Records that Votee voted for Voter; "" clears it.</summary>
        Public Function AddVotedFor(ByVal Voter As String, ByVal Votee As String) As Integer
            Return NonQuery("UPDATE Players SET Voter = @p0 WHERE Votee = @p1", Voter, Votee)
        End Function

        Public Function ClearVotedBy(ByVal Votee As String) As Integer
            Return NonQuery("UPDATE Players SET VotedBy = '' WHERE Votee = @p0", Votee)
        End Function

        Public Function ChangeVoteQuantity(ByVal VoteQuantity As Integer, ByVal Votee As String) As Integer
            Return NonQuery("UPDATE Players SET VoteQuantity = @p0 WHERE Votee = @p1", VoteQuantity, Votee)
        End Function

        Public Function DeletePlayer(ByVal Votee As String) As Integer
            Return NonQuery("DELETE FROM Players WHERE Votee = @p0", Votee)
        End Function

        ''' <summary>Clears the vote of every player who voted for Voter.</summary>
        Public Function ClearVotedFor(ByVal Voter As String) As Integer
            Return NonQuery("UPDATE Players SET Voter = '' WHERE Voter = @p0", Voter)
        End Function

        Public Function GoToNight() As Integer
            Return NonQuery("UPDATE Players SET Voter = '', VoteQuantity = 0, VotedBy = ''")
        End Function

        Public Function NewGame() As Integer
            Return NonQuery("DELETE FROM Players")
        End Function
    End Class

    <DesignerCategory("code")> _
    Partial Public Class ProxyTableAdapter
        Inherits Component

        Public Property ClearBeforeFill As Boolean = True

        Public Function Fill(ByVal dataTable As MafiaDataSet.ProxyDataTable) As Integer
            If ClearBeforeFill Then dataTable.Clear()
            Return MafiaDatabase.Fill(dataTable, "SELECT Votee, Proxy FROM Proxy")
        End Function

        Public Function AddPlayer(ByVal Votee As String) As Integer
            Return NonQuery("INSERT INTO Proxy (Votee, Proxy) VALUES (@p0, '')", Votee)
        End Function

        Public Function GetNumProxies() As Object
            Return Scalar("SELECT COUNT(*) FROM Proxy WHERE Proxy <> ''")
        End Function

        Public Function GetProxy(ByVal Votee As String) As Object
            Return Scalar("SELECT Proxy FROM Proxy WHERE Votee = @p0", Votee)
        End Function

        ''' <summary>Proxy now votes for Votee; "" or Nothing clears it.</summary>
        Public Function SetProxy(ByVal Proxy As String, ByVal Votee As String) As Integer
            Return NonQuery("UPDATE Proxy SET Proxy = @p0 WHERE Votee = @p1", Proxy, Votee)
        End Function

        Public Function GetVoteesWithProxy() As MafiaDataSet.ProxyDataTable
            Dim dataTable As New MafiaDataSet.ProxyDataTable()
            MafiaDatabase.Fill(dataTable, "SELECT Votee, Proxy FROM Proxy WHERE Proxy <> ''")
            Return dataTable
        End Function

        Public Function GoToNight() As Integer
            Return NonQuery("UPDATE Proxy SET Proxy = ''")
        End Function

        Public Function DeletePlayer(ByVal Votee As String) As Integer
            Return NonQuery("DELETE FROM Proxy WHERE Votee = @p0", Votee)
        End Function

        ''' <summary>Clears every proxy that Proxy holds.</summary>
        Public Function RemoveAllProxiedVotesFromPlayer(ByVal Proxy As String) As Integer
            Return NonQuery("UPDATE Proxy SET Proxy = '' WHERE Proxy = @p0", Proxy)
        End Function

        Public Function NewGame() As Integer
            Return NonQuery("DELETE FROM Proxy")
        End Function
    End Class

    <DesignerCategory("code")> _
    Partial Public Class TableAdapterManager
        Inherits Component

        Public Enum UpdateOrderOption
            InsertUpdateDelete = 0
            UpdateInsertDelete = 1
        End Enum

        Public Property UpdateOrder As UpdateOrderOption
        Public Property BackupDataSetBeforeUpdate As Boolean
        Public Property PlayersTableAdapter As PlayersTableAdapter
        Public Property ProxyTableAdapter As ProxyTableAdapter
        ''' <summary>The database holds no roles table, so this stays Nothing.</summary>
        Public Property RolesTableAdapter As Component

        ''' <summary>
        ''' Writes the rows added, changed and deleted in the dataset back to the database: a
        ''' changed or deleted row goes by its original key, and a changed or added row goes in anew.
        ''' </summary>
        Public Function UpdateAll(ByVal dataSet As MafiaDataSet) As Integer
            Dim count As Integer = 0
            Dim gone As DataViewRowState = DataViewRowState.Deleted Or DataViewRowState.ModifiedOriginal
            Dim current As DataViewRowState = DataViewRowState.Added Or DataViewRowState.ModifiedCurrent
            For Each table As DataTable In New DataTable() {dataSet.Players, dataSet.Proxy}
                For Each row As DataRow In table.Select("", "", gone)
                    count += NonQuery("DELETE FROM " & table.TableName & " WHERE Votee = @p0", row("Votee", DataRowVersion.Original))
                Next
                Dim columns As String = String.Join(", ", table.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
                Dim values As String = String.Join(", ", table.Columns.Cast(Of DataColumn)().Select(Function(c) "@p" & c.Ordinal))
                For Each row As DataRow In table.Select("", "", current)
                    count += NonQuery("INSERT INTO " & table.TableName & " (" & columns & ") VALUES (" & values & ")", row.ItemArray)
                Next
            Next
            dataSet.AcceptChanges()
            Return count
        End Function
    End Class
End Namespace
