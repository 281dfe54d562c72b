Namespace Global.CalSyncConfirm

	''' <summary>
	''' Lets the user pick which of the planned changes are made.
	''' </summary>
	Public Class Confirm

		Public Property ConfirmMasterCItems As CalBase.CItems
		Public Property ConfirmSlaveCItems As CalBase.CItems
		Public Property ConflictMasterCItems As CalBase.CItems
		Public Property ConflictSlaveCItems As CalBase.CItems
		Public Property MasterType As CalBase.Calendar.calendarType
		Public Property SlaveType As CalBase.Calendar.calendarType
		Public Property Direction As CalSyncProperties.Properties.csyncDirection

		''' <summary>
		''' Shows the items of the four lists, each checked. OK sets the SyncAction of each
		''' unchecked item to syncaNone and returns True; Cancel returns False.
		''' </summary>
		Public Function Evaluate() As Boolean
			Dim colItems As New List(Of CalBase.CItem)
			Dim lst As New CheckedListBox
			Dim strArrow As String = " <-> "
			lst.CheckOnClick = True
			For Each colList As CalBase.CItems In New CalBase.CItems() {ConfirmMasterCItems, ConfirmSlaveCItems, ConflictMasterCItems, ConflictSlaveCItems}
				If Not colList Is Nothing Then
					For Each objItem As CalBase.CItem In colList
						colItems.Add(objItem)
						lst.Items.Add(Format(objItem.Start, "d") & "   " & objItem.Subject, True)
					Next
				End If
			Next
			If Direction = CalSyncProperties.Properties.csyncDirection.csyncMasterToSlave Then strArrow = " -> "
			If Direction = CalSyncProperties.Properties.csyncDirection.csyncSlaveToMaster Then strArrow = " <- "
			If Not CalBase.utils.ShowOkCancel(CalBase.sapText(1010 + MasterType) & strArrow & CalBase.sapText(1010 + SlaveType), lst) Then Return False
			For i As Integer = 0 To colItems.Count - 1
				If Not lst.GetItemChecked(i) Then colItems(i).SyncAction = CalBase.CItem.CItemActionsStatus.syncaNone
			Next
			Return True
		End Function
	End Class
End Namespace
