' Stand-in for the SAP R/3 calendar connector: the R/3 system can't run here. It is a calendar
' file in the format of CalCFile.Connector, named by Logon, that must exist. Holidays and free days
' are its entries whose Subject is text 4140 or 4141.
Namespace Global.CalCR3
	Public Class Connector
		Inherits CalCFile.Connector

		Public Overrides Function GetCalendar(ByRef Calendar As CalBase.Calendar) As CalConnector.ICalEnums.connectorStatus
			If Not File.Exists(Logon) Then Return CalConnector.ICalEnums.connectorStatus.connStatError
			Return MyBase.GetCalendar(Calendar)
		End Function

		''' <summary>
		''' connRangeHoliday gives only the holidays and free days, the other ranges only the rest.
		''' </summary>
		Public Overrides Function GetAppts(ByRef CItems As CalBase.CItems, ByVal Range As CalConnector.ICalEnums.connectorRange, ByVal dateFrom As Date, ByVal dateTo As Date) As CalConnector.ICalEnums.connectorStatus
			Dim colItems As CalBase.CItems = Nothing
			GetAppts = MyBase.GetAppts(colItems, Range, dateFrom, dateTo)
			CItems = New CalBase.CItems
			If GetAppts = CalConnector.ICalEnums.connectorStatus.connStatError Then Exit Function
			For Each objItem As CalBase.CItem In colItems
				If (objItem.Subject = CalBase.sapText(4140) Or objItem.Subject = CalBase.sapText(4141)) = (Range = CalConnector.ICalEnums.connectorRange.connRangeHoliday) Then
					CItems.AddExistingItem(objItem)
				End If
			Next
		End Function
	End Class
End Namespace
