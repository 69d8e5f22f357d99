' Derives database locations and connection strings from the shared settings. The local SQL Server
' Compact path joins the SQLDataSource setting to the per-user data folder. The SQL Server
' connection string is built from the SQLBeldatra settings. Reading App.Configuration here can
' trigger App's shared constructor, which loads the settings.
Imports System.Data.SqlClient
Imports System.Data.SqlServerCe
Imports GalaxyTrack_Core_Beldatra

Namespace Holders
Friend Module DatabaseHelper

  Friend Function GetDataFolder() As String
    ' Static keeps the value across calls, so the path is computed only on the first call.
    Static folder As String = Nothing

    If folder Is Nothing Then
      folder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
      folder = IO.Path.Combine(folder, AppConfig.DataFolderName)
    End If

    Return folder
  End Function

  Friend Function GetSqlCeConnectionString() As String
    Dim builder As New SqlCeConnectionStringBuilder()
    builder.DataSource = GetSqlCeDatabasePath()
    Return builder.ConnectionString
  End Function

  Friend Function GetSqlCeDatabasePath() As String
    ' With the default setting, this gives LocalApplicationData\RenleTro\GalaxyTrack Core -
    ' Beldatra\GalaxyTrack.sdf.
    Return IO.Path.Combine(GetDataFolder(), App.Configuration.SQLDataSource)
  End Function

  Friend Function GetSqlConnectionString() As String
    Return BuildSqlConnectionString(App.Configuration.SQLBeldatraDataSource, App.Configuration.SQLBeldatraInitialCatalog, App.Configuration.SQLBeldatraIntegratedSecurity, App.Configuration.SQLBeldatraUser, App.Configuration.SQLBeldatraPassword)
  End Function

  Private Function BuildSqlConnectionString(dataSource As String, initialCatalog As String, integratedSecurity As Boolean, userId As String, password As String) As String
    Dim builder As New SqlConnectionStringBuilder()
    builder.ApplicationName = My.Application.Info.Title
    builder.ConnectTimeout = 30
    builder.DataSource = dataSource
    builder.InitialCatalog = initialCatalog

    ' With integrated security, the stored user and password are left out; otherwise they are
    ' written into the string as a SQL login.
    If integratedSecurity Then
      builder.IntegratedSecurity = True
    Else
      builder.IntegratedSecurity = False
      builder.UserID = userId
      builder.Password = password
    End If

    Return builder.ConnectionString
  End Function

End Module
End Namespace
