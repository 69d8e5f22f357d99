' Stand-in for the maker's logging libraries (RenleTro.Logger, NorthernApex.Logger,
' NorthernApex.Logging): every logger writes timestamped lines through LogWriter to
' <LocalApplicationData>/Logs/<program>.log.
Imports System.IO
Imports System.Reflection

Friend Module LogWriter
  Private ReadOnly mLock As New Object

  Friend ReadOnly Property LogFile As String
    Get
      Dim entry As Assembly = Assembly.GetEntryAssembly()
      Dim program As String = If(entry Is Nothing, "GalaxyTrackCore", entry.GetName().Name)
      Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Logs", program & ".log")
    End Get
  End Property

  ''' <summary>Formats only when arguments are given, so a text holding braces is written as it is.</summary>
  Friend Sub Write(Level As String, Format As String, Args() As Object)
    Dim text As String = If(Args Is Nothing OrElse Args.Length = 0, Format, String.Format(Format, Args))
    Dim line As String = String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} [{1}] {2}", Date.Now, Level, text)
    SyncLock mLock
      Try
        Directory.CreateDirectory(Path.GetDirectoryName(LogFile))
        File.AppendAllText(LogFile, line & Environment.NewLine)
      Catch ex As IOException
        Console.Error.WriteLine(line)
      End Try
    End SyncLock
  End Sub
End Module

Namespace RenleTro.Logger
  Public Enum LogLevel
    [Error] = 1
    WARNING = 2
    OnState = 3
    CallTrace = 4
  End Enum

  Public Class Logger
    ''' <summary>Lines above this level are not written.</summary>
    Public Shared Property Level As LogLevel = LogLevel.CallTrace

    Public Shared Sub WriteLine(Level As LogLevel, Format As String, ParamArray Args() As Object)
      If Level <= Logger.Level Then LogWriter.Write(Level.ToString(), Format, Args)
    End Sub
  End Class

  ''' <summary>Members reached as RenleTro.Logger.X.</summary>
  Public Module LoggerCalls
    Public Sub Log(Level As LogLevel, Message As String, Ex As Exception)
      Logger.WriteLine(Level, "{0}: {1}", Message, Ex)
    End Sub

    Public Sub LogMessage(Level As LogLevel, Format As String, Args() As Object)
      Logger.WriteLine(Level, Format, Args)
    End Sub

    ''' <summary>Lines are written at once, so there is nothing left to flush.</summary>
    Public Sub Flush()
    End Sub
  End Module
End Namespace

Namespace NorthernApex.Logger
  Public Enum LogLevel
    Critical = 0
    [Error] = 1
    ERR = 1
    Information = 2
    Debug = 3
    Fine = 4
  End Enum

  Public Class Logger
    Public Shared Sub WriteLog(Level As LogLevel, Format As String, ParamArray Args() As Object)
      LogWriter.Write(Level.ToString(), Format, Args)
    End Sub

    Public Sub WriteToLog(Level As LogLevel, Message As String, Ex As Exception)
      WriteLog(Level, "{0} {1}", Message, Ex)
    End Sub
  End Class

  ''' <summary>Members reached as NorthernApex.Logger.X.</summary>
  Public Module LoggerInstance
    Public ReadOnly Property Instance As New Logger
  End Module

  Public Class NA_Logger
    Public Shared Sub Log(Level As LogLevel, Format As String, ParamArray Args() As Object)
      Logger.WriteLog(Level, Format, Args)
    End Sub
  End Class

  Public Class Log
    Public Shared Sub LogEvent(Level As LogLevel, Format As String, ParamArray Args() As Object)
      Logger.WriteLog(Level, Format, Args)
    End Sub
  End Class
End Namespace

Namespace NorthernApex.Logging
  Public Class LoggingControler
    Public Shared Sub Log(Level As NorthernApex.Logger.LogLevel, Message As String, Ex As Exception)
      NorthernApex.Logger.Logger.WriteLog(Level, "{0}: {1}", Message, Ex)
    End Sub
  End Class
End Namespace
