' Stand-in for the Outlook calendar connector: Outlook can't run here. It is a calendar file in the
' format of CalCFile.Connector, named by Logon.
Namespace Global.CalCOutlook
	Public Class Connector
		Inherits CalCFile.Connector
	End Class
End Namespace
