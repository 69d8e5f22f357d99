Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Dispatcher
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports Microsoft.VisualBasic

Imports GalaxyTrackCoreServiceLibrary
Imports RenleTro.Logger


Namespace GalaxyTrack_Core_Beldatra

	Public Class GalaxyTrackCoreUIService

		Implements IGalaxyTrackCoreUIService
		' List of Subscribed Client Call Backs to which Driver originated messages will be sent
		Shared _UiSubscribers As New List(Of IGalaxyTrackCoreUIServiceEvents)
		''' <summary>
		''' Shared constructor: runs once per AppDomain, so the handlers are attached once however
		''' many service instances WCF creates. They are never detached, so every instance shares
		''' the same subscriber list.
		''' </summary>
		Shared Sub New()

			' Set up Handlers from the Server (Service Code) to enable monitoring of what is happening.
			' Document this heavily to try and track what is happening and when it is supposed to happen
			' e,g a Driver Selects a Station where the Station Changed Event is raised. All Clients will need to know this and update their internal settings.

			AddHandler SystemManager.StationChanged, AddressOf GalaxyTrackStationChanged
			AddHandler SystemManager.DatabaseConnectionStateChanged, AddressOf GalaxyTrackCoreDatabaseStateChanged
		End Sub

#Region "Subscription and Normal Service Calls"

		Private Shared Sub GalaxyTrackStationChanged(ByVal EventType As GalaxyTrackCoreServiceLibrary.StationEventType, ByVal StationDetails As GalaxyTrackCoreServiceLibrary.StationInfo)

			' Failed clients are collected here rather than removed in the loop, because removing
			' from _UiSubscribers inside For Each would throw on the next iteration.
			Dim DeadSubscribers As New List(Of IGalaxyTrackCoreUIServiceEvents)

			' Callbacks run while the lock is held, so Subscribe and Unsubscribe wait until every
			' client has been called in turn.
			SyncLock _UiSubscribers
				' Within a Sync Lock - Go through All the UI Subscribers - See if they are Dead
				For Each C As IGalaxyTrackCoreUIServiceEvents In _UiSubscribers

					Try
						' Raising the Service Event will try to send a message to the client.
						' If successful - they are alive and all is well
						C.GalaxyTrackStationChanged(EventType, StationDetails)


					Catch Com As CommunicationException

						' If we get a CommunicationException the client is Dead. 
						' Mark them for removal from the list of subscribers.

						DeadSubscribers.Add(C)
						LogMessage(LogLevel.WARNING, String.Format("GalaxyTrackCoreUIService:GalaxyTrackStationChanged:{0}:{1}", Com.Message, Com.InnerException), {vbNullString})

					Catch Ex As Exception

						' Any other failure also means the client is Dead. 
						' Mark them for removal from the list of subscribers.

						DeadSubscribers.Add(C)
						LogMessage(LogLevel.WARNING, String.Format("GalaxyTrackCoreUIService:GalaxyTrackStationChanged:{0}", Ex.Message), {vbNullString})

					End Try

				Next
			End SyncLock

			' Runs after the lock is released; RemoveSubscriber takes the lock again for each
			' entry.
			RemoveDeadSubscribers(DeadSubscribers)

		End Sub


		Private Shared Sub GalaxyTrackCoreDatabaseStateChanged(ByVal State As GalaxyTrackCoreServiceLibrary.DatabaseStatus)

			Dim DeadSubscribers As New List(Of IGalaxyTrackCoreUIServiceEvents)

			SyncLock _UiSubscribers

				' Within a Sync Lock - Go through All the UI Subscribers - See if they are Dead
				For Each C As IGalaxyTrackCoreUIServiceEvents In _UiSubscribers

					Try
						' Raising the Service Event will try to send a message to the client.
						' If successful - they are alive and all is well
						C.GalaxyTrackCoreDatabaseStateChanged(State)


					Catch Com As CommunicationException

						' If we get a CommunicationException the client is Dead. 
						' Mark them for removal from the list of subscribers.

						DeadSubscribers.Add(C)
						LogMessage(LogLevel.WARNING, String.Format("GalaxyTrackCoreUIService:GalaxyTrackCoreDatabaseStateChanged:{0}:{1}", Com.Message, Com.InnerException), {vbNullString})

					Catch Ex As Exception

						' Any other failure also means the client is Dead. 
						' Mark them for removal from the list of subscribers.

						DeadSubscribers.Add(C)
						LogMessage(LogLevel.WARNING, String.Format("GalaxyTrackCoreUIService:GalaxyTrackCoreDatabaseStateChanged:{0}", Ex.Message), {vbNullString})

					End Try

				Next
			End SyncLock

			' Same rule as the station event: removal only after the loop has finished.
			RemoveDeadSubscribers(DeadSubscribers)

		End Sub

		Public Sub Subscribe() Implements IGalaxyTrackCoreUIService.Subscribe

			' The callback channel exists only inside a duplex operation call, so this must stay
			' inside the service operation.
			AddSubscriber(OperationContext.Current.GetCallbackChannel(Of IGalaxyTrackCoreUIServiceEvents))

		End Sub

		Private Sub AddSubscriber(ByVal Subscriber As IGalaxyTrackCoreUIServiceEvents)

			SyncLock _UiSubscribers
				' A client that subscribes twice is added twice and gets each event twice.
				If Subscriber IsNot Nothing Then
					_UiSubscribers.Add(Subscriber)
				End If

			End SyncLock

		End Sub

		Private Shared Sub RemoveSubscriber(ByVal Subscriber As IGalaxyTrackCoreUIServiceEvents)

			SyncLock _UiSubscribers
				Try
					' List.Remove deletes only the first matching entry and returns False when
					' none is found. Unsubscribing an unknown client therefore does nothing.
					_UiSubscribers.Remove(Subscriber)
				Catch ex As Exception

				End Try

			End SyncLock

		End Sub

		Private Shared Sub RemoveDeadSubscribers(ByVal DeadSubscribers As List(Of IGalaxyTrackCoreUIServiceEvents))

			' With an empty list, nothing is locked or changed.
			If DeadSubscribers.Count > 0 Then
				For Each Subscriber As IGalaxyTrackCoreUIServiceEvents In DeadSubscribers
					Try
						RemoveSubscriber(Subscriber)
					Catch ex As Exception

					End Try
				Next
				DeadSubscribers.Clear()
			End If

		End Sub

		Public Sub Unsubscribe() Implements IGalaxyTrackCoreUIService.Unsubscribe

			' Unsubscribe is matched against the callback channel of this call.
			RemoveSubscriber(OperationContext.Current.GetCallbackChannel(Of IGalaxyTrackCoreUIServiceEvents))

		End Sub

#End Region

#Region "Calls from UI Applications Looking for Station Data or Sending Driver Messages to be Processed"


		Public Sub UpdateStationList() Implements IGalaxyTrackCoreUIService.UpdateStationList

			SystemManager.UpdateStationList()

		End Sub

		Public Function GetAllStations() As System.Collections.Generic.List(Of StationInfo) Implements IGalaxyTrackCoreUIService.GetAllStations
			Return SystemManager.GetAllStations()
		End Function
		Public Function GetDatabaseStatus() As System.Collections.Generic.List(Of DatabaseStatus) Implements IGalaxyTrackCoreUIService.GetDatabaseStatus
			Return SystemManager.GetDatabaseStatus()
		End Function

		Function GetVersion() As String Implements IGalaxyTrackCoreUIService.GetVersion
			Return My.Application.Info.Version.ToString()
		End Function

#Region "Maintain Station Data Calls"

		Function GetStationList() As List(Of StationMaster) Implements IGalaxyTrackCoreUIService.GetStationList
			Dim myList As List(Of StationMaster) = Nothing

			If GalaxyTrackCoreService.LoadAllStations(myList) Then
				Return myList
			End If

			' Nothing means the load failed, which lets callers tell it apart from an empty
			' station list.
			Return Nothing

		End Function


		Function UpdateStation(StnMaster As StationMaster) As Boolean Implements IGalaxyTrackCoreUIService.UpdateStation

			Return GalaxyTrackCoreService.UpdateStationIdentity(StnMaster)

		End Function

		Function InsertStation(StnMaster As StationMaster) As Boolean Implements IGalaxyTrackCoreUIService.InsertStation

			Return GalaxyTrackCoreService.InsertStation(StnMaster)

		End Function

		Function DeleteStation(LineNumber As String) As Boolean Implements IGalaxyTrackCoreUIService.DeleteStation

			Return GalaxyTrackCoreService.DeleteStation(LineNumber)

		End Function
#End Region


#End Region

	End Class

End Namespace
