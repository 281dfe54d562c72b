Namespace Global.CalSyncConstants
	''' <summary>Error codes; the text table holds a message for each.</summary>
	Public Enum sapErrorCodes
		SAP_SLAVE_CAL_OPEN_FAILED = vbObjectError + 1513
		SAP_R3_GET_HOLIDAYS_FAILED = vbObjectError + 1514
		SAP_R3_MAPI_OBJECT_FAILED = vbObjectError + 1515
	End Enum
End Namespace
