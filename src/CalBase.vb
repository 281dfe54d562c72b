Namespace Global.CalBase

	''' <summary>
	''' The texts of the embedded text table and the handling of errors.
	''' </summary>
	Public Module ErrorHandler

		Private mcolTexts As Dictionary(Of Integer, String)

		''' <summary>
		''' The text with that id, {0}, {1} filled from args. An id not in the table gives the id.
		''' </summary>
		Public Function sapText(ByVal lngId As Integer, ByVal ParamArray args() As Object) As String
			If mcolTexts Is Nothing Then
				mcolTexts = New Dictionary(Of Integer, String)
				Using reader As New StreamReader(Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("Texts.txt"))
					Do While reader.Peek() >= 0
						Dim strFields() As String = Split(reader.ReadLine(), vbTab, 2)
						mcolTexts(CInt(strFields(0))) = strFields(1)
					Loop
				End Using
			End If
			Dim strText As String = Nothing
			If Not mcolTexts.TryGetValue(lngId, strText) Then Return CStr(lngId)
			If args.Length > 0 Then strText = String.Format(strText, args)
			Return strText
		End Function

		''' <summary>
		''' Logs an error and shows it where bShow is True. A numeric code is shown as its text,
		''' else vDetail or the description of the last error.
		''' </summary>
		Public Sub sapError(ByVal strClass As String, ByVal strProc As String, ByVal vDetail As Object, ByVal vCode As Object, ByVal bShow As Boolean, ByVal vParam As Object, ByVal bUser As Boolean)
			Dim strText As String
			If IsNumeric(vCode) Then
				strText = sapText(CInt(vCode))
			ElseIf vDetail Is Nothing Then
				strText = Err.Description
			Else
				strText = CStr(vDetail)
			End If
			utils.Log("error: " & strText, strClass, strProc)
			If bShow Then MsgBox(strText, MsgBoxStyle.Exclamation)
		End Sub

		Public Sub sapError(ByVal ex As Exception, ByVal strClass As String, ByVal strProc As String, ByVal vCode As Object, ByVal bShow As Boolean, ByVal vParam As Object, ByVal bUser As Boolean)
			sapError(strClass, strProc, ex.Message, vCode, bShow, vParam, bUser)
		End Sub
	End Module

	Public Module utils

		Public Const DATE_FORMAT As String = "yyyy-MM-dd HH:mm"
		Private Const INI_FILE As String = "SyncCl.ini"
		Private ReadOnly mobjLogLock As New Object

		''' <summary>
		''' Appends a dated line to SyncCl.log in the current folder.
		''' </summary>
		Public Sub Log(ByVal strText As String, ByVal strClass As String, ByVal strProc As String)
			SyncLock mobjLogLock
				File.AppendAllText("SyncCl.log", Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & strClass & "." & strProc & ": " & strText & vbCrLf)
			End SyncLock
		End Sub

		''' <summary>
		''' Shows the help file that stands beside the program.
		''' </summary>
		Public Sub ShowHelpFile(ByVal objOwner As Control, ByVal strFile As String)
			Help.ShowHelp(objOwner, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, strFile))
		End Sub

		''' <summary>
		''' False turns the dates of the items from UTC to local time, True from local time to UTC.
		''' </summary>
		Public Sub ConvertCItemsDate(ByVal colItems As CItems, ByVal bToUtc As Boolean)
			For Each objItem As CItem In colItems
				If bToUtc Then
					objItem.Start = Date.SpecifyKind(objItem.Start, DateTimeKind.Local).ToUniversalTime()
					objItem.End = Date.SpecifyKind(objItem.End, DateTimeKind.Local).ToUniversalTime()
				Else
					objItem.Start = Date.SpecifyKind(objItem.Start, DateTimeKind.Utc).ToLocalTime()
					objItem.End = Date.SpecifyKind(objItem.End, DateTimeKind.Utc).ToLocalTime()
				End If
			Next
		End Sub

		''' <summary>
		''' Start, End and Subject of an item, as calendar files and the history hold them.
		''' </summary>
		Public Function ItemText(ByVal objItem As CItem) As String
			Return Format(objItem.Start, DATE_FORMAT) & vbTab & Format(objItem.End, DATE_FORMAT) & vbTab & objItem.Subject
		End Function

		''' <summary>
		''' The keys of a section of SyncCl.ini, or Nothing when the section is missing.
		''' </summary>
		Public Function ReadINI(ByVal strSection As String) As Dictionary(Of String, String)
			Dim strCurrent As String = Nothing
			Dim colValues As Dictionary(Of String, String) = Nothing
			If Not File.Exists(INI_FILE) Then Return Nothing
			For Each strLine As String In File.ReadAllLines(INI_FILE)
				strLine = Trim(strLine)
				If strLine.StartsWith("[") Then
					strCurrent = strLine
					If strCurrent = "[" & strSection & "]" Then colValues = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
				ElseIf strCurrent = "[" & strSection & "]" And InStr(strLine, "=") > 0 Then
					colValues(Trim(Split(strLine, "=", 2)(0))) = Trim(Split(strLine, "=", 2)(1))
				End If
			Next
			Return colValues
		End Function

		''' <summary>
		''' Writes a section of SyncCl.ini anew and keeps the other sections.
		''' </summary>
		Public Sub WriteINI(ByVal strSection As String, ByVal colValues As Dictionary(Of String, String))
			Dim colLines As New List(Of String)
			Dim strCurrent As String = Nothing
			If File.Exists(INI_FILE) Then
				For Each strLine As String In File.ReadAllLines(INI_FILE)
					If Trim(strLine).StartsWith("[") Then strCurrent = Trim(strLine)
					If strCurrent <> "[" & strSection & "]" Then colLines.Add(strLine)
				Next
			End If
			colLines.Add("[" & strSection & "]")
			For Each objValue As KeyValuePair(Of String, String) In colValues
				colLines.Add(objValue.Key & "=" & objValue.Value)
			Next
			File.WriteAllLines(INI_FILE, colLines)
		End Sub

		''' <summary>
		''' A dialog with the control above OK and Cancel. True when it is closed with OK.
		''' </summary>
		Public Function ShowOkCancel(ByVal strTitle As String, ByVal objControl As Control) As Boolean
			Using frm As New Form, cmdOK As New Button, cmdCancel As New Button
				frm.Text = strTitle
				frm.ClientSize = New Size(400, 360)
				frm.FormBorderStyle = FormBorderStyle.FixedDialog
				frm.MaximizeBox = False
				frm.MinimizeBox = False
				frm.StartPosition = FormStartPosition.CenterScreen
				objControl.SetBounds(8, 8, 384, 308)
				cmdOK.Text = "OK"
				cmdOK.DialogResult = DialogResult.OK
				cmdOK.SetBounds(232, 324, 75, 28)
				cmdCancel.Text = "Cancel"
				cmdCancel.DialogResult = DialogResult.Cancel
				cmdCancel.SetBounds(316, 324, 75, 28)
				frm.Controls.AddRange(New Control() {objControl, cmdOK, cmdCancel})
				frm.AcceptButton = cmdOK
				frm.CancelButton = cmdCancel
				Return frm.ShowDialog() = DialogResult.OK
			End Using
		End Function
	End Module

	Public Class CItem
		Public Enum CItemActionsStatus
			syncaNone
			syncaTransfer_to_slave
			syncaTransfer_to_master
			syncaUpdate_to_slave
			syncaUpdate_to_master
			syncaDelete_to_slave
			syncaDelete_to_master
		End Enum

		Public Property Key As String
		Public Property Start As Date
		Public Property [End] As Date
		Public Property Subject As String
		Public Property SyncAction As CItemActionsStatus
	End Class

	''' <summary>
	''' A list of CItem, counted from 1.
	''' </summary>
	Public Class CItems
		Implements IEnumerable

		Private mcolItems As New List(Of CItem)

		Default Public ReadOnly Property Item(ByVal i As Integer) As CItem
			Get
				Return mcolItems(i - 1)
			End Get
		End Property

		Public ReadOnly Property Count() As Integer
			Get
				Return mcolItems.Count
			End Get
		End Property

		Public Sub Remove(ByVal i As Integer)
			mcolItems.RemoveAt(i - 1)
		End Sub

		Public Sub AddExistingItem(ByVal objItem As CItem)
			mcolItems.Add(objItem)
		End Sub

		Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
			Return mcolItems.GetEnumerator()
		End Function
	End Class

	Public Class Calendar
		''' <summary>The name of each type is text 1010 plus the type.</summary>
		Public Enum calendarType
			calAKR3 = 1
			calAKOutlook = 2
			calAKFile = 6
		End Enum
	End Class
End Namespace
