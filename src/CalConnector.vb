Namespace Global.CalConnector

	Public Interface ICalEnums
		Enum connectorStatus
			connStatOK
			connStatError
		End Enum

		Enum connectorRange
			connRangeAll
			connRangeDates
			connRangeHoliday
		End Enum
	End Interface

	''' <summary>
	''' A calendar that the sync and the holiday dialog read and write.
	''' </summary>
	Public Interface ICalendarConnector
		Property Logon As String
		Function GetCalendar(ByRef Calendar As CalBase.Calendar) As ICalEnums.connectorStatus
		Function GetAppts(ByRef CItems As CalBase.CItems, ByVal Range As ICalEnums.connectorRange, ByVal dateFrom As Date, ByVal dateTo As Date) As ICalEnums.connectorStatus
		Function Update(ByVal CItems As CalBase.CItems, ByRef Results As IConnectorResults) As ICalEnums.connectorStatus
	End Interface

	''' <summary>
	''' The texts of the items that an Update could not apply.
	''' </summary>
	Public Interface IConnectorResults
		ReadOnly Property Texts As Collection
	End Interface

	Public Class ConnectorResults
		Implements IConnectorResults

		Public ReadOnly Property Texts As New Collection Implements IConnectorResults.Texts
	End Class
End Namespace
