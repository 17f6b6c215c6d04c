Public Class SecurityEntityReportBase

	''' <summary>
	''' Runs before derived constructors, so the binding source already exists.
	''' </summary>
	Public Sub New()

		' Dieser Aufruf ist für den Designer erforderlich.
		InitializeComponent()

	End Sub

End Class
