<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test runs in a new current folder, which holds SyncCl.ini, the calendar files, the
''' history and the log.
''' </summary>
Public Class SyncClTests
	Implements IDisposable

	''' <summary>
	''' Field initializers run before the constructor body, so this captures the caller's folder
	''' before New switches to the temporary one.
	''' </summary>
	Private ReadOnly mstrOldDir As String = Environment.CurrentDirectory

	Public Sub New()
		' Every test uses relative paths such as SyncCl.ini and r3.cal, so each one gets its own
		' empty folder; the current folder belongs to the whole process, which is why the assembly
		' runs tests one at a time.
		Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "SyncCl" & Guid.NewGuid().ToString("N"))).FullName
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Environment.CurrentDirectory = mstrOldDir
	End Sub

	''' <summary>User u, profile p: R/3 stand-in r3.cal as master, file calendar slave.cal as slave.</summary>
	Private Shared Sub WriteIni(ByVal strDirection As String, Optional ByVal strSimulation As String = "0")
		' Section SyncCl selects user u and profile p and points History and FileDir at the
		' current folder; section u.p pairs the master r3.cal with the slave slave.cal.
		File.WriteAllText("SyncCl.ini", String.Join(vbLf, "[SyncCl]", "User=u", "Profile=p", "Simulation=" & strSimulation, "History=.", "FileDir=.",
			"[u.p]", "MasterType=calAKR3", "SlaveType=calAKFile", "MasterProfile=r3.cal", "SlaveProfile=slave.cal", "Direction=" & strDirection, "ToDo=1", "CancelAllowed=True"))
	End Sub

	''' <summary>Entries given as "key yyyy-MM-dd subject".</summary>
	Private Shared Sub WriteCalendar(ByVal strFile As String, ByVal ParamArray strEntries() As String)
		' The limit of 3 keeps spaces inside the subject, so "f1 2026-12-24 Free day" becomes f1,
		' 2026-12-24 08:00, 2026-12-24 09:00 and Free day, separated by tabs.
		File.WriteAllLines(strFile, strEntries.Select(Function(s) Split(s, " ", 3)).Select(Function(f) f(0) & vbTab & f(1) & " 08:00" & vbTab & f(1) & " 09:00" & vbTab & f(2)))
	End Sub

	''' <summary>The entries of a calendar file as "yyyy-MM-dd subject", sorted.</summary>
	Private Shared Function Entries(ByVal strFile As String) As String
		' The key and end time are dropped and the start is cut to its date, so the result does
		' not depend on the keys a connector assigns or on line order.
		Return String.Join(", ", File.ReadAllLines(strFile).Select(Function(l) Split(l, vbTab)).Select(Function(f) Left(f(1), 10) & " " & f(3)).OrderBy(Function(s) s))
	End Function

	Private Shared Sub RunUntilClosed(ByVal frm As Form)
		' Messages are pumped for up to 30 seconds so the form can run its work and close itself;
		' the assert fails if it is still open.
		Dim dateEnd As Date = Now.AddSeconds(30)
		Do While Not frm.IsDisposed And Now < dateEnd
			Application.DoEvents()
			Thread.Sleep(10)
		Loop
		Assert.True(frm.IsDisposed)
	End Sub

	''' <summary>Runs a sync of u.p as the dialog sets it up; a Cancel is set at the step strCancelAt.</summary>
	Private Shared Function RunSync(ByVal colSteps As List(Of String), Optional ByVal bSimulation As Boolean = False, Optional ByVal strCancelAt As String = "") As CalSync.Sync
		Dim objSync As New CalSync.Sync With {.User = "u", .Profile = "p", .HistoryFile = ".", .FileDir = ".", .R3Simulation = bSimulation}
		Dim objDone As New ManualResetEvent(False)
		objSync.LoadProperties("", False)
		' Each step name is recorded in order, a Cancel is requested when the chosen step is
		' reported, and "finished" releases the wait.
		AddHandler objSync.MakeVisual, Sub(ByRef strInfo As String, vObj As Object)
										   colSteps.Add(strInfo)
										   If strInfo = strCancelAt Then objSync.Cancel = True
										   If strInfo = "finished" Then objDone.Set()
									   End Sub
		objSync.SynchonizeAsynchron()
		' The message loop keeps running while waiting; there is no timeout, so a sync that never
		' reports "finished" blocks the test.
		Do Until objDone.WaitOne(10)
			Application.DoEvents()
		Loop
		Assert.Equal("finished", colSteps.Last())
		Return objSync
	End Function

	<Fact>
	Public Sub PropertiesDialogWritesTheProfile()
		Dim frm As New frmGetEntCal
		Dim tmr As New Windows.Forms.Timer With {.Interval = 300}
		WriteIni("csyncBothWays")
		AddHandler tmr.Tick, Sub()
								 tmr.Stop()
								 Dim frmDialog As Form = Application.OpenForms(Application.OpenForms.Count - 1)
								 CType(frmDialog.Controls.OfType(Of PropertyGrid)().Single().SelectedObject, CalSyncProperties.Properties).ToDo = 4
								 frmDialog.DialogResult = DialogResult.OK
							 End Sub
		frm.Show()
		tmr.Start()
		frm.cmbProperties.PerformClick()
		frm.Close()
		Dim objProp As New CalSyncProperties.Properties With {.User = "u", .Profile = "p"}
		Assert.True(objProp.load())
		Assert.Equal(4, objProp.ToDo)
		Assert.Equal("slave.cal", objProp.SlaveProfile)
		objProp.Profile = "q"
		Assert.False(objProp.load())
	End Sub

	<Fact>
	Public Sub FileCalendarUpdatesByKey()
		Dim objConnector As New CalCFile.Connector With {.Logon = "c.cal"}
		Dim objCalendar As CalBase.Calendar = Nothing
		Dim colItems As New CalBase.CItems
		Dim objResults As CalConnector.IConnectorResults = Nothing
		' c.cal does not exist yet; the connector still reports OK and Update creates the file.
		Assert.Equal(CalConnector.ICalEnums.connectorStatus.connStatOK, objConnector.GetCalendar(objCalendar))
		For Each strSubject As String In {"a", "b"}
			colItems.AddExistingItem(New CalBase.CItem With {.Key = "x", .Start = #5/1/2026#, .End = #5/2/2026#, .Subject = strSubject, .SyncAction = CalBase.CItem.CItemActionsStatus.syncaTransfer_to_slave})
		Next
		Assert.Equal(CalConnector.ICalEnums.connectorStatus.connStatOK, objConnector.Update(colItems, objResults))
		' Both items were sent with key "x", yet they come back with different keys.
		Assert.NotEqual(colItems(1).Key, colItems(2).Key)
		colItems(1).Subject = "a2"
		colItems(1).SyncAction = CalBase.CItem.CItemActionsStatus.syncaUpdate_to_master
		colItems(2).SyncAction = CalBase.CItem.CItemActionsStatus.syncaDelete_to_slave
		colItems.AddExistingItem(New CalBase.CItem With {.Key = "missing", .Subject = "c", .SyncAction = CalBase.CItem.CItemActionsStatus.syncaDelete_to_master})
		' The deletion of key "missing" fails and makes the whole result an error with one text,
		' but the file shows the update to a2 and the deletion of the second item were still
		' applied.
		Assert.Equal(CalConnector.ICalEnums.connectorStatus.connStatError, objConnector.Update(colItems, objResults))
		Assert.Contains("missing", objResults.Texts(1))
		Assert.Equal(1, objResults.Texts.Count)
		Assert.Equal("2026-05-01 a2", Entries("c.cal"))
	End Sub

	<Fact>
	Public Sub FileCalendarReadsARange()
		Dim objConnector As New CalCFile.Connector With {.Logon = "c.cal"}
		Dim colItems As CalBase.CItems = Nothing
		WriteCalendar("c.cal", "k1 2026-04-30 a", "k2 2026-05-01 b", "k3 2026-05-31 c", "k4 2026-06-01 d")
		' The range includes both ends: 2026-05-01 and 2026-05-31 are returned, 2026-04-30 and
		' 2026-06-01 are not.
		objConnector.GetAppts(colItems, CalConnector.ICalEnums.connectorRange.connRangeDates, #5/1/2026#, #5/31/2026#)
		Assert.Equal("b c", String.Join(" ", colItems.Cast(Of CalBase.CItem)().Select(Function(o) o.Subject)))
		' connRangeAll ignores the dates and returns all 4 entries.
		objConnector.GetAppts(colItems, CalConnector.ICalEnums.connectorRange.connRangeAll, #5/1/2026#, #5/31/2026#)
		Assert.Equal(4, colItems.Count)
	End Sub

	<Theory>
	<InlineData(True, "2027-05-01 Holiday, 2027-12-24 Free day")>
	<InlineData(False, "2027-05-01 Holiday")>
	Public Sub HolidayDialogWritesTheYear(ByVal bFreedays As Boolean, ByVal strExpected As String)
		Dim frm As New frmGetEntCal
		WriteIni("csyncMasterToSlave")
		' Holidays and free days exist in 2026 and 2027, plus a meeting; only 2027 entries may
		' appear, free days only when Check2 is set, and the meeting in neither case.
		WriteCalendar("r3.cal", "h1 2026-05-01 Holiday", "f1 2026-12-24 Free day", "h2 2027-05-01 Holiday", "f2 2027-12-24 Free day", "a1 2027-03-03 Meeting")
		frm.Show()
		frm.cobYear.Text = "2027"
		frm.Check2.Checked = bFreedays
		frm.Check3.Checked = False
		frm.cmbStart.PerformClick()
		RunUntilClosed(frm)
		Assert.Equal(strExpected, Entries("slave.cal"))
	End Sub

	<Fact>
	Public Sub SyncDialogSyncsBothWays()
		Dim frm As New frmSAPSyncInter
		WriteIni("csyncBothWays")
		WriteCalendar("r3.cal", "m1 2026-05-01 Meeting", "h1 2026-05-02 Holiday")
		WriteCalendar("slave.cal", "s1 2026-05-03 Lunch")
		' Cancel is clicked before the one-second start delay runs out, so the form closes without
		' syncing and no history file appears.
		Dim frmCancelled As New frmSAPSyncInter With {.StartImmediate = True, .StartDelay = 1}
		frmCancelled.Show()
		frmCancelled.cmbAbbruch.PerformClick()
		RunUntilClosed(frmCancelled)
		Assert.False(File.Exists("u.p.his"))
		frm.StartImmediate = True
		frm.Show()
		RunUntilClosed(frm)
		' Lunch reaches the master and Meeting reaches the slave, but Holiday is not copied; the
		' two history lines match the two entries now held by both calendars.
		Assert.Equal("2026-05-01 Meeting, 2026-05-02 Holiday, 2026-05-03 Lunch", Entries("r3.cal"))
		Assert.Equal("2026-05-01 Meeting, 2026-05-03 Lunch", Entries("slave.cal"))
		Assert.Equal(2, File.ReadAllLines("u.p.his").Length)
	End Sub

	<Fact>
	Public Sub SyncAppliesChangesAndDeletionsOfTheLastRun()
		WriteIni("csyncBothWays")
		WriteCalendar("r3.cal", "m1 2026-05-01 Meeting", "m2 2026-05-02 Call")
		RunSync(New List(Of String))
		' Between runs the master subject changes and Call is removed from the slave; the next run
		' carries the new subject to the slave and the deletion to the master, leaving one history
		' line.
		File.WriteAllText("r3.cal", File.ReadAllText("r3.cal").Replace("Meeting", "Meeting moved"))
		File.WriteAllLines("slave.cal", File.ReadAllLines("slave.cal").Where(Function(l) Not l.EndsWith("Call")))
		Assert.Null(RunSync(New List(Of String)).SynchronizeErrors)
		Assert.Equal("2026-05-01 Meeting moved", Entries("r3.cal"))
		Assert.Equal("2026-05-01 Meeting moved", Entries("slave.cal"))
		Assert.Single(File.ReadAllLines("u.p.his"))
	End Sub

	<Theory>
	<InlineData("csyncMasterToSlave", False)>
	<InlineData("csyncBothWays", True)>
	Public Sub SyncWritesNothingToTheMaster(ByVal strDirection As String, ByVal bSimulation As Boolean)
		WriteIni(strDirection)
		WriteCalendar("r3.cal", "m1 2026-05-01 Meeting")
		WriteCalendar("slave.cal", "s1 2026-05-03 Lunch")
		' Whether by direction or by simulation, the master keeps only its own entry while the
		' slave still receives Meeting.
		RunSync(New List(Of String), bSimulation)
		Assert.Equal("2026-05-01 Meeting", Entries("r3.cal"))
		Assert.Equal("2026-05-01 Meeting, 2026-05-03 Lunch", Entries("slave.cal"))
	End Sub

	<Fact>
	Public Sub SyncCancelledBeforeTheUpdatesChangesNothing()
		Dim colSteps As New List(Of String)
		WriteIni("csyncBothWays")
		WriteCalendar("r3.cal", "m1 2026-05-01 Meeting")
		WriteCalendar("slave.cal", "s1 2026-05-03 Lunch")
		' A Cancel at "useractiondone" stops the run before "updatestarts", so neither calendar
		' changes and no history is written.
		RunSync(colSteps, False, "useractiondone")
		Assert.DoesNotContain("updatestarts", colSteps)
		Assert.Equal("2026-05-01 Meeting", Entries("r3.cal"))
		Assert.Equal("2026-05-03 Lunch", Entries("slave.cal"))
		Assert.False(File.Exists("u.p.his"))
	End Sub

	<Fact>
	Public Sub SyncWithAMissingMasterReportsIt()
		WriteIni("csyncBothWays")
		' No calendar files exist; the run ends with exactly one error and does not create the
		' slave file.
		Dim objSync As CalSync.Sync = RunSync(New List(Of String))
		Assert.Equal(1, objSync.SynchronizeErrors.Count)
		Assert.False(File.Exists("slave.cal"))
	End Sub
End Class
