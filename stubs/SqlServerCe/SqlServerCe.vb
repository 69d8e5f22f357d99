' Stand-in for SQL Server Compact: the members the service calls, handing every statement on to
' SQLite (Mono.Data.Sqlite). A database file is made by SqlCeEngine.CreateDatabase; opening a
' missing one fails, as with SQL Server Compact.
Imports System.Data.Common
Imports System.IO
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe
  Public Class SqlCeConnectionStringBuilder
    Inherits DbConnectionStringBuilder

    Public Sub New()
    End Sub

    Public Sub New(ConnectionString As String)
      Me.ConnectionString = ConnectionString
    End Sub

    Public Property DataSource As String
      Get
        Return If(ContainsKey("Data Source"), CStr(Me("Data Source")), "")
      End Get
      Set(value As String)
        Me("Data Source") = value
      End Set
    End Property

    Friend Function ToSqlite() As String
      Return New SqliteConnectionStringBuilder() With {.DataSource = DataSource, .FailIfMissing = True, .Enlist = False}.ConnectionString
    End Function
  End Class

  Public Class SqlCeEngine
    Implements IDisposable

    Private ReadOnly mConnectionString As String

    Public Sub New(ConnectionString As String)
      mConnectionString = ConnectionString
    End Sub

    ''' <summary>Creates the empty database file; it must not exist yet.</summary>
    Public Sub CreateDatabase()
      Dim file As String = New SqlCeConnectionStringBuilder(mConnectionString).DataSource
      ' An existing file raises IOException here, whereas SQL Server Compact throws
      ' SqlCeException.
      If IO.File.Exists(file) Then Throw New IOException("The database file already exists: " & file)
      SqliteConnection.CreateFile(file)
    End Sub

    ''' <summary>Nothing stays open between calls here, so there is nothing to release.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
  End Class

  Public Class SqlCeConnection
    Implements IDisposable

    Friend ReadOnly Inner As SqliteConnection

    Public Sub New(ConnectionString As String)
      Inner = New SqliteConnection(New SqlCeConnectionStringBuilder(ConnectionString).ToSqlite())
    End Sub

    Public ReadOnly Property State As ConnectionState
      Get
        Return Inner.State
      End Get
    End Property

    Public Sub Open()
      ' Opening a missing file fails with Mono.Data.Sqlite's exception, not with the
      ' SqlCeException that SQL Server Compact throws.
      Inner.Open()
    End Sub

    Public Function CreateCommand() As SqlCeCommand
      Return New SqlCeCommand("", Me)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
      Inner.Dispose()
    End Sub
  End Class

  Public Class SqlCeParameter
    Friend ReadOnly Name As String
    Friend ReadOnly Value As Object

    Public Sub New(ParameterName As String, Value As Object)
      Name = ParameterName
      Me.Value = Value
    End Sub
  End Class

  Public Class SqlCeParameterCollection
    Private ReadOnly mCommand As SqliteCommand

    Friend Sub New(Command As SqliteCommand)
      mCommand = Command
    End Sub

    ''' <summary>Nothing is stored as NULL.</summary>
    Public Function Add(Parameter As SqlCeParameter) As SqlCeParameter
      mCommand.Parameters.AddWithValue(Parameter.Name, If(Parameter.Value, DBNull.Value))
      Return Parameter
    End Function

    Public Function AddWithValue(ParameterName As String, Value As Object) As SqlCeParameter
      Return Add(New SqlCeParameter(ParameterName, Value))
    End Function
  End Class

  Public Class SqlCeCommand
    Implements IDisposable

    Private ReadOnly mCommand As SqliteCommand

    Public Sub New(CommandText As String, Connection As SqlCeConnection)
      mCommand = New SqliteCommand(CommandText, Connection.Inner)
      Parameters = New SqlCeParameterCollection(mCommand)
    End Sub

    Public ReadOnly Property Parameters As SqlCeParameterCollection

    Public Property CommandText As String
      Get
        Return mCommand.CommandText
      End Get
      Set(value As String)
        mCommand.CommandText = value
      End Set
    End Property

    Public Function ExecuteNonQuery() As Integer
      Return mCommand.ExecuteNonQuery()
    End Function

    Public Function ExecuteReader() As SqlCeDataReader
      Return New SqlCeDataReader(mCommand.ExecuteReader())
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
      mCommand.Dispose()
    End Sub
  End Class

  Public Class SqlCeDataReader
    Implements IDisposable

    Private ReadOnly mReader As SqliteDataReader

    Friend Sub New(Reader As SqliteDataReader)
      mReader = Reader
    End Sub

    Public Function Read() As Boolean
      Return mReader.Read()
    End Function

    Default Public ReadOnly Property Item(Name As String) As Object
      Get
        Return mReader(Name)
      End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
      mReader.Dispose()
    End Sub
  End Class
End Namespace
