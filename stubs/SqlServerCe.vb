' Stand-in for SQL Server Compact (System.Data.SqlServerCe), which cannot be had on these machines.
' It holds only the members that the vote counter's table adapters call and hands the work on to
' SQLite through Mono.Data.Sqlite. Like SQL Server Compact, it resolves |DataDirectory| in the
' Data Source and refuses to open a database file that does not exist.
Imports System.Data.Common
Imports System.IO
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    Public Class SqlCeException
        Inherits DbException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class SqlCeConnection

        Friend Inner As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Property ConnectionString As String

        ''' <summary>The database file, with |DataDirectory| resolved.</summary>
        Public ReadOnly Property DataSource As String
            Get
                Dim builder As New DbConnectionStringBuilder()
                builder.ConnectionString = ConnectionString
                Dim path As String = CStr(builder("Data Source"))
                Dim dataDirectory As String = CStr(AppDomain.CurrentDomain.GetData("DataDirectory"))
                If dataDirectory Is Nothing Then dataDirectory = AppDomain.CurrentDomain.BaseDirectory
                path = path.Replace("|DataDirectory|", dataDirectory.TrimEnd("\"c, "/"c) & "\")
                Return path.Replace("\"c, IO.Path.DirectorySeparatorChar)
            End Get
        End Property

        Public Sub Open()
            Dim path As String = DataSource
            If Not File.Exists(path) Then
                Throw New SqlCeException("The database file cannot be found. Check the path to the database. [ Data Source = " & path & " ]")
            End If
            Inner = New SqliteConnection("Data Source=" & path)
            Inner.Open()
        End Sub

        Public Sub Close()
            If Inner IsNot Nothing Then Inner.Close()
            Inner = Nothing
        End Sub
    End Class

    Public Class SqlCeParameter
        Public Sub New(ByVal parameterName As String, ByVal value As Object)
            Me.ParameterName = parameterName
            Me.Value = value
        End Sub

        Public Property ParameterName As String
        Public Property Value As Object
    End Class

    Public Class SqlCeCommand

        Public Sub New(ByVal commandText As String, ByVal connection As SqlCeConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        Public Property CommandText As String
        Public Property Connection As SqlCeConnection
        Public ReadOnly Property Parameters As New List(Of SqlCeParameter)

        Friend Function ToSqlite() As SqliteCommand
            Dim command As New SqliteCommand(CommandText, Connection.Inner)
            For Each parameter As SqlCeParameter In Parameters
                command.Parameters.AddWithValue(parameter.ParameterName, If(parameter.Value, DBNull.Value))
            Next
            Return command
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using command As SqliteCommand = ToSqlite()
                Return command.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using command As SqliteCommand = ToSqlite()
                Return command.ExecuteScalar()
            End Using
        End Function
    End Class

    Public Class SqlCeDataAdapter
        Public Sub New(ByVal selectCommand As SqlCeCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Public Property SelectCommand As SqlCeCommand

        ''' <summary>
        ''' This stub never opens the connection itself: the command is built on Connection.Inner,
        ''' which is only set by Open, so the connection must already be open before Fill. The
        ''' library's adapter instead opens a closed connection for the fill and closes it again
        ''' afterwards.
        ''' </summary>
        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Using command As SqliteCommand = SelectCommand.ToSqlite()
                Using adapter As New SqliteDataAdapter(command)
                    Return adapter.Fill(dataTable)
                End Using
            End Using
        End Function
    End Class

    Public Class SqlCeEngine
        Private ReadOnly connectionString As String

        Public Sub New(ByVal connectionString As String)
            Me.connectionString = connectionString
        End Sub

        ''' <summary>Makes a new, empty database file; fails where one is already there.</summary>
        Public Sub CreateDatabase()
            Dim path As String = New SqlCeConnection(connectionString).DataSource
            If File.Exists(path) Then
                Throw New SqlCeException("The database file already exists. [ Data Source = " & path & " ]")
            End If
            SqliteConnection.CreateFile(path)
        End Sub
    End Class
End Namespace
