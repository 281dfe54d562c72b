Namespace Global.CalSync

	''' <summary>
	''' Synchronises the master calendar of a profile with its slave calendar. The history of the
	''' last run, a line per pair (master Key, slave Key, Start, End, Subject), tells what changed.
	''' </summary>
	Public Class Sync

		Const CLASS_NAME As String = "CalSync.Sync"

		''' <summary>Raised on the thread that started the sync; "finished" comes last.</summary>
		Public Event MakeVisual(ByRef strInfo As String, ByVal vObj As Object)

		''' <summary>
		''' When True, Visual also logs each step text.
		''' </summary>
		Public Property Verbose As Boolean
		Public Property User As String
		Public Property Profile As String
		''' <summary>
		''' With a master of type calAKR3, the master changes are planned but not written.
		''' </summary>
		Public Property R3Simulation As Boolean
		''' <summary>A plain setting: these calendars hold no recurring entries.</summary>
		Public Property OnlineRecurrSync As Boolean
		''' <summary>The folder of the history file.</summary>
		Public Property HistoryFile As String
		''' <summary>The folder of file calendars named by a relative path.</summary>
		Public Property FileDir As String
		''' <summary>
		''' csyncSlaveToMaster leaves the slave unwritten and csyncMasterToSlave leaves the master
		''' unwritten. Their changes then keep their old history lines.
		''' </summary>
		Public Property Direction As CalSyncProperties.Properties.csyncDirection
		Public Property MasterType As CalBase.Calendar.calendarType
		Public Property SlaveType As CalBase.Calendar.calendarType
		''' <summary>
		''' With 4, only entries starting from RangeFrom to RangeTo are read, and history pairs
		''' outside that range are kept. Any other value reads every entry.
		''' </summary>
		Public Property ToDo As Integer
		Public Property RangeFrom As Date
		Public Property RangeTo As Date
		Public Property CancelAllowed As Boolean
		''' <summary>
		''' Visual reads it after each step. During reading it always stops the run; during writing
		''' it stops the run only with CancelAllowed.
		''' </summary>
		Public Property Cancel As Boolean
		''' <summary>The texts of the errors of the last run; Nothing when there were none.</summary>
		Public Property SynchronizeErrors As Collection

		Private mstrMasterProfile As String
		Private mstrSlaveProfile As String
		''' <summary>
		''' Captured by SynchonizeAsynchron so that Visual can raise MakeVisual through it.
		''' </summary>
		Private mobjContext As SynchronizationContext
		''' <summary>
		''' False while reading and planning, True from the first write on.
		''' </summary>
		Private mbUpdating As Boolean

		''' <summary>A change to write, the entry it pairs with and the history line it replaces.</summary>
		Private Class Change
			''' <summary>
			''' The copy handed to the connector. A transfer gets its new Key written into this
			''' copy.
			''' </summary>
			Public Item As CalBase.CItem
			''' <summary>
			''' The entry on the other side that the new history line pairs with. It is Nothing for
			''' a delete.
			''' </summary>
			Public Partner As CalBase.CItem
			''' <summary>
			''' Nothing for a transfer, which has no line yet.
			''' </summary>
			Public OldLine As String
		End Class

		''' <summary>
		''' An empty strProfile keeps the current Profile. show loads and may write the section, and
		''' load then reads it again, so the values copied here are the stored ones.
		''' </summary>
		Public Sub LoadProperties(ByVal strProfile As String, ByVal bShow As Boolean)
			Dim objProp As New CalSyncProperties.Properties
			If strProfile <> "" Then Profile = strProfile
			objProp.User = User
			objProp.Profile = Profile
			If bShow Then objProp.show()
			objProp.load()
			Direction = objProp.Direction
			MasterType = objProp.MasterType
			SlaveType = objProp.SlaveType
			ToDo = objProp.ToDo
			RangeFrom = objProp.RangeFrom
			RangeTo = objProp.RangeTo
			CancelAllowed = objProp.CancelAllowed
			mstrMasterProfile = objProp.MasterProfile
			mstrSlaveProfile = objProp.SlaveProfile
		End Sub

		''' <summary>
		''' Starts the sync on another thread and returns at once.
		''' </summary>
		Public Sub SynchonizeAsynchron()
			' Without a context a plain SynchronizationContext is used, whose Send runs the event
			' on the worker thread itself.
			mobjContext = SynchronizationContext.Current
			If mobjContext Is Nothing Then mobjContext = New SynchronizationContext
			' Cleared so that only the errors of this run are reported.
			SynchronizeErrors = Nothing
			Dim objThread As New Thread(AddressOf Synchronize)
			' A background thread does not keep the process alive when the program ends.
			objThread.IsBackground = True
			objThread.Start()
		End Sub

		''' <summary>
		''' Raises MakeVisual on the caller's thread; True when the run is to stop.
		''' </summary>
		Private Function Visual(ByVal strInfo As String, Optional ByVal vObj As Object = Nothing) As Boolean
			If Verbose Then CalBase.utils.Log(strInfo, CLASS_NAME, "Synchronize")
			' Send waits until the handlers return, so a handler can set Cancel before the check
			' below.
			mobjContext.Send(Sub() RaiseEvent MakeVisual(strInfo, vObj), Nothing)
			' With Cancel True and CancelAllowed False, this gives True while reading (mbUpdating
			' False) and False while writing.
			Return Cancel And (CancelAllowed Or Not mbUpdating)
		End Function

		Private Sub AddError(ByVal strText As String)
			If SynchronizeErrors Is Nothing Then SynchronizeErrors = New Collection
			SynchronizeErrors.Add(strText)
			CalBase.utils.Log(strText, CLASS_NAME, "Synchronize")
		End Sub

		''' <summary>
		''' Runs the whole sync on the worker thread. It opens master then slave, reads both, and
		''' compares each entry with the history to plan changes for either side. It then writes the
		''' slave changes and the master changes and rewrites the history. Each Visual step may end
		''' the run through Exit Try, and Finally still raises "finished".
		''' </summary>
		Private Sub Synchronize()
			Dim objMaster, objSlave As CalConnector.ICalendarConnector
			Dim colMaster As CalBase.CItems = Nothing
			Dim colSlave As CalBase.CItems = Nothing
			Dim colHistory As New List(Of String)
			Dim colToSlave As New List(Of Change)
			Dim colToMaster As New List(Of Change)
			' For example, user u and profile p give u.p.his in the HistoryFile folder.
			Dim strHistory As String = Path.Combine(HistoryFile, User & "." & Profile & ".his")
			Dim bStop As Boolean
			Try
				mbUpdating = False
				If Visual("startm") Then Exit Try
				objMaster = OpenCalendar(MasterType, mstrMasterProfile)
				If objMaster Is Nothing OrElse Visual("openm") OrElse Visual("starts") Then Exit Try
				objSlave = OpenCalendar(SlaveType, mstrSlaveProfile)
				If objSlave Is Nothing OrElse Visual("opens") Then Exit Try
				If Not ReadAppts(objMaster, MasterType, colMaster) OrElse Visual("syncreadm") Then Exit Try
				If Not ReadAppts(objSlave, SlaveType, colSlave) OrElse Visual("syncreads") Then Exit Try

				' Keys left in these dictionaries after the history loop belong to entries the
				' history does not know, so they are new.
				Dim colM As Dictionary(Of String, CalBase.CItem) = ByKey(colMaster)
				Dim colS As Dictionary(Of String, CalBase.CItem) = ByKey(colSlave)
				If File.Exists(strHistory) Then
					For Each strLine As String In File.ReadAllLines(strHistory)
						' Field 2 keeps Start, End and Subject together in ItemText form, so it
						' can be compared directly with ItemText of an entry.
						Dim strFields() As String = Split(strLine, vbTab, 3)
						Dim objM As CalBase.CItem = Nothing
						Dim objS As CalBase.CItem = Nothing
						colM.TryGetValue(strFields(0), objM)
						colS.TryGetValue(strFields(1), objS)
						' Removing marks the key as paired, even when the entry is missing.
						colM.Remove(strFields(0))
						colS.Remove(strFields(1))
						' For example, with range June 1 to 30, a pair starting May 5 was never
						' read and its line is kept.
						If objM Is Nothing And objS Is Nothing Then
							' Gone on both sides, unless both lie outside what was read.
							If ToDo = 4 AndAlso Outside(Date.ParseExact(Split(strFields(2), vbTab)(0), CalBase.utils.DATE_FORMAT, Globalization.CultureInfo.InvariantCulture)) Then colHistory.Add(strLine)
						ElseIf objS Is Nothing Then
							' The slave entry is gone, so the master entry is deleted.
							Plan(colToMaster, objM, objM.Key, CalBase.CItem.CItemActionsStatus.syncaDelete_to_master, Nothing, strLine)
						ElseIf objM Is Nothing Then
							Plan(colToSlave, objS, objS.Key, CalBase.CItem.CItemActionsStatus.syncaDelete_to_slave, Nothing, strLine)
						ElseIf CalBase.utils.ItemText(objM) <> strFields(2) Then
							' The master is checked first, so when both sides changed the master
							' text wins.
							Plan(colToSlave, objM, objS.Key, CalBase.CItem.CItemActionsStatus.syncaUpdate_to_slave, objM, strLine)
						ElseIf CalBase.utils.ItemText(objS) <> strFields(2) Then
							Plan(colToMaster, objS, objM.Key, CalBase.CItem.CItemActionsStatus.syncaUpdate_to_master, objS, strLine)
						Else
							' Unchanged on both sides.
							colHistory.Add(strLine)
						End If
					Next
				End If
				' Each change is planned under the entry's own Key. On a transfer the file
				' connector replaces that Key with a new one in the copy.
				For Each objM As CalBase.CItem In colM.Values
					Plan(colToSlave, objM, objM.Key, CalBase.CItem.CItemActionsStatus.syncaTransfer_to_slave, objM, Nothing)
				Next
				For Each objS As CalBase.CItem In colS.Values
					Plan(colToMaster, objS, objS.Key, CalBase.CItem.CItemActionsStatus.syncaTransfer_to_master, objS, Nothing)
				Next
				' Last point before any calendar is written.
				If Visual("useractiondone") Then Exit Try

				mbUpdating = True
				bStop = Visual("updatestarts")
				' A Nothing connector writes nothing, and the old history lines are kept.
				WriteChanges(If(Direction = CalSyncProperties.Properties.csyncDirection.csyncSlaveToMaster, Nothing, objSlave), colToSlave, colHistory, True, bStop)
				' OrElse skips the later steps once bStop is set, so their events are not raised.
				bStop = bStop OrElse Visual("updates") OrElse Visual("updatestartm")
				If Direction = CalSyncProperties.Properties.csyncDirection.csyncMasterToSlave Or (R3Simulation And MasterType = CalBase.Calendar.calendarType.calAKR3) Then objMaster = Nothing
				WriteChanges(objMaster, colToMaster, colHistory, False, bStop)
				bStop = bStop OrElse Visual("updatem") OrElse Visual("synckeysm") OrElse Visual("synckeyss")
				If Not bStop Then Visual("updatehis")
				' Written whenever the writing phase ends. A change that was not written keeps its
				' old line, so the next run plans it again.
				File.WriteAllLines(strHistory, colHistory)
			Catch ex As Exception
				' An exception before the history is written leaves the old history file as it
				' was.
				AddError(ex.Message)
			Finally
				Visual("finished")
			End Try
		End Sub

		''' <summary>
		''' The connector of the type, logged on; Nothing, with an error, when it can't be opened.
		''' </summary>
		Private Function OpenCalendar(ByVal nType As CalBase.Calendar.calendarType, ByVal strLogon As String) As CalConnector.ICalendarConnector
			Dim objCalendar As CalBase.Calendar = Nothing
			Select Case nType
				Case CalBase.Calendar.calendarType.calAKR3
					OpenCalendar = New CalCR3.Connector
				Case CalBase.Calendar.calendarType.calAKOutlook
					OpenCalendar = New CalCOutlook.Connector
				Case CalBase.Calendar.calendarType.calAKFile
					OpenCalendar = New CalCFile.Connector
					' Path.Combine returns strLogon unchanged when it is already a rooted path.
					strLogon = Path.Combine(FileDir, strLogon)
				Case Else
					OpenCalendar = Nothing
			End Select
			If Not OpenCalendar Is Nothing Then OpenCalendar.Logon = strLogon
			If OpenCalendar Is Nothing OrElse OpenCalendar.GetCalendar(objCalendar) = CalConnector.ICalEnums.connectorStatus.connStatError Then
				' The name text is 1010 plus the type, for example text 1016 for calAKFile.
				AddError(CalBase.sapText(1010 + nType) & ": " & CalBase.sapText(CalSyncConstants.sapErrorCodes.SAP_SLAVE_CAL_OPEN_FAILED))
				Return Nothing
			End If
		End Function

		Private Function ReadAppts(ByVal objConnector As CalConnector.ICalendarConnector, ByVal nType As CalBase.Calendar.calendarType, ByRef colItems As CalBase.CItems) As Boolean
			Dim nRange As CalConnector.ICalEnums.connectorRange = CalConnector.ICalEnums.connectorRange.connRangeAll
			If ToDo = 4 Then nRange = CalConnector.ICalEnums.connectorRange.connRangeDates
			If objConnector.GetAppts(colItems, nRange, RangeFrom, RangeTo) = CalConnector.ICalEnums.connectorStatus.connStatOK Then Return True
			AddError(CalBase.sapText(1010 + nType) & ": " & CalBase.sapText(CalSyncConstants.sapErrorCodes.SAP_SLAVE_CAL_OPEN_FAILED))
			Return False
		End Function

		Private Function Outside(ByVal dateStart As Date) As Boolean
			' Only dates are compared: with RangeFrom June 1 10:00, a start of June 1 08:00 lies
			' inside.
			Return dateStart.Date < RangeFrom.Date Or dateStart.Date > RangeTo.Date
		End Function

		Private Shared Function ByKey(ByVal colItems As CalBase.CItems) As Dictionary(Of String, CalBase.CItem)
			Dim colByKey As New Dictionary(Of String, CalBase.CItem)
			For Each objItem As CalBase.CItem In colItems
				' A duplicate Key keeps the later entry.
				colByKey(objItem.Key) = objItem
			Next
			Return colByKey
		End Function

		''' <summary>
		''' Plans a change: a copy of objFrom's entry under strKey, with the action.
		''' </summary>
		Private Shared Sub Plan(ByVal colChanges As List(Of Change), ByVal objFrom As CalBase.CItem, ByVal strKey As String, ByVal nAction As CalBase.CItem.CItemActionsStatus, ByVal objPartner As CalBase.CItem, ByVal strOldLine As String)
			' A copy, so the connector's Key change and SyncAction touch neither the read entry
			' nor the Partner.
			Dim objChange As New Change
			objChange.Item = New CalBase.CItem
			objChange.Item.Key = strKey
			objChange.Item.Start = objFrom.Start
			objChange.Item.End = objFrom.End
			objChange.Item.Subject = objFrom.Subject
			objChange.Item.SyncAction = nAction
			objChange.Partner = objPartner
			objChange.OldLine = strOldLine
			colChanges.Add(objChange)
		End Sub

		''' <summary>
		''' Writes the changes one by one until bStop; a change not written keeps its old history
		''' line. No connector writes none.
		''' </summary>
		Private Sub WriteChanges(ByVal objConnector As CalConnector.ICalendarConnector, ByVal colChanges As List(Of Change), ByVal colHistory As List(Of String), ByVal bToSlave As Boolean, ByRef bStop As Boolean)
			' One Update per change, so that a failure stays with its own change and bStop is
			' checked between writes.
			For Each objChange As Change In colChanges
				Dim colItems As New CalBase.CItems
				Dim objResults As CalConnector.IConnectorResults = Nothing
				Dim bWritten As Boolean = False
				colItems.AddExistingItem(objChange.Item)
				If Not bStop AndAlso Not objConnector Is Nothing Then
					bWritten = objConnector.Update(colItems, objResults) = CalConnector.ICalEnums.connectorStatus.connStatOK
					If Not bWritten Then
						For Each strText As String In objResults.Texts
							AddError(strText)
						Next
					End If
					' After bStop is set, the remaining changes are not written but still keep
					' their old lines.
					bStop = Visual("OneUpdateDone", objChange.Item)
				End If
				If Not bWritten Then
					If Not objChange.OldLine Is Nothing Then colHistory.Add(objChange.OldLine)
				ElseIf Not objChange.Partner Is Nothing Then
					' A delete has no partner and leaves no line.
					If bToSlave Then
						' Toward the slave, Item carries the slave Key, which is the new one for a
						' transfer, and Partner carries the master Key.
						colHistory.Add(objChange.Partner.Key & vbTab & objChange.Item.Key & vbTab & CalBase.utils.ItemText(objChange.Item))
					Else
						' Toward the master, the Keys come the other way round, and the line keeps
						' the order master Key, slave Key.
						colHistory.Add(objChange.Item.Key & vbTab & objChange.Partner.Key & vbTab & CalBase.utils.ItemText(objChange.Item))
					End If
				End If
			Next
		End Sub
	End Class
End Namespace
