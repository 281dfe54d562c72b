''' <summary>
''' The start of SyncCl and the settings of section [SyncCl] of SyncCl.ini.
''' </summary>
Module modMain

	Public mstrUser As String
	Public mstrProfile As String
	Public mbSimulation As Boolean
	Public mbOnlineRecurrSync As Boolean
	Public mstrHistory As String
	Public mstrFileDir As String
	Public mobjProp As New CalSyncProperties.Properties

	''' <summary>
	''' SyncCl.exe [/start] [/delay:N] [/help] opens the synchronisation dialog,
	''' SyncCl.exe /holidays the holiday dialog.
	''' </summary>
	Public Sub Main(ByVal args() As String)
		If Array.IndexOf(args, "/holidays") >= 0 Then
			Application.Run(New frmGetEntCal)
			Exit Sub
		End If
		Dim frm As New frmSAPSyncInter
		For Each strArg As String In args
			If strArg = "/start" Then frm.StartImmediate = True
			If strArg.StartsWith("/delay:") Then frm.StartDelay = CInt(Mid(strArg, 8))
			If strArg = "/help" Then frm.ShowHelpOnly = True
		Next
		Application.Run(frm)
	End Sub

	Public Sub LoadINI()
		Dim colValues As Dictionary(Of String, String) = CalBase.utils.ReadINI("SyncCl")
		Dim strValue As String = Nothing
		If colValues Is Nothing Then colValues = New Dictionary(Of String, String)
		colValues.TryGetValue("User", mstrUser)
		colValues.TryGetValue("Profile", mstrProfile)
		colValues.TryGetValue("History", mstrHistory)
		colValues.TryGetValue("FileDir", mstrFileDir)
		colValues.TryGetValue("Simulation", strValue)
		mbSimulation = Val(strValue) <> 0
		strValue = Nothing
		colValues.TryGetValue("OnlineRecurrSync", strValue)
		mbOnlineRecurrSync = Val(strValue) <> 0
	End Sub

	''' <summary>
	''' Shows the errors of a sync in one message box.
	''' </summary>
	Public Sub DisplayBugs(ByVal colErrors As Collection)
		Dim strText As String = ""
		For Each strError As String In colErrors
			strText = strText & strError & vbCrLf
		Next
		MsgBox(strText, MsgBoxStyle.Exclamation)
	End Sub
End Module
