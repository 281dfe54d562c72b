' The form reads holiday and free-day entries for one chosen year from the master calendar
' connector and writes them one by one into the slave calendar set in the user's properties. The
' start button loads and filters the entries through loadR3data, then enables Timer1. Each tick
' runs nextRecord, which sends one queued item to the slave connector's Update and records
' accepted items in mcolCreatetApps. The cancel button only sets mbCancel, which nextRecord
' checks. The user can then resume, stop, or remove the entries already written, which runs the
' same timer loop in delete mode.
Imports CalBase
Imports CalBase.ErrorHandler
Imports CalBase.utils
Imports CalSyncProperties.Properties
Imports CalSyncConstants

Friend Class frmGetEntCal
	Inherits System.Windows.Forms.Form
	
	Const CLASS_NAME As String = "frmGetEntCal"
	Const STAY_ALIVE As Boolean = False
	
	''' <summary>
	''' Each TXT_ value is an offset added to HelpContextID to choose a text through sapText, e.g.
	''' TXT_GET_HDAYS gives 4130 + 6 = 4136.
	''' </summary>
	Const TXT_R3_OPEN As Integer = 4
	Const TXT_AK_OPEN As Integer = 5
	Const TXT_GET_HDAYS As Integer = 6
	Const TXT_TIME_LEFT As Integer = 7
	Const TXT_CANCEL_ASK As Integer = 8
	Const TXT_DELETE_ASK As Integer = 9
	Const TXT_FREEDAY As Integer = 12
	Const TXT_NO_HOLIDAYS As Integer = 13
	Const TXT_DELETING As Integer = 14
	Const TXT_MASTERNOTR3 As Integer = 15
	Const TXT_NOLOGONINFO As Integer = 16
	Const TXT_R3_FREEDAYS As Integer = 17
	Const TXT_R3_HOLIDAYS As Integer = 18
	
	Dim mstrInfoCaption As String
	Dim mintFormTextOffset As Integer
	
	Dim mobjPro As CalSyncProperties.Properties
	Dim mobjSlaveConnector As CalConnector.ICalendarConnector
	Dim mobjMasterConnector As CalConnector.ICalendarConnector
	
	''' <summary>
	''' Queue of entries still to send; nextRecord always takes index 1 and removes it, so items go
	''' out in the order they were read.
	''' </summary>
	Dim mcolCItems As CalBase.CItems
	''' <summary>
	''' Entries the slave connector accepted. In delete mode nextRecord consumes them from the
	''' front, just as it does mcolCItems.
	''' </summary>
	Dim mcolCreatetApps As CalBase.CItems
	
	Dim mbCancel As Boolean
	Dim mbStart As Boolean
	''' <summary>
	''' Seconds since midnight from DateAndTime.Timer at the start of the current timing span;
	''' mlDone holds the records finished before that span.
	''' </summary>
	Dim mlTStart As Integer
	Dim mlRCount As Integer
	Dim mcurDefault As System.Windows.Forms.Cursor
	Dim mbShowTime As Boolean
	Dim mbDelete As Boolean
	Dim mlDone As Integer
	''' <summary>
	''' Running estimate of seconds left, shown in Info; 0 means no estimate has been made yet in
	''' this span.
	''' </summary>
	Dim mlSec As Integer
	Dim mlTlast As Integer
	Dim mbHolidays As Boolean
	Dim mbFreedays As Boolean
	Dim HelpContextID As Integer = 4130
	
	Private Sub Check1_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check1.CheckStateChanged
		
		' The year box, start button and Check3 stay usable only while at least one of the two
		' entry kinds is ticked.
		prop((Check1.CheckState = System.Windows.Forms.CheckState.Checked Or Check2.CheckState = System.Windows.Forms.CheckState.Checked))
	End Sub
	
	''' <summary>
	''' Check1 and Check2 are left to the callers, because their state is what decides the value
	''' passed here.
	''' </summary>
	Public Sub prop(ByRef bset As Boolean)
		cmbStart.Enabled = bset
		cobYear.Enabled = bset
		Check3.Enabled = bset
		Label1.Enabled = bset
	End Sub
	
	Private Sub Check2_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check2.CheckStateChanged
		
		prop((Check1.CheckState = System.Windows.Forms.CheckState.Checked Or Check2.CheckState = System.Windows.Forms.CheckState.Checked))
	End Sub
	
	Private Sub cmbProperties_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbProperties.Click
		
		' mobjProp is assigned in loadR3data, so before the first start there may be no object to
		' show.
		If mobjProp Is Nothing Then
			MsgBox("no prop object")
		Else
			mobjProp.User = mstrUser
			mobjProp.Profile = mstrProfile
			mobjProp.show()
			mobjProp.load()
		End If
	End Sub
	
	Private Sub frmGetEntCal_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		Dim iY As Integer
		Dim i As Integer
		
		
		mintFormTextOffset = HelpContextID
		mcurDefault = Me.Cursor
		
		cmbStart.Enabled = True
		Check1.Enabled = True
		Check2.Enabled = True
		Check3.Enabled = True
		cobYear.Enabled = True
		cmbAbbruch.Enabled = True
		ProgressBar1.Visible = False
		
		' For current year Y the list holds Y-1 through Y+3, with Y preselected.
		iY = Today.Year
		For i = -1 To 3
			cobYear.Items.Add(CStr(iY + i))
		Next i
		cobYear.Text = CStr(iY)
		
		LoadINI()
		
		mobjPro = New CalSyncProperties.Properties
		mobjPro.Profile = mstrProfile
		mobjPro.User = mstrUser
		mobjPro.load()
		
		
		' Only the two supported slave types add a suffix to the window title; any other type
		' leaves it unchanged.
		Select Case mobjPro.SlaveType
			Case CalBase.Calendar.calendarType.calAKOutlook
				Me.Text = Me.Text & " " & sapText(1012)
			Case CalBase.Calendar.calendarType.calAKFile
				Me.Text = Me.Text & " " & sapText(1016)
		End Select
		cmbStart.Visible = True
		
	End Sub
	Private Sub frmGetEntCal_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
		
		mobjPro = Nothing
		mcolCItems = Nothing
		mobjSlaveConnector = Nothing
		mobjMasterConnector = Nothing
	End Sub
	
	Private Sub cmbAbbruch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbAbbruch.Click
		
		' During a run the click only raises a flag; nextRecord reads it on its next tick and asks
		' the user what to do.
		If mbStart = True Then
			mbCancel = True
		Else
			Me.Close()
		End If
	End Sub
	
	Private Sub cmbStart_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbStart.Click
		
		Dim dateEnd As Date
		Dim dateStart As Date
		Dim oldCursor As System.Windows.Forms.Cursor
		
		Try
			utils.Log("entering", CLASS_NAME, "cmbStart_Click")
			
			mbShowTime = False
			mbStart = True
			prop(False)
			Check1.Enabled = False
			Check2.Enabled = False
			mbCancel = False
			mbDelete = False
			
			' The checkbox states are captured here because loadR3data filters the read entries by
			' these two flags.
			mbHolidays = (Check1.CheckState = System.Windows.Forms.CheckState.Checked)
			mbFreedays = (Check2.CheckState = System.Windows.Forms.CheckState.Checked)
			
			
			mcolCItems = New CalBase.CItems
			mcolCreatetApps = New CalBase.CItems
			
			PictureBox1.Visible = True
			
			' The inner Finally restores the cursor on every path, including a throw from
			' loadR3data or from CInt on non-numeric year text, which the outer Catch then
			' reports.
			oldCursor = Cursor
			Try
				Cursor = System.Windows.Forms.Cursors.WaitCursor
				dateStart = DateSerial(CInt(cobYear.Text), 1, 1)
				dateEnd = DateSerial(CInt(cobYear.Text), 12, 31)
				
				' loadR3data has already shown or logged the reason, so a failure just resets the
				' controls and closes the dialog.
				If loadR3data(dateStart, dateEnd) = False Then
					Cursor = oldCursor
					PictureBox1.Visible = False
					prop(True)
					Check1.Enabled = True
					Check2.Enabled = True
					cmbAbbruch.Enabled = True
					Me.Close()
					Exit Sub
				End If
				
				Info.Text = sapText(HelpContextID + TXT_GET_HDAYS, cobYear.Text)
				Info.Refresh()
				
				ProgressBar1.Minimum = 0
				ProgressBar1.Value = 0
				' The maximum is the number of queued entries; nextRecord sets Value to the count
				' of records processed.
				ProgressBar1.Maximum = mcolCItems.Count
				ProgressBar1.Visible = True
				
				mlRCount = 0
				mlDone = 0
				mlSec = 0
				
				cmbAbbruch.Enabled = True
				mlTStart = CInt(Math.Round(DateAndTime.Timer, 0))
				' From here the work runs tick by tick in nextRecord, so this handler returns and
				' the window stays responsive.
				Timer1.Enabled = True
			Finally
				Cursor = oldCursor
			End Try
			
			
		Catch ex As Exception
			sapError(ex, CLASS_NAME, "cmbStart_Click", Nothing, False, Nothing, False)
			' The controls are re-enabled so that the year can be changed or the dialog closed.
			mbStart = False
			PictureBox1.Visible = False
			prop(True)
			Check1.Enabled = True
			Check2.Enabled = True
		Finally
			utils.Log("leaving", CLASS_NAME, "cmbStart_Click")
		End Try
		
	End Sub
	
	''' <summary>
	''' Returns True only when execution reaches bSuccess = True. Each failed check logs, usually
	''' informs the user, and jumps to PROC_EXIT, leaving the result False. On success mcolCItems
	''' holds the entries to send and both connectors are open.
	''' </summary>
	Function loadR3data(ByRef dateStart As Date, ByRef dateEnd As Date) As Boolean
		
		Dim bSuccess As Boolean
		Dim colItems As CalBase.CItems
		Dim oSapCalendar As CalBase.Calendar
		Dim strClassName As String
		Dim objItem As CalBase.CItem
		
		oSapCalendar = Nothing
		loadR3data = False
		Info.Text = sapText(HelpContextID + TXT_R3_OPEN)
		Info.Refresh()
		
		
		' Calendar types are checked on this freshly loaded object, while the logon profiles
		' further down are read from mobjPro loaded in frmGetEntCal_Load.
		mobjProp = New CalSyncProperties.Properties
		
		mobjProp.User = mstrUser
		mobjProp.Profile = mstrProfile
		
		If mobjProp.load() = False Then
			utils.Log("no properties found for User = " & mstrUser & " and Profile=" & mstrProfile, CLASS_NAME, "loadR3data")
			MsgBox(sapText(HelpContextID + TXT_NOLOGONINFO), MsgBoxStyle.Exclamation, Text)
			GoTo PROC_EXIT
		End If
		
		If mobjProp.MasterType <> CalBase.Calendar.calendarType.calAKR3 Then
			utils.Log("R/3 not master", CLASS_NAME, "loadR3data")
			MsgBox(sapText(HelpContextID + TXT_MASTERNOTR3), MsgBoxStyle.Exclamation, Text)
			GoTo PROC_EXIT
		End If
		
		' strClassName is used only in log text. Any slave type other than the two known ones
		' stops here, before a connector is created.
		Select Case mobjProp.SlaveType
			Case CalBase.Calendar.calendarType.calAKOutlook
				strClassName = "CalCOutlook.Connector"
			Case CalBase.Calendar.calendarType.calAKFile
				strClassName = "CalCFile.Connector"
			Case Else
				utils.Log("unsupported calendar type " & CStr(mobjProp.SlaveType), CLASS_NAME, "loadR3data")
				GoTo PROC_EXIT
		End Select
		
		mobjMasterConnector = New CalCR3.Connector
		If mobjMasterConnector Is Nothing Then
			utils.Log("create object of R/3 connector failed", CLASS_NAME, "loadR3data")
			sapError(CLASS_NAME, "loadR3data", Nothing, CalSyncConstants.sapErrorCodes.SAP_R3_MAPI_OBJECT_FAILED, True, Nothing, True)
			GoTo PROC_EXIT
		End If
		
		mobjMasterConnector.Logon = mobjPro.MasterProfile
		
		If mobjMasterConnector.GetCalendar(oSapCalendar) = CalConnector.ICalEnums.connectorStatus.connStatError Then
			utils.Log("open of R/3 calendar failed", CLASS_NAME, "loadR3data")
			MsgBox(sapText(-2147219988), MsgBoxStyle.Exclamation, Text)
			mobjMasterConnector = Nothing
			GoTo PROC_EXIT
		End If
		
		
		
		
		' GetAppts fills mcolCItems with entries of the holiday range between the two dates.
		If mobjMasterConnector.GetAppts(mcolCItems, CalConnector.ICalEnums.connectorRange.connRangeHoliday, dateStart, dateEnd) = CalConnector.ICalEnums.connectorStatus.connStatError Then
			utils.Log("reading R/3 holidays failed", CLASS_NAME, "loadR3data")
			sapError(CLASS_NAME, "loadR3data", Nothing, CalSyncConstants.sapErrorCodes.SAP_R3_GET_HOLIDAYS_FAILED, True, Nothing, True)
			GoTo PROC_EXIT
		End If
		
		If mcolCItems.Count <= 0 Then
			utils.Log("no items found", CLASS_NAME, "loadR3data")
			MsgBox(sapText(HelpContextID + TXT_NO_HOLIDAYS), MsgBoxStyle.Information, Text)
			GoTo PROC_EXIT
		End If
		
		' With both boxes ticked every entry is kept. Otherwise an entry whose Subject equals text
		' 4140 counts as a holiday and all others as free days; e.g. only Check1 ticked keeps just
		' the holiday-subject entries.
		If Not (mbHolidays And mbFreedays) Then
			Dim freedayText As String
			Dim holidayText As String
			
			freedayText = sapText(4141)
			holidayText = sapText(4140)
			
			colItems = mcolCItems
			mcolCItems = New CalBase.CItems
			For Each objItem In colItems
				If objItem.Subject = holidayText Then
					If mbHolidays Then mcolCItems.AddExistingItem(objItem)
				Else
					If mbFreedays Then mcolCItems.AddExistingItem(objItem)
				End If
			Next 
			colItems = Nothing
		End If
		
		
		' Filtering can empty the list even though the read returned entries.
		If mcolCItems.Count <= 0 Then
			utils.Log("no items found", CLASS_NAME, "loadR3data")
			MsgBox(sapText(HelpContextID + TXT_NO_HOLIDAYS), MsgBoxStyle.Information, Text)
			GoTo PROC_EXIT
		End If
		
		' Every remaining entry is marked for transfer to the slave; the confirmation step and the
		' final filter below rely on this mark.
		For Each objItem In mcolCItems
			objItem.SyncAction = CalBase.CItem.CItemActionsStatus.syncaTransfer_to_slave
		Next
		
		Dim confirm As New CalSyncConfirm.Confirm
		
		
		' When confirmation is requested the dates are converted before Evaluate and converted
		' back afterwards, but only for the entries that survive.
		If Check3.CheckState = System.Windows.Forms.CheckState.Checked Then
			
			
			utils.ConvertCItemsDate(mcolCItems, False)
			
			' Only the slave list carries entries; the master and conflict lists are passed empty.
			confirm.ConfirmMasterCItems = New CalBase.CItems
			confirm.ConfirmSlaveCItems = mcolCItems
			confirm.ConflictMasterCItems = New CalBase.CItems
			confirm.ConflictSlaveCItems = New CalBase.CItems
			
			confirm.MasterType = mobjProp.MasterType
			confirm.SlaveType = mobjProp.SlaveType
			confirm.Direction = CalSyncProperties.Properties.csyncDirection.csyncMasterToSlave
			' A False result from Evaluate ends the whole run without writing anything.
			If confirm.Evaluate() = False Then
				utils.Log("create object of " & strClassName & " failed", CLASS_NAME, "loadR3data")
				GoTo PROC_EXIT
			End If
			
			
			colItems = mcolCItems
			mcolCItems = New CalBase.CItems
			
			' Only entries still marked for transfer after Evaluate are kept.
			For Each objItem In colItems
				If objItem.SyncAction = CalBase.CItem.CItemActionsStatus.syncaTransfer_to_slave Then
					mcolCItems.AddExistingItem(objItem)
				End If
			Next 
			colItems = Nothing
			
			If mcolCItems.Count <= 0 Then
				utils.Log("no items found", CLASS_NAME, "loadR3data")
				MsgBox(sapText(HelpContextID + TXT_NO_HOLIDAYS), MsgBoxStyle.Information, Text)
				GoTo PROC_EXIT
			End If
			utils.ConvertCItemsDate(mcolCItems, True)
		End If
		
		Info.Text = sapText(HelpContextID + TXT_AK_OPEN)
		Info.Refresh()
		
		Select Case mobjProp.SlaveType
			Case CalBase.Calendar.calendarType.calAKOutlook
				mobjSlaveConnector = New CalCOutlook.Connector
			Case CalBase.Calendar.calendarType.calAKFile
				mobjSlaveConnector = New CalCFile.Connector
			Case Else
				mobjSlaveConnector = Nothing
		End Select
		If mobjSlaveConnector Is Nothing Then
			utils.Log("create object of " & strClassName & " failed", CLASS_NAME, "loadR3data")
			sapError(CLASS_NAME, "loadR3data", Nothing, CalSyncConstants.sapErrorCodes.SAP_R3_MAPI_OBJECT_FAILED, True, Nothing, True)
			GoTo PROC_EXIT
		End If
		
		mobjSlaveConnector.Logon = mobjPro.SlaveProfile
		
		' oSapCalendar is reused as the output variable for the slave calendar.
		If mobjSlaveConnector.GetCalendar(oSapCalendar) = CalConnector.ICalEnums.connectorStatus.connStatError Then
			utils.Log("open of " & strClassName & " calendar failed", CLASS_NAME, "loadR3data")
			sapError(CLASS_NAME, "loadR3data", Nothing, CalSyncConstants.sapErrorCodes.SAP_SLAVE_CAL_OPEN_FAILED, True, Nothing, True)
			mobjSlaveConnector = Nothing
			GoTo PROC_EXIT
			
		End If
		bSuccess = True
		
PROC_EXIT: 
		loadR3data = bSuccess
		
	End Function
	
	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
		
		' Disabling the timer first keeps the DoEvents call in nextRecord from letting another
		' tick start a second nested nextRecord.
		Timer1.Enabled = False
		Call nextRecord()
	End Sub
	
	
	''' <summary>
	''' Processes one item per timer tick and re-enables Timer1 to continue. When the queue is empty
	''' or cancel was pressed, it goes to PROC_KILL, which may resume, switch to delete mode, or
	''' clean up and close.
	''' </summary>
	Sub nextRecord()
		
		Dim colUpdateItems As New CalBase.CItems
		Dim objDeleteItem As CalBase.CItem
		Dim oResults As CalConnector.IConnectorResults = Nothing
		Dim nNow As Integer
		
		
		' Lets a pending cancel click run so that mbCancel is already set when it is checked
		' below.
		System.Windows.Forms.Application.DoEvents()
		
		Timer1.Enabled = False
		
		If mbCancel = True Then GoTo PROC_KILL
		
		If mbDelete = True Then
			If mcolCreatetApps.Count <= 0 Then GoTo PROC_KILL
		Else
			If mcolCItems.Count <= 0 Then GoTo PROC_KILL
		End If
		
		If mbDelete = False Then
			colUpdateItems.AddExistingItem(mcolCItems(1))
			mcolCItems.Remove(1)
		Else
			objDeleteItem = mcolCreatetApps(1)
			' In delete mode the item is re-marked for deletion before going through the same
			' Update call.
			objDeleteItem.SyncAction = CalBase.CItem.CItemActionsStatus.syncaDelete_to_master
			colUpdateItems.AddExistingItem(objDeleteItem)
			mcolCreatetApps.Remove(1)
		End If
		
		
		' On error the result texts are shown and the item is not recorded as created. The counter
		' still advances, so that item is not tried again.
		If mobjSlaveConnector.Update(colUpdateItems, oResults) = CalConnector.ICalEnums.connectorStatus.connStatError Then
			Call DisplayBugs(oResults.Texts)
		Else
			If mbDelete = False Then
				mcolCreatetApps.AddExistingItem(colUpdateItems(1))
			End If
		End If
		
		mlRCount = mlRCount + 1
		
		' The estimate needs more than 10 records in total and a maximum above 10. It is elapsed
		' seconds divided by records in this span, times records left. E.g. 20 s for 12 records
		' with maximum 60 gives 20 / 12 * 48 = 80. A later 60 averages with it to (80 + 60) / 2 =
		' 70.
		If mlRCount > 10 And ProgressBar1.Maximum > 10 And (mlDone = 0 Or mlDone > 10) Then
			nNow = CInt(Math.Round(DateAndTime.Timer, 0))
			If mlSec = 0 Then
				mlSec = CInt(Math.Round((nNow - mlTStart) / (mlRCount - mlDone) * (ProgressBar1.Maximum - mlRCount), 0))
			Else
				mlSec = CInt(Math.Round((mlSec + (nNow - mlTStart) / (mlRCount - mlDone) * (ProgressBar1.Maximum - mlRCount)) / 2, 0))
			End If
			If Not mbDelete Then
				Info.Text = sapText(HelpContextID + TXT_GET_HDAYS, cobYear.Text)
			Else
				Info.Text = sapText(HelpContextID + TXT_DELETING)
			End If
			Info.Text = Info.Text & vbCr & sapText(HelpContextID + TXT_TIME_LEFT, CStr(mlSec))
			Info.Refresh()
			mlTlast = nNow
		End If
		
		ProgressBar1.Value = mlRCount
		
		
		
		Timer1.Enabled = True
		Exit Sub
		
