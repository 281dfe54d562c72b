Namespace Global.CalCFile

	''' <summary>
	''' A calendar file, named by Logon: a line an entry, Key, Start, End and Subject split by tabs,
	''' the dates as yyyy-MM-dd HH:mm.
	''' </summary>
	Public Class Connector
		Implements CalConnector.ICalendarConnector

		Const CLASS_NAME As String = "CalCFile.Connector"

		Public Property Logon As String Implements CalConnector.ICalendarConnector.Logon

		''' <summary>
		''' Opens the file; a missing file is created.
		''' </summary>
		Public Overridable Function GetCalendar(ByRef Calendar As CalBase.Calendar) As CalConnector.ICalEnums.connectorStatus Implements CalConnector.ICalendarConnector.GetCalendar
			Try
				If Not File.Exists(Logon) Then File.WriteAllText(Logon, "")
				Calendar = New CalBase.Calendar
				Return CalConnector.ICalEnums.connectorStatus.connStatOK
			Catch ex As Exception
				CalBase.utils.Log(ex.Message, CLASS_NAME, "GetCalendar")
				Return CalConnector.ICalEnums.connectorStatus.connStatError
			End Try
		End Function

		''' <summary>
		''' connRangeAll gives every entry, the other ranges those starting from dateFrom to dateTo.
		''' </summary>
		Public Overridable Function GetAppts(ByRef CItems As CalBase.CItems, ByVal Range As CalConnector.ICalEnums.connectorRange, ByVal dateFrom As Date, ByVal dateTo As Date) As CalConnector.ICalEnums.connectorStatus Implements CalConnector.ICalendarConnector.GetAppts
			Try
				CItems = New CalBase.CItems
				For Each objItem As CalBase.CItem In ReadItems()
					If Range = CalConnector.ICalEnums.connectorRange.connRangeAll OrElse (objItem.Start.Date >= dateFrom.Date And objItem.Start.Date <= dateTo.Date) Then
						CItems.AddExistingItem(objItem)
					End If
				Next
				Return CalConnector.ICalEnums.connectorStatus.connStatOK
			Catch ex As Exception
				CalBase.utils.Log(ex.Message, CLASS_NAME, "GetAppts")
				Return CalConnector.ICalEnums.connectorStatus.connStatError
			End Try
		End Function

		''' <summary>
		''' Applies the SyncAction of each item to this file: a transfer adds the item under a new
		''' Key, an update replaces the entry with its Key, a delete removes it. A Key not found goes
		''' into Results and makes the call return connStatError.
		''' </summary>
		Public Function Update(ByVal CItems As CalBase.CItems, ByRef Results As CalConnector.IConnectorResults) As CalConnector.ICalEnums.connectorStatus Implements CalConnector.ICalendarConnector.Update
			Dim colItems As CalBase.CItems = ReadItems()
			Dim objResults As New CalConnector.ConnectorResults
			Dim i As Integer
			Results = objResults
			For Each objItem As CalBase.CItem In CItems
				Select Case objItem.SyncAction
					Case CalBase.CItem.CItemActionsStatus.syncaTransfer_to_slave, CalBase.CItem.CItemActionsStatus.syncaTransfer_to_master
						objItem.Key = Guid.NewGuid().ToString("N")
						colItems.AddExistingItem(objItem)
					Case CalBase.CItem.CItemActionsStatus.syncaNone
					Case Else
						i = colItems.Count
						Do While i > 0 AndAlso colItems(i).Key <> objItem.Key
							i = i - 1
						Loop
						If i = 0 Then
							objResults.Texts.Add(objItem.Key & ": " & Format(objItem.Start, CalBase.utils.DATE_FORMAT) & " " & objItem.Subject)
						Else
							colItems.Remove(i)
							' An update, not a delete: the item takes the place of the entry.
							If objItem.SyncAction <= CalBase.CItem.CItemActionsStatus.syncaUpdate_to_master Then colItems.AddExistingItem(objItem)
						End If
				End Select
			Next
			Dim colLines As New List(Of String)
			For Each objItem As CalBase.CItem In colItems
				colLines.Add(objItem.Key & vbTab & CalBase.utils.ItemText(objItem))
			Next
			File.WriteAllLines(Logon, colLines)
			If objResults.Texts.Count > 0 Then Return CalConnector.ICalEnums.connectorStatus.connStatError
			Return CalConnector.ICalEnums.connectorStatus.connStatOK
		End Function

		Private Function ReadItems() As CalBase.CItems
			ReadItems = New CalBase.CItems
			For Each strLine As String In File.ReadAllLines(Logon)
				Dim strFields() As String = Split(strLine, vbTab, 4)
				If strFields.Length = 4 Then
					Dim objItem As New CalBase.CItem
					objItem.Key = strFields(0)
					objItem.Start = Date.ParseExact(strFields(1), CalBase.utils.DATE_FORMAT, Globalization.CultureInfo.InvariantCulture)
					objItem.End = Date.ParseExact(strFields(2), CalBase.utils.DATE_FORMAT, Globalization.CultureInfo.InvariantCulture)
					objItem.Subject = strFields(3)
					ReadItems.AddExistingItem(objItem)
				End If
			Next
		End Function
	End Class
End Namespace
