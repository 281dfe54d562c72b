' Runs one calendar synchronization from a small dialog, or only shows the help file and closes
' when ShowHelpOnly is set. On load it builds a CalSync.Sync, fills it with settings and writes a
' description of the sync direction and task into Info. Start, either clicked or triggered by
' StartImmediate, shows the progress bar and enables tmrStart. The timer counts down the start
' delay and then calls SynchonizeAsynchron. The sync reports its progress back through MakeVisual
' events, and mbCancel carries a Cancel request from the button to the sync object.
Option Strict Off
Option Explicit On
Imports CalSync


Friend Class frmSAPSyncInter
	Inherits System.Windows.Forms.Form
	
	Const CLASS_NAME As String = "frmSAPSyncInter"
	
	''' <summary>
	''' Text ids are HelpContextID plus these offsets, e.g. 4100 + 20 = 4120 for the calendar-open
	''' message.
	''' </summary>
	Const TXT_KAL_OPEN As Short = 20
	
	Const TXT_APPS_CHECK As Short = 21
	
	Const TXT_APPS_UPDATE As Short = 22
	
	Const TXT_SYNC_WILLBECANCELED As Short = 23
	
	Const TXT_SYNC_CANCELED As Short = 24
	
	''' <summary>
	''' Remaining tmrStart ticks before the sync starts; StartDelay 3 stores 30.
	''' </summary>
	Private mlngStartDelay As Integer
	Private mbStartImmediate As Boolean
	''' <summary>
	''' Set only by cmbAbbruch while running; read by the timer and copied into objSync.Cancel on
	''' every MakeVisual event.
	''' </summary>
	Private mbCancel As Boolean
	
	Private mbShowHelpOnly As Boolean
	
	Private mstrInfoCaption As String
	Private mintFormTextOffset As Integer
	Private bRunning As Boolean
	
	Private HelpContextID As Integer = 4100
	
	Private WithEvents objSync As CalSync.Sync
	
	Public WriteOnly Property StartDelay() As Integer
		Set(ByVal Value As Integer)
			mlngStartDelay = Value * 10
		End Set
	End Property
	
	Public WriteOnly Property StartImmediate() As Boolean
		Set(ByVal Value As Boolean)
			mbStartImmediate = Value
		End Set
	End Property
	
	Public WriteOnly Property ShowHelpOnly() As Boolean
		Set(ByVal Value As Boolean)
			mbShowHelpOnly = Value
		End Set
	End Property
	
	Private Sub InitializeForm() Handles Me.Load
		' Base for the Info texts: 4100 + 10 = 4110, so LoadProperties uses ids 4111 to 4114.
		mintFormTextOffset = HelpContextID + 10
		If mbShowHelpOnly Then
			Call CalBase.utils.ShowHelpFile(Nothing, CalBase.ErrorHandler.sapText(1150))
			Me.Close()
		Else
			cmbStart.Enabled = True
			cmbAbbruch.Enabled = True
			bRunning = False
			ProgressBar1.Visible = False
			If objSync Is Nothing Then
				objSync = New CalSync.Sync
			End If
			Call LoadINI()
			objSync.Verbose = True
			objSync.User = mstrUser
			objSync.Profile = mstrProfile
			objSync.R3Simulation = mbSimulation
			objSync.OnlineRecurrSync = mbOnlineRecurrSync
			' A blank or whitespace-only path falls back to the user's local application data
			' folder; FileDir below does the same.
			If Len(Trim(mstrHistory)) = 0 Then
				mstrHistory = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
			End If
			objSync.HistoryFile = mstrHistory
			If Len(Trim(mstrFileDir)) = 0 Then
				mstrFileDir = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
			End If
			objSync.FileDir = mstrFileDir
			' Must come after objSync is configured and mintFormTextOffset is set, because it
			' reads both.
			Call LoadProperties()
			
			If mbStartImmediate Then 'starten
				Call cmbStart_Click(cmbStart, New System.EventArgs())
			Else
				cmbStart.Visible = True
			End If
		End If
	End Sub
	
	Public Sub LoadProperties()
	Call Me.objSync.LoadProperties("", False)
		' Calendar names are text 1010 plus the type, e.g. type 2 gives 1012. Text 4111 takes the
		' source calendar first, so the two directions swap the arguments. Any other direction
		' uses 4112.
		Select Case objSync.Direction
			Case CalSyncProperties.Properties.csyncDirection.csyncMasterToSlave
				Info.Text = CalBase.ErrorHandler.sapText(mintFormTextOffset + 1, CalBase.ErrorHandler.sapText(1010 + objSync.MasterType), CalBase.ErrorHandler.sapText(1010 + objSync.SlaveType)) & vbCrLf
			Case CalSyncProperties.Properties.csyncDirection.csyncSlaveToMaster
				Info.Text = CalBase.ErrorHandler.sapText(mintFormTextOffset + 1, CalBase.ErrorHandler.sapText(1010 + objSync.SlaveType), CalBase.ErrorHandler.sapText(1010 + objSync.MasterType)) & vbCrLf
			Case Else
				Info.Text = CalBase.ErrorHandler.sapText(mintFormTextOffset + 2, CalBase.ErrorHandler.sapText(1010 + objSync.MasterType), CalBase.ErrorHandler.sapText(1010 + objSync.SlaveType)) & vbCrLf
		End Select
		Select Case objSync.ToDo
			Case 1
				Info.Text = Info.Text & CalBase.ErrorHandler.sapText(mintFormTextOffset + 3)
			Case 4
				Info.Text = Info.Text & CalBase.ErrorHandler.sapText(mintFormTextOffset + 4, objSync.RangeFrom, objSync.RangeTo) & vbCrLf
		End Select
		mstrInfoCaption = Info.Text
	End Sub
	
	Private Sub frmSAPSyncInter_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		objSync = Nothing
	End Sub
	
	Private Sub objSync_MakeVisual(ByRef strInfo As String, ByVal vObj As Object) Handles objSync.MakeVisual
		' Cancel reaches the sync only through this line, so a request takes effect with the next
		' event the sync raises.
		objSync.Cancel = mbCancel
		Select Case strInfo
			Case "startm"
				ProgressBar1.Value = 10
				SyncInfo.Text = CalBase.ErrorHandler.sapText(HelpContextID + TXT_KAL_OPEN, CalBase.ErrorHandler.sapText(1010 + objSync.MasterType))
				SyncInfo.Refresh()
			Case "openm"
				ProgressBar1.Value = 20
			Case "starts"
				ProgressBar1.Value = 30
				SyncInfo.Text = CalBase.ErrorHandler.sapText(HelpContextID + TXT_KAL_OPEN, CalBase.ErrorHandler.sapText(1010 + objSync.SlaveType))
				SyncInfo.Refresh()
			Case "opens"
				ProgressBar1.Value = 40
				SyncInfo.Text = CalBase.ErrorHandler.sapText(HelpContextID + TXT_APPS_CHECK)
				SyncInfo.Refresh()
			Case "syncreadm"
				'nothing
			Case "syncreads"
				' Each step raises the bar only if it has not passed the step before, so
				' repeated events never move the bar backwards.
				If ProgressBar1.Value <= 40 Then
					ProgressBar1.Value = 50
				End If
			Case "useractiondone"
				If ProgressBar1.Value <= 50 Then
					ProgressBar1.Value = 60
				End If
				SyncInfo.Text = CalBase.ErrorHandler.sapText(HelpContextID + TXT_APPS_UPDATE)
				Me.Refresh()
			Case "updatestarts"
				' Once updates begin, a sync that disallows cancelling also hides the Cancel
				' button.
				If objSync.CancelAllowed = False Then
					cmbAbbruch.Enabled = False
					cmbAbbruch.Visible = False
				End If
			Case "OneUpdateDone"
				'NOP
			Case "updates"
				If ProgressBar1.Value <= 60 Then
					ProgressBar1.Value = 70
				End If
			Case "updatestartm"
				'NOP
			Case "updatem"
				If ProgressBar1.Value <= 70 Then
					ProgressBar1.Value = 80
				End If
			Case "synckeysm"
				'NOP
			Case "synckeyss"
				If ProgressBar1.Value <= 80 Then
					ProgressBar1.Value = 90
				End If
			Case "updatehis"
				ProgressBar1.Value = 100
			Case "finished"
				ProgressBar1.Value = 100
				Me.Refresh()
				' Errors are shown before closing. Exit Sub skips the cancelled message below.
				If Not objSync.SynchronizeErrors Is Nothing Then
					Call DisplayBugs(objSync.SynchronizeErrors)
				End If
				Me.Close()
				Exit Sub
		End Select
		' After any other step, a pending cancel overwrites the status text.
		If mbCancel = True Then
			SyncInfo.Text = CalBase.ErrorHandler.sapText(HelpContextID + TXT_SYNC_CANCELED)
			SyncInfo.Refresh()
		End If
	End Sub
	
	Private Sub cmbAbbruch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbAbbruch.Click
		' Before Start has been clicked this just closes. Afterwards it only flags the request.
		If bRunning Then
			mbCancel = True
			SyncInfo.Text = CalBase.ErrorHandler.sapText(HelpContextID + TXT_SYNC_WILLBECANCELED)
			SyncInfo.Refresh()
		Else
			Me.Close()
		End If
	End Sub
	
	Private Sub cmbStart_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbStart.Click
		' Any error here is reported through sapError with the class and method names.
		On Error GoTo error1
		
		cmbStart.Enabled = False
		cmbAbbruch.Enabled = True
		bRunning = True
		PictureBox1.Visible = True
		' The click does not start the sync. tmrStart does that once the delay has run out.
		tmrStart.Enabled = True
		ProgressBar1.Visible = True
		ProgressBar1.Maximum = 100
		ProgressBar1.Minimum = 0
		ProgressBar1.Value = 0
		
		Exit Sub 'Nur für die ErrBehandlung notwenig
error1: 
		Call CalBase.ErrorHandler.sapError(CLASS_NAME, "cmbStart_Click", Nothing, Nothing, False, Nothing, False)
	End Sub
	
	Private Sub tmrStart_Tick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles tmrStart.Tick
		
		' Each tick takes one off the delay. At zero the timer disables itself, so the sync starts
		' only once.
		If mlngStartDelay > 0 Then
			mlngStartDelay = mlngStartDelay - 1
		Else
			tmrStart.Enabled = False
			' A Cancel clicked during the start delay closes the form before the sync starts.
			If mbCancel = True Then
				Me.Close()
				Exit Sub
			End If
			mbCancel = False
			If Not objSync Is Nothing Then
				objSync.Cancel = False
				' Returns before the sync finishes. Progress and the final close arrive through
				' objSync_MakeVisual.
				Call objSync.SynchonizeAsynchron()
			Else
				MsgBox("frmOverView: sync object could not be initialised")
			End If
		End If
		
	End Sub
End Class
