' Stand-in for the shop-floor SQL Server ("Beldatra" database): a small TDS server on loopback
' that System.Data.SqlClient connects to. It checks the login against its own settings
' (App.config) and answers the stored procedures spGetProductLabel, spLogScannerObservation and
' spLogWrapperObservation from its own SQLite data, created with seed.sql on first start.
Imports System.Configuration
Imports System.IO

Module Program
  ''' <summary>Usage: ShopFloorSqlServer.exe [port] [database file]; the settings give the defaults.</summary>
  Sub Main(args As String())
    Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
    Dim port As Integer = CInt(If(args.Length > 0, args(0), ConfigurationManager.AppSettings("Port")))
    Dim databaseFile As String = Path.Combine(folder, If(args.Length > 1, args(1), ConfigurationManager.AppSettings("DatabaseFile")))
    Dim database As New ShopFloorDatabase(databaseFile, Path.Combine(folder, "seed.sql"))
    Dim server As New TdsServer(port, ConfigurationManager.AppSettings("UserName"), ConfigurationManager.AppSettings("Password"), database)
    Console.WriteLine("Shop-floor SQL Server stand-in on 127.0.0.1,{0}, data in {1}", port, databaseFile)
    server.Run()
  End Sub
End Module
