Imports System.Globalization
Imports System.IO
Imports Mono.Data.Sqlite

''' <summary>
''' The stand-in's data in SQLite, and the three stored procedures the service calls, answered
''' from it. A procedure gets its input parameters by name (without the @) and fills the output
''' values it returns; the result is the procedure's return code.
''' </summary>
Public Class ShopFloorDatabase
  Private Const Schema As String =
    "CREATE TABLE ProductLabel (MfgLine TEXT, ValidFrom TEXT, ValidTo TEXT, ShiftStart TEXT, ShiftEnd TEXT, Plant TEXT, Name TEXT, Address TEXT, Material TEXT, Description TEXT, Shift TEXT, Qty TEXT, Mline TEXT, Stunit INTEGER, Spunit INTEGER, CustItem TEXT, Lot TEXT, Misc TEXT, PO TEXT, POrder TEXT);" &
    "CREATE TABLE LineSerial (MfgLine TEXT PRIMARY KEY, LastSerial INTEGER);" &
    "CREATE TABLE ScannerObservation (ObservationTime TEXT, TagID TEXT);" &
    "CREATE TABLE WrapperObservation (ObservationTime TEXT, TagID TEXT, LabelText TEXT, MfgDate TEXT, Plant TEXT, Name TEXT, Address TEXT, ProdDate TEXT, MfgLine TEXT, Material TEXT, Description TEXT, Quantity TEXT, CustomerItem TEXT, Lot TEXT, Shift TEXT, Units TEXT, Misc TEXT, POrder TEXT, PO TEXT);"

  Private Shared ReadOnly LabelFields As String() = {"Plant", "Name", "Address", "Material", "Description", "Shift", "Qty", "Mline", "Stunit", "Spunit", "CustItem", "Lot", "Misc", "PO", "POrder"}
  Private Shared ReadOnly WrapperFields As String() = {"ObservationTime", "TagID", "LabelText", "MfgDate", "Plant", "Name", "Address", "ProdDate", "MfgLine", "Material", "Description", "Quantity", "CustomerItem", "Lot", "Shift", "Units", "Misc", "POrder", "PO"}

  Private ReadOnly mConnectionString As String
  Private ReadOnly mLock As New Object

  ''' <summary>Creates the database from the schema and SeedFile when the file does not exist yet.</summary>
  Public Sub New(DatabaseFile As String, SeedFile As String)
    mConnectionString = "Data Source=" & DatabaseFile
    If Not File.Exists(DatabaseFile) Then
      SqliteConnection.CreateFile(DatabaseFile)
      Execute(Schema & File.ReadAllText(SeedFile), New Dictionary(Of String, Object))
    End If
  End Sub

  ''' <summary>Runs a procedure; Nothing when the name is unknown.</summary>
  Public Function Run(Procedure As String, Inputs As Dictionary(Of String, Object), Outputs As Dictionary(Of String, Object)) As Integer?
    SyncLock mLock
      Select Case Procedure.ToLowerInvariant()
        Case "spgetproductlabel"
          Return GetProductLabel(Inputs, Outputs)
        Case "splogscannerobservation"
          Execute("INSERT INTO ScannerObservation VALUES (@ObservationTime, @TagID)", Inputs)
          Return 0
        Case "splogwrapperobservation"
          Execute(String.Format("INSERT INTO WrapperObservation ({0}) VALUES (@{1})", String.Join(", ", WrapperFields), String.Join(", @", WrapperFields)), Inputs)
          Return 0
        Case Else
          Return Nothing
      End Select
    End SyncLock
  End Function

  ''' <summary>
  ''' The label of @MfgLine whose window holds @ProdDate and @ProdTime, with the line's next serial
  ''' number; return code 1 and empty outputs when no window holds them.
  ''' </summary>
  Private Function GetProductLabel(Inputs As Dictionary(Of String, Object), Outputs As Dictionary(Of String, Object)) As Integer
    Dim prodDate As String = CDate(Inputs("ProdDate")).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    Using conn As New SqliteConnection(mConnectionString)
      conn.Open()
      Using cmd As New SqliteCommand("SELECT * FROM ProductLabel WHERE MfgLine = @MfgLine AND @ProdDate BETWEEN ValidFrom AND ValidTo AND @ProdTime >= ShiftStart AND @ProdTime < ShiftEnd", conn)
        cmd.Parameters.AddWithValue("@MfgLine", Inputs("MfgLine"))
        cmd.Parameters.AddWithValue("@ProdDate", prodDate)
        cmd.Parameters.AddWithValue("@ProdTime", Inputs("ProdTime"))
        Using rdr As SqliteDataReader = cmd.ExecuteReader()
          If Not rdr.Read() Then Return 1
          For Each field As String In LabelFields
            Outputs(field) = rdr(field)
          Next
        End Using
      End Using
      Using cmd As New SqliteCommand("UPDATE LineSerial SET LastSerial = LastSerial + 1 WHERE MfgLine = @MfgLine; SELECT LastSerial FROM LineSerial WHERE MfgLine = @MfgLine", conn)
        cmd.Parameters.AddWithValue("@MfgLine", Inputs("MfgLine"))
        Outputs("SerialNbr") = CLng(cmd.ExecuteScalar()).ToString(CultureInfo.InvariantCulture)
      End Using
    End Using
    Outputs("Mdate") = prodDate
    Return 0
  End Function

  Private Sub Execute(Sql As String, Values As Dictionary(Of String, Object))
    Using conn As New SqliteConnection(mConnectionString)
      conn.Open()
      Using cmd As New SqliteCommand(Sql, conn)
        For Each name As String In WrapperFields
          cmd.Parameters.AddWithValue("@" & name, If(Values.ContainsKey(name), Values(name), DBNull.Value))
        Next
        cmd.ExecuteNonQuery()
      End Using
    End Using
  End Sub
End Class
