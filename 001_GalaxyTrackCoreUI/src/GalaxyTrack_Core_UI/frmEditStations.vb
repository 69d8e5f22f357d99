Imports GalaxyTrackCoreServiceLibrary

Namespace GalaxyTrack_Core_UI
''' <summary>
''' Station list dialog. Add, edit and delete go to the database at once through DBManager. The display
''' order is only written to the configuration when the form closes.
''' </summary>
Public Class frmEditStations
    Private mb_StnConfigChanged As Boolean
    Private mb_StnViewOrderChanged As Boolean
    ''' <summary>
    ''' ItemActivate carries no position, so the last mouse-down point in the list view is kept for
    ''' it.
    ''' </summary>
    Private mnMouseDownX, mnMouseDownY As Integer

    ''' <summary>
    ''' Returns True if the grid contents have been "ever" changed
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property StnConfigChanged() As Boolean
        Get
            Return mb_StnConfigChanged
        End Get
    End Property

    ''' <summary>
    ''' Returns True if the view order has been changed
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property StnViewOrderChanged() As Boolean
        Get
            ' This only becomes True in SaveStationViewOrder, which runs from OnFormClosed, so
            ' read it after the dialog has closed.
            Return mb_StnViewOrderChanged
        End Get
    End Property

    ''' <summary>
    ''' Returns true if either the view order or list contents have been changed
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property AnyChange() As Boolean
        Get
            Return mb_StnConfigChanged Or mb_StnViewOrderChanged
        End Get
    End Property

    Public Shared Function GetInstance() As frmEditStations
        Return New frmEditStations()
    End Function

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        ' Reset on every load so the flags describe only this showing of the dialog.
        mb_StnConfigChanged = False
        mb_StnViewOrderChanged = False

        LoadStationsListview()
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Runs on every way of closing, including Esc through CancelButton, because the Close
        ' button and Esc lead through here.
        SaveStationViewOrder()
    End Sub

#Region "Events"
    Private Sub lvwStations_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lvwStations.SelectedIndexChanged

        'When the selection changes, update the toolbar
        SetToolbar()

    End Sub

    Private Sub lvwStations_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwStations.MouseDown

        'Record co-ordinates where the mouse-down occurs.
        mnMouseDownX = e.X
        mnMouseDownY = e.Y

    End Sub

    Private Sub lvwStations_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwStations.ItemActivate

        'Only edit when an item lies under the mouse
        If lvwStations.GetItemAt(mnMouseDownX, mnMouseDownY) IsNot Nothing Then
            EditStation()
        End If

    End Sub

    Private Sub lvwStations_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvwStations.KeyDown
        Select Case e.KeyCode

            Case Keys.Enter
                'Edit
                EditStation()
                ' Handled here, so the key press is stopped from going any further.
                e.SuppressKeyPress = True

            Case Keys.Insert
                'Add a new one (Insert)
                NewStation()

            Case Keys.Delete
                'Delete
                DeleteStation()

            ' A plain Down or Up without Ctrl is left to the list view's own navigation.
            Case Keys.Down
                'Down
                If (e.Modifiers And Keys.Control) <> 0 Then
                    'Move down
                    MoveStationDown()
                    e.SuppressKeyPress = True
                End If

            Case Keys.Up
                'Up
                If (e.Modifiers And Keys.Control) <> 0 Then
                    'Move up
                    MoveStationUp()
                    e.SuppressKeyPress = True
                End If

        End Select

    End Sub

    Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEdit.Click
        EditStation()
    End Sub

    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNew.Click
        NewStation()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
        DeleteStation()
    End Sub

    Private Sub btnUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoveUp.Click
        MoveStationUp()
    End Sub

    Private Sub btnDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoveDown.Click
        MoveStationDown()
    End Sub

    Private Sub mnuStationGrid_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles mnuStationGrid.Opening

        Dim lbGotSelection As Boolean = (lvwStations.SelectedItems.Count > 0)

        'Enable/disable main context menu items depending on whether any rows are selected
        cmiEdit.Enabled = btnEdit.Enabled
        cmiNew.Enabled = True
        cmiDelete.Enabled = lbGotSelection
        cmiEnabled.Enabled = lbGotSelection
        ' Hidden again on every opening, whatever its designer setting.
        cmiEnabled.Visible = False

        'Enable Move up/down only where the selection can move
        If lbGotSelection Then
            Dim lnIndex As Integer = lvwStations.SelectedItems(0).Index
            cmiMoveUp.Enabled = (lnIndex > 0)
            cmiMoveDown.Enabled = (lnIndex < lvwStations.Items.Count - 1)
        Else
            cmiMoveUp.Enabled = False
            cmiMoveDown.Enabled = False
        End If

    End Sub

    Private Sub cmiEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmiEdit.Click
        EditStation()
    End Sub

    Private Sub cmiNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmiNew.Click
        NewStation()
    End Sub

    Private Sub cmiDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmiDelete.Click
        DeleteStation()
    End Sub

    Private Sub cmiMoveUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmiMoveUp.Click
        MoveStationUp()
    End Sub

    Private Sub cmiMoveDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmiMoveDown.Click
        MoveStationDown()
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
#End Region

