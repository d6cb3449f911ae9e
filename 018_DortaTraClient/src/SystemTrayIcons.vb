' Exposes three system tray icons as shared read-only fields; the private constructor prevents
' instances.
Option Strict On
Option Explicit On

Public Class SystemTrayIcons

	Public Shared ReadOnly Normal As System.Drawing.Icon = Icons.SystemTrayStatusNormal
	Public Shared ReadOnly Alarm As System.Drawing.Icon = Icons.SystemTrayStatusAlarm
	Public Shared ReadOnly [Error] As System.Drawing.Icon = Icons.SystemTrayStatusError

	Private Sub New()
	End Sub

End Class
