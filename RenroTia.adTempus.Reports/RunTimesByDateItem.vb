Imports RenroTia.adTempus.Shared

Public Class RunTimesByDateItem

	''' <summary>
	''' Zeitpunkt der den Ausführungsbeginn repräsentiert.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property ExecutionDateTime() As Date

	''' <summary>
	''' Tag der Ausführung.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property ExecutionDate() As Date
		Get
			' Drops the time of day, so all runs started on one calendar day give the same
			' date, e.g. 08:15 and 23:59.
			Return ExecutionDateTime.Date
		End Get
	End Property

	''' <summary>
	''' Detailinformation für einen Job.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property JobInformation() As JobExecutionTimes

End Class