#Region "Form Methods"

    ''' <summary>
    ''' Load the list of stations from the config
    ''' </summary>
    Private Sub LoadStationsListview()
        Dim laAllStations As List(Of StationMaster) = frmMain.StationMasterList

        'Enumerate the order of stations in the Config object
        Dim lsOrder As String = App.Configuration.StationViewOrder
        ' RemoveEmptyEntries lets an empty order or doubled commas give no entries, so every
        ' station then goes in through the trailing loop. For example, order "3,1" with stations
        ' 1, 2, 3 lists 3, 1, 2.
        Dim lsaOrderList As List(Of String) =
            lsOrder.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries).ToList

        For Each lsLineNumber As String In lsaOrderList
            'Find the respective station in the main array

            For Each loStation As StationMaster In laAllStations
                ' Line numbers in the order that match no station are skipped. A repeated line
                ' number finds nothing the second time, because its station was already removed.
                If loStation.LineNumber = lsLineNumber Then
                    'Take it out of the list so it is not added twice
                    laAllStations.Remove(loStation)

                    'Create and populate a new Listview item
                    lvwStations.Items.Add(CreateListItem(loStation))
                    ' Must follow the Remove directly. Going on enumerating the list after
                    ' changing it would throw.
                    Exit For
                End If
            Next
        Next

        'Now add stations that are not in the index
        For Each loStation As StationMaster In laAllStations
            ' Stations missing from the saved order keep the order of the station list.
            lvwStations.Items.Add(CreateListItem(loStation))
        Next

        SetToolbar()
    End Sub

    ''' <summary>
    ''' Returns a station as a populated listview item
    ''' </summary>
    ''' <param name="StationMasterItem"></param>
    ''' <returns></returns>
    Private Function CreateListItem(StationMasterItem As StationMaster) As ListViewItem
        ' The indexes match the column order colLineNumber, colName, colIPAddress. FindStation
        ' relies on SubItems(0) holding the line number.
        Dim laItems(2) As String
        laItems(0) = StationMasterItem.LineNumber
        laItems(1) = StationMasterItem.Name
        laItems(2) = StationMasterItem.IPAddress

        CreateListItem = New ListViewItem(laItems)
        ' SaveStationViewOrder and DeleteStation read the station from Tag.
        CreateListItem.Tag = StationMasterItem

    End Function

    ''' <summary>
    ''' Enable/disable the toolbar buttons
    ''' </summary>
    Private Sub SetToolbar()

        'Get the current selection count
        Dim lbGotSelectedItems As Boolean = (lvwStations.SelectedItems.Count > 0)

        btnEdit.Enabled = lbGotSelectedItems
        btnNew.Enabled = True
        btnDelete.Enabled = lbGotSelectedItems

        If lbGotSelectedItems Then
            ' Same bounds as the guards in MoveStationUp and MoveStationDown.
            btnMoveUp.Enabled = (lvwStations.SelectedItems(0).Index > 0)
            btnMoveDown.Enabled = (lvwStations.SelectedItems(0).Index < lvwStations.Items.Count - 1)
        Else
            btnMoveUp.Enabled = False
            btnMoveDown.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Start a new station
    ''' </summary>
    Private Function NewStation() As Boolean
        Dim lbResult As Boolean = False

        Using loForm As New frmEditStation(Nothing, frmMain.StationMasterList)
            loForm.LineNumber = Nothing
            If loForm.ShowDialog() = DialogResult.OK Then
                'OK
                Dim lNewStationMaster As StationMaster = loForm.StnConfig
                ' The end of the list. With 5 rows the new station gets position 5, the index it
                ' is inserted at below.
                Dim lnPosition As Integer = lvwStations.Items.Count

                'Save to database
                If DBManager.AddStation(lNewStationMaster, lnPosition) Then

                    'Add it to the end of the list
                    Dim lvi As ListViewItem = CreateListItem(lNewStationMaster)
                    Dim lnIndex As Integer = lvwStations.Items.Count
                    lvwStations.Items.Insert(lnIndex, lvi)
                    SelectStation(lnIndex)

                    'Set the config flag
                    mb_StnConfigChanged = True
                    SetToolbar()
                    lbResult = True
                End If
            End If
        End Using

        Return lbResult
    End Function

    Private Function EditStation() As Boolean
        'Edit selected
        Dim loStation As StationMaster
        Dim lvi As ListViewItem
        Dim lbFlag As Boolean

        If lvwStations.SelectedItems.Count = 0 Then
            Return False
        End If

        'Get the selected item
        lvi = lvwStations.SelectedItems(0)
        ' Looked up by the line number shown in the row, which is why the first column is
        ' rewritten after a successful update.
        loStation = FindStation(lvi.SubItems(0).Text)
        If loStation Is Nothing Then
            Return False
        End If

        lbFlag = False

        'Show the dialog
        Using loForm As New frmEditStation(loStation, frmMain.StationMasterList)
            If loForm.ShowDialog() = DialogResult.OK Then
                'Get the return object
                loStation = loForm.StnConfig

                'Update DB
                If DBManager.UpdateStation(loStation) Then

                    'Update the listview
                    lvi.SubItems(0).Text = loStation.LineNumber
                    lvi.SubItems(1).Text = loStation.Name
                    lvi.SubItems(2).Text = loStation.IPAddress
                    lvi.Tag = loStation

                    'Set the config flag
                    mb_StnConfigChanged = True

                    SetToolbar()

                    lbFlag = True
                End If
            End If
        End Using

        Return lbFlag

    End Function

    Private Function DeleteStation() As Boolean
        'Delete the selected station
        Dim lbResult As Boolean

        If lvwStations.SelectedItems.Count = 0 Then
            Return False
        End If

        Dim lnIndex As Integer = lvwStations.SelectedItems(0).Index
        Dim loStation As StationMaster = TryCast(lvwStations.Items(lnIndex).Tag, StationMaster)
        If loStation Is Nothing Then
            Return False
        End If

        lbResult = False

        Dim lsConfirmDialogMessage As String = String.Format("Press OK to delete {0}.", loStation.Name)
        If MessageBox.Show(lsConfirmDialogMessage, "Confirm Delete", MessageBoxButtons.OKCancel,
                           MessageBoxIcon.Question) = DialogResult.OK Then

            'OK so delete it
            If DBManager.DeleteStation(loStation.LineNumber) Then
                'Database op successful, so remove from the list
                lvwStations.Items(lnIndex).Remove()
                ' After the removal, lnIndex points at the next row. SelectStation clamps it, so
                ' deleting the last of 3 rows selects index 1, and an empty list selects nothing.
                SelectStation(lnIndex)

                'Set the config flag
                mb_StnConfigChanged = True

                SetToolbar()

                lbResult = True
            End If
        End If

        Return lbResult
    End Function

    ''' <summary>
    ''' Select the station at the given index (clamped to the last item)
    ''' </summary>
    Private Sub SelectStation(ByVal Index As Integer)
        ' Clamps to the last row. With no rows this gives -1, and the check below skips selection.
        If Index >= lvwStations.Items.Count - 1 Then
            Index = lvwStations.Items.Count - 1
        End If

        If Index >= 0 Then
            lvwStations.Items(Index).EnsureVisible()
            lvwStations.Items(Index).Selected = True
            lvwStations.Items(Index).Focused = True
        End If
    End Sub

    ''' <summary>
    ''' Move the selected station up one place
    ''' </summary>
    Private Function MoveStationUp() As Boolean
        If lvwStations.SelectedItems.Count = 0 Then
            Return False
        End If

        Dim lnIndex As Integer = lvwStations.SelectedItems(0).Index

        'Ensure not going off the top
        If lnIndex <= 0 Then
            Return False
        End If

        ' MoveStationUp has checked lnIndex > 0, so both indexes are in range.
        SwapStations(lnIndex, lnIndex - 1)

        'Ensure Move up/down are correct
        SetToolbar()
        Return True
    End Function

    ''' <summary>
    ''' Move the selected station down one place
    ''' </summary>
    Private Function MoveStationDown() As Boolean
        If lvwStations.SelectedItems.Count = 0 Then
            Return False
        End If

        Dim lnIndex As Integer = lvwStations.SelectedItems(0).Index

        'Ensure not going off the bottom
        If lnIndex >= lvwStations.Items.Count - 1 Then
            Return False
        End If

        ' MoveStationDown has checked lnIndex < Count - 1, so both indexes are in range.
        SwapStations(lnIndex, lnIndex + 1)

        'Ensure Move up/down are correct
        SetToolbar()
        Return True
    End Function

    ''' <summary>
    ''' Swap two stations in the listview and show the one now at the target index
    ''' </summary>
    Private Function SwapStations(ByVal FromIndex As Integer, ByVal ToIndex As Integer) As Boolean
        ' Callers only pass indexes from 0 to Count - 1, so only the upper bound is tested.
        If FromIndex >= lvwStations.Items.Count Then
            Return False
        ElseIf ToIndex >= lvwStations.Items.Count Then
            Return False
        End If

        ' Taken before the indexes are ordered, so the row at the requested destination is
        ' scrolled into view.
        Dim lnShowIndex As Integer = ToIndex

        'Work with the lower index first
        If ToIndex < FromIndex Then
            Dim lnTemp As Integer = FromIndex
            FromIndex = ToIndex
            ToIndex = lnTemp
        End If

        Dim lviFirst As ListViewItem = lvwStations.Items(FromIndex)
        Dim lviSecond As ListViewItem = lvwStations.Items(ToIndex)

        Me.SuspendLayout()

        ' The higher index is removed first so the lower one stays valid. The lower is inserted
        ' first so the higher insert counts it. For A,B at 2 and 3: remove 3, remove 2, insert B
        ' at 2, insert A at 3, giving B,A.
        lvwStations.Items.RemoveAt(ToIndex)
        lvwStations.Items.RemoveAt(FromIndex)
        lvwStations.Items.Insert(FromIndex, lviSecond)
        lvwStations.Items.Insert(ToIndex, lviFirst)

        lvwStations.Items(lnShowIndex).EnsureVisible()

        Me.ResumeLayout()

        Return True
    End Function

    ''' <summary>
    ''' Save the order of the stations to the config when it has changed
    ''' </summary>
    Private Function SaveStationViewOrder() As Boolean
        Dim lsaLineNumbers As New List(Of String)
        Dim lsOrder As String

        ' The order is built from the stations in Tag. Rows without a station are left out.
        For Each lvi As ListViewItem In lvwStations.Items
            Dim loStation As StationMaster = TryCast(lvi.Tag, StationMaster)
            If loStation IsNot Nothing Then
                lsaLineNumbers.Add(loStation.LineNumber)
            End If
        Next

        lsOrder = String.Join(",", lsaLineNumbers.ToArray())
        ' Only a real difference sets the flag, so reordering back to the start leaves it False.
        If lsOrder <> App.Configuration.StationViewOrder Then
            App.Configuration.StationViewOrder = lsOrder

            'Set the config flag
            mb_StnViewOrderChanged = True
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns the station with the given line number, or Nothing
    ''' </summary>
    Private Function FindStation(ByVal LineNumber As String) As StationMaster
        Dim laAllStations As List(Of StationMaster) = frmMain.StationMasterList

        For Each loStation As StationMaster In laAllStations
            ' The first station with a matching line number wins.
            If loStation.LineNumber = LineNumber Then
                Return loStation
            End If
        Next

        Return Nothing
    End Function

#End Region

End Class
End Namespace
