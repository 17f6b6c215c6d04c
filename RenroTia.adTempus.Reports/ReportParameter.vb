Imports System.Collections.Generic

''' <summary>
''' Ein das Datenmodell von DevExpress repräsentierende Parameter. Hier wird codiert mitgegeben
''' welche Parameter einem DevExpress-Report übergeben werden sollen.
''' </summary>
''' <remarks></remarks>
Public Class ReportParameter

	''' <summary>
	''' Name des Parameters mit dem referenziert wird.
	''' </summary>
	''' <remarks></remarks>
	Public Name As String

	''' <summary>
	''' Der .NET-Datentyp des Parameters.
	''' </summary>
	''' <remarks></remarks>
	Public Type As Type

	''' <summary>
	''' Der aktuelle Wert des Parameters.
	''' </summary>
	''' <remarks></remarks>
	Public Value As Object

	''' <summary>
	''' Einfachen Klon des Parameters anlegen.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function Clone() As ReportParameter
		' Shallow copy: the clone refers to the same Type and Value objects, so changes inside
		' a mutable Value show in both.
		Return CType(MyBase.MemberwiseClone(), ReportParameter)
	End Function
End Class

''' <summary>
''' Eine Parameter-Auflistung.
''' </summary>
''' <remarks></remarks>
Public Class ReportParameterCollection
	Inherits Dictionary(Of String, ReportParameter)

	''' <summary>
	''' Initialisiert eine neue Instanz der Klasse <see cref="ReportParameterCollection" />.
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		' Names compare ordinally without case, so "Start" and "START" address the same
		' parameter.
		MyBase.New(StringComparer.OrdinalIgnoreCase)
	End Sub

	''' <summary>
	''' Hinzufügen eines Parameters.
	''' </summary>
	''' <param name="parameter">Der Parameter welcher hinzugefügt werden soll. Existiert ein Parameter mit dem selben Namen, wird er überschrieben.</param>
	''' <remarks></remarks>
	Public Overloads Sub Add(parameter As ReportParameter)
		' Indexer assignment replaces an existing entry instead of throwing like
		' Dictionary.Add. The key is the name at insertion time, and a name of Nothing throws.
		Me(parameter.Name) = parameter
	End Sub

	''' <summary>
	''' Hinzufügen eines Parameters durch Identifizierer und Type.
	''' </summary>
	''' <param name="parameterName">Name (Identifizierer) des Parameters.</param>
	''' <param name="parameterType">Type des Parameters.</param>
	''' <remarks></remarks>
	Public Overloads Sub Add(parameterName As String, parameterType As Type)
		Add(New ReportParameter() With {.Name = parameterName, .Type = parameterType})
	End Sub

	''' <summary>
	''' Setzen eines Parameterinhaltes des Parameters durch Name und neuen Wert.
	''' </summary>
	''' <param name="parameterName">Der Name des Parameters an dem der Inhalt gesetzt werden soll.</param>
	''' <param name="parameterValue">Das neue an den Parameter zu heftende Objekt.</param>
	''' <remarks></remarks>
	Public Sub SetValue(parameterName As String, parameterValue As Object)
		Dim param As ReportParameter = Nothing
		' Unknown names are ignored without error. The value is written into the stored
		' instance, so every holder of that parameter sees it.
		If MyBase.TryGetValue(parameterName, param) Then
			param.Value = parameterValue
		End If
	End Sub
End Class