' Reached on cancel or when the active queue is empty.
PROC_KILL: 
		
		' The question is asked only when a transfer was cancelled with entries still queued.
		' Answering No resumes with a new timing span, and mlDone makes the estimate count only
		' the records done after resuming.
		If (mbDelete = False) And (mcolCItems.Count > 0) Then
			If MsgBox(sapText(HelpContextID + TXT_CANCEL_ASK), MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.No Then
				mlTStart = CInt(DateAndTime.Timer)
				mlDone = mlRCount
				mbCancel = False
				Timer1.Enabled = True
				Exit Sub
			Else
				If mcolCreatetApps.Count > 0 Then
					' Choosing deletion switches to delete mode with progress reset to the number
					' of created entries. Declining falls through to the cleanup below.
					If MsgBox(sapText(HelpContextID + TXT_DELETE_ASK), MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
						mbDelete = True
						mbCancel = False
						Info.Text = sapText(HelpContextID + TXT_DELETING)
						Info.Refresh()
						
						ProgressBar1.Minimum = 0
						ProgressBar1.Value = 0
						ProgressBar1.Maximum = mcolCreatetApps.Count
						ProgressBar1.Visible = True
						
						mlRCount = 0
						mlDone = 0
						mlSec = 0
						
						mlTStart = CInt(DateAndTime.Timer)
						Timer1.Enabled = True
						Cursor = mcurDefault
						Exit Sub
					End If
				End If
			End If
		End If
		
		' Final cleanup resets the controls and closes the dialog; a finished delete pass also
		' ends here.
		mcolCItems = Nothing
		mcolCreatetApps = Nothing
		mbStart = False
		PictureBox1.Visible = False
		
		cmbAbbruch.Enabled = True
		prop(True)
		Check1.Enabled = True
		Check2.Enabled = True
		Cursor = mcurDefault
		ProgressBar1.Visible = False
		
		ProgressBar1.Value = 0
		Info.Text = ""
		Info.Refresh()
		
		Me.Close()
		
	End Sub
End Class
