Namespace Global.CalSyncProperties

	''' <summary>
	''' The settings of a profile, stored in section [User.Profile] of SyncCl.ini.
	''' </summary>
	Public Class Properties

		Public Enum csyncDirection
			csyncBothWays = 0
			csyncMasterToSlave = 1
			csyncSlaveToMaster = 2
		End Enum

		<Browsable(False)> Public Property User As String
		<Browsable(False)> Public Property Profile As String
		Public Property MasterType As CalBase.Calendar.calendarType
		Public Property SlaveType As CalBase.Calendar.calendarType
		''' <summary>The logon of the master; for a file calendar its path.</summary>
		Public Property MasterProfile As String
		Public Property SlaveProfile As String
		Public Property Direction As csyncDirection
		''' <summary>1: all appointments, 4: those from RangeFrom to RangeTo.</summary>
		Public Property ToDo As Integer
		Public Property RangeFrom As Date
		Public Property RangeTo As Date
		Public Property CancelAllowed As Boolean

		Private ReadOnly Property Stored() As PropertyDescriptorCollection
			Get
				Return TypeDescriptor.GetProperties(Me, New Attribute() {BrowsableAttribute.Yes})
			End Get
		End Property

		''' <summary>
		''' Reads the section of User and Profile; False when it is missing.
		''' </summary>
		Public Function load() As Boolean
			Dim colValues As Dictionary(Of String, String) = CalBase.utils.ReadINI(User & "." & Profile)
			If colValues Is Nothing Then Return False
			For Each objProperty As PropertyDescriptor In Stored
				If colValues.ContainsKey(objProperty.Name) Then
					objProperty.SetValue(Me, objProperty.Converter.ConvertFromInvariantString(colValues(objProperty.Name)))
				End If
			Next
			Return True
		End Function

		''' <summary>
		''' Shows the stored values in a dialog and writes them back on OK.
		''' </summary>
		Public Sub show()
			Dim colValues As New Dictionary(Of String, String)
			Dim grid As New PropertyGrid
			load()
			grid.SelectedObject = Me
			If CalBase.utils.ShowOkCancel(User & "." & Profile, grid) Then
				For Each objProperty As PropertyDescriptor In Stored
					colValues(objProperty.Name) = objProperty.Converter.ConvertToInvariantString(objProperty.GetValue(Me))
				Next
				CalBase.utils.WriteINI(User & "." & Profile, colValues)
			Else
				load()
			End If
		End Sub
	End Class
End Namespace
