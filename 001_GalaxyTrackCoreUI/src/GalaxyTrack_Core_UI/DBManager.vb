' Wraps calls to a WCF service for station master records. Each method opens a new client on the
' shared instance context and configured endpoint, makes one service call, then closes the client.
' On any exception it logs the error, aborts the client, and returns a failure value instead of
' rethrowing: False for writes, Nothing for the list.
Imports NorthernApex
Imports GalaxyTrackCoreServiceLibrary
Imports System.ServiceModel
Namespace GalaxyTrack_Core_UI
Public Class DBManager

    ''' <summary>
    ''' One instance context, wrapping a single GalaxyTrackCoreService object, is reused by every
    ''' client this class creates.
    ''' </summary>
    Shared instcntx As InstanceContext = New InstanceContext(New GalaxyTrackCoreService)

    Public Shared Function GetStationList() As List(Of StationMaster)
        Dim Lst As New List(Of StationMaster)
        Dim cl As GalaxyTrackCoreUIClient = Nothing

        Try
            cl = New GalaxyTrackCoreUIClient(instcntx, App.Configuration.BaseEndpointName)
            Lst = cl.GetStationList
            cl.Close()
        Catch ex As Exception
            Logger.Instance.WriteToLog(Logger.LogLevel.ERR, "", ex)
            ' Abort rather than Close, because Close on a faulted channel can throw again inside
            ' this handler.
            If cl IsNot Nothing Then cl.Abort()
            ' Nothing tells callers the call failed, unlike an empty list, which means the call
            ' succeeded but found no stations.
            Lst = Nothing
        End Try

        Return Lst
    End Function

    Public Shared Function UpdateStation(ByVal StnInfo As StationMaster) As Boolean
        Dim cl As GalaxyTrackCoreUIClient = Nothing
        Dim Rtn As Boolean = False

        Try
            cl = New GalaxyTrackCoreUIClient(instcntx, App.Configuration.BaseEndpointName)
            Rtn = cl.UpdateStationMaster(StnInfo)
            cl.Close()
        Catch ex As Exception
            If cl IsNot Nothing Then cl.Abort()
            Logger.Instance.WriteToLog(Logger.LogLevel.ERR, "", ex)
        End Try
        Return Rtn
    End Function

    Private Shared Function InsertStation(ByVal StnInfo As StationMaster) As Boolean
        Dim cl As GalaxyTrackCoreUIClient = Nothing
        Dim Rtn As Boolean = False

        Try
            cl = New GalaxyTrackCoreUIClient(instcntx, App.Configuration.BaseEndpointName)
            Rtn = cl.InsertStationMaster(StnInfo)
            cl.Close()
        Catch ex As Exception
            Logger.Instance.WriteToLog(Logger.LogLevel.ERR, "", ex)
            If cl IsNot Nothing Then cl.Abort()
        End Try
        Return Rtn
    End Function

    Public Shared Function DeleteStation(ByVal LineNumber As String) As Boolean
        Dim cl As GalaxyTrackCoreUIClient = Nothing
        Dim Rtn As Boolean = False

        Try
            cl = New GalaxyTrackCoreUIClient(instcntx, App.Configuration.BaseEndpointName)
            Rtn = cl.DeleteStationMaster(LineNumber)
            cl.Close()
        Catch ex As Exception
            Logger.Instance.WriteToLog(Logger.LogLevel.ERR, "", ex)
            If cl IsNot Nothing Then cl.Abort()
        End Try
        Return Rtn
    End Function

    Public Shared Function AddStation(ByVal StnInfo As StationMaster, ByVal SeqNum As Integer) As Boolean
        ' Public entry to the private insert; the result is whatever InsertStation returns.
        Return InsertStation(StnInfo)
    End Function

End Class
End Namespace
