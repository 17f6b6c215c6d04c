Imports System.IO
Imports DevExpress.XtraReports.UI
Imports RenroTia.adTempus.Shared
Imports System.Text
Imports System.Runtime.Serialization

''' <summary>
''' Basisinformationen zur Definition eines Reports. Dazu zählen vor allem Titel und Ausgabelayout sowie
''' ein eindeutiger Identifizierer
''' </summary>
<DataContract()>
Public Class ReportDefinition

	Sub New(newReportID As String, newReportName As String, newReportDescription As String, newReportDataProvider As String)
		ReportID = newReportID
		ReportName = newReportName
		ReportDescription = newReportDescription
		ReportDataProviderID = newReportDataProvider
	End Sub

	''' <summary>
	''' Same as the four-argument constructor, but also sets the creator used when neither a
	''' layout file nor a stored layout exists.
	''' </summary>
	Sub New(newReportID As String, newReportName As String, newReportDescription As String, newReportDataProvider As String, creator As ReportCreatorDelegate)
		ReportID = newReportID
		ReportName = newReportName
		ReportDescription = newReportDescription
		ReportDataProviderID = newReportDataProvider
		Me.ReportCreator = creator
	End Sub

	''' <summary>
	''' Initialisiert eine neue Instanz der Klase <see cref="ReportDefinition" />.
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
	End Sub

	''' <summary>
	''' Der eindeutige Identifizierer
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DataMember()>
	Public Property ReportID() As String

	''' <summary>
	''' Der Titel
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DataMember()>
	Public Property ReportName() As String

	''' <summary>
	''' Ersteller des Reports (bei benutzerdefinierten Reports)
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DataMember()>
	Public Property Creator() As String

	''' <summary>
	''' Eine Beschreibung was im Report zu sehen ist
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DataMember()>
	Public Property ReportDescription() As String

	''' <summary>
	''' Die eindeutige Identifizierer des Report-Datenlieferanten 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DataMember()>
	Public Property ReportDataProviderID() As String

	''' <summary>
	''' Serialisierte Form der Report-Layoutdefinition.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DataMember()>
	Public Property SerializedReportLayout() As String

	''' <summary>
	''' Speichert das Layout des übergebenen Reports im Definitionsobjekt. Diese Funktion kann oft verwendet werden um im Rahmen eines
	''' Entwicklungsprozesses, zB in der Form-Designer, das Layout so zu speichern, sodass es nicht mehr extra gedeployt werden muss
	''' </summary>
	''' <param name="source"></param>
	''' <remarks></remarks>
	Public Sub StoreLayout(source As ReportBase)
		If source Is Nothing Then
			Throw New ArgumentNullException("source")
		End If
		Using buf As New MemoryStream()
			source.SaveLayout(buf)
			' Rewind after SaveLayout, otherwise ReadToEnd would start at the end of the
			' stream and store an empty string.
			buf.Position = 0
			' Must stay UTF-8, matching the encoding InstantiateFromSerializedDefinition uses
			' to turn the string back into bytes.
			Using rd As New StreamReader(buf, Encoding.UTF8)
				SerializedReportLayout = rd.ReadToEnd()
			End Using
		End Using
	End Sub

	''' <summary>
	''' Siehe <see cref="ShowInReportList" />.
	''' </summary>
	''' <remarks></remarks>
	Private _ShowInReportList As Boolean = True

	''' <summary>
	''' Gibt an, ob der Report überhaupt standardmäßig in der Liste angezeigt oder verborgen werden soll.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DataMember()>
	Public Property ShowInReportList As Boolean
		Get
			Return _ShowInReportList
		End Get
		Set(value As Boolean)
			_ShowInReportList = value
		End Set
	End Property

	''' <summary>
	''' Pfad zur Reportdefinitionen-Datei.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property DefinitionFileName As String

	''' <summary>
	''' Die Datei in die das Layout aus dem Definitionsprozess heraus geschrieben wird.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property LayoutFileName As String

	''' <summary>
	''' Der Datenlieferant für diesen Report. Wird bei Aufruf heraus instanziiert und dient zur Liste der Parameter und als Übergabekanal für diese.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property Provider As ReportDataProvider

	''' <summary>
	''' Definition einer Creator-Funktion welche explizit einen Report zurückgibt. Ist weder eine Layoutdatei noch ein serialisiertes
	''' Layout vorhanden, wird die Funktion zur Anzeigezeit für den Report aufgerufen
	''' </summary>
	''' <remarks></remarks>
	Public ReportCreator As ReportCreatorDelegate

	''' <summary>
	''' Kennzeichnet ob diese Reportdefinition neu angelegt wurde (zur Darstellung in Fettschrift bei Anzeige in Listen).
	''' </summary>
	''' <remarks></remarks>
	Public IsNew As Boolean = False

	''' <summary>
	''' Instanziiert explizit die Ausgabestruktur des Reports und gibt diese zurück.
	''' Dabei ist zur Zeit nur die Variante über einen Creator rein softwaretechnischer 
	''' Natur.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overridable Function InstantiateReport() As ReportBase
		Dim result As ReportBase = Nothing
		' Precedence: layout file, then stored layout, then creator. A set layout file is
		' never followed by a fallback, so if it yields no ReportBase the result is Nothing.
		' With no source set the result is also Nothing.
		If Not String.IsNullOrEmpty(LayoutFileName) Then
			result = InstantiateFromFile()
		ElseIf Not String.IsNullOrEmpty(SerializedReportLayout) Then
			result = InstantiateFromSerializedDefinition()
		ElseIf ReportCreator IsNot Nothing Then
			result = InstantiateFromCreator()
		End If
		If result Is Nothing Then
			Return Nothing
		Else
			' Parameter fields are attached only when a report was created. Provider is
			' optional and may be Nothing.
			If Provider IsNot Nothing Then
				Provider.AddParameterFields(result)
			End If
			Return result
		End If
	End Function

	Protected Overridable Function InstantiateFromCreator() As ReportBase
		' Repeats the check so a direct or overriding call without a creator returns Nothing
		' instead of failing on Invoke.
		If ReportCreator Is Nothing Then
			Return Nothing
		Else
			Return ReportCreator.Invoke()
		End If
	End Function

	Protected Overridable Function InstantiateFromFile() As ReportBase
		If String.IsNullOrEmpty(LayoutFileName) Then
			Return Nothing
		Else
			' TryCast returns Nothing when the file holds a report that is not a ReportBase.
			Return TryCast(XtraReport.FromFile(LayoutFileName, True), ReportBase)
		End If
	End Function

	Protected Overridable Function InstantiateFromSerializedDefinition() As ReportBase
		If String.IsNullOrEmpty(SerializedReportLayout) Then
			Return Nothing
		Else
			Dim bufArr = Encoding.UTF8.GetBytes(SerializedReportLayout)
			' The stream is disposed on return, after FromStream has read it.
			Using bufStream As New MemoryStream(bufArr)
				Return TryCast(XtraReport.FromStream(bufStream, True), ReportBase)
			End Using
		End If
	End Function

	''' <summary>
	''' Speichert die Reportdefinitionen an den angegebenen Speicherort.
	''' </summary>
	''' <param name="filename">Vollständiger Pfad des Speicherortes.</param>
	''' <remarks></remarks>
	Public Sub Save(filename As String)
		' Only members marked DataMember carry the data contract. DefinitionFileName,
		' LayoutFileName, Provider, ReportCreator and IsNew are not among them, so they are
		' not stored.
		SerializationUtility.DataContractSerializeToFile(Me, filename)
	End Sub

	''' <summary>
	''' Lädt Reportdefinitionen von einem angegebenen Speicherort.
	''' </summary>
	''' <param name="filename"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function Load(filename As String) As ReportDefinition
		' The returned definition has no Provider, creator or file names. Callers must set
		' these again before InstantiateReport can use anything but the stored layout.
		Return SerializationUtility.DataContractDeserializeFromFile(Of ReportDefinition)(filename)
	End Function

	''' <summary>
	''' Gibt den Namen des Reports zurück.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function ToString() As String
		Return ReportName
	End Function

	''' <summary>
	''' Die Basiseigenschaften kopieren.
	''' </summary>
	''' <param name="source"></param>
	''' <remarks></remarks>
	Public Sub CopyBasicSettings(source As ReportDefinition)
		' A source of Nothing fails here. ReportID, Creator, ShowInReportList, IsNew and the
		' file names are not copied. Provider and ReportCreator become shared references to
		' the same objects as in source.
		Me.ReportName = source.ReportName
		Me.ReportDescription = source.ReportDescription
		Me.ReportDataProviderID = source.ReportDataProviderID
		Me.Provider = source.Provider
		Me.SerializedReportLayout = source.SerializedReportLayout
		Me.ReportCreator = source.ReportCreator
	End Sub

	''' <summary>
	''' Definition einer Delegate zur Erstellung diverser Reports.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Delegate Function ReportCreatorDelegate() As ReportBase
End Class
