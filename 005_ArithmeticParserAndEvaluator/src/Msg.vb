' Loads message texts from messages.xml in the working directory once, when the class is first
' used, into a map from language code to message id to text. GetMessage looks up an id under the
' current Lang and falls back to a generated notice when either key is absent. If the file is
' missing, the shared constructor throws and the class cannot be initialized.
Imports System.Xml

Public Class Msg
	Private Shared messages As Dictionary(Of String, Dictionary(Of String, String))
	Public Shared Lang As String = "en-US"

	Shared Sub New()
		messages = New Dictionary(Of String, Dictionary(Of String, String))
		Dim xmlFilePath As String = "./messages.xml"

		If IO.File.Exists(xmlFilePath) Then
			Dim xmlDoc As New XmlDocument()
			xmlDoc.Load(xmlFilePath)

			For Each langNode As XmlNode In xmlDoc.SelectNodes("/Messages/Language")
				Dim langCode As String = langNode.Attributes("code").Value
				Dim langMessages As New Dictionary(Of String, String)

				For Each message As XmlNode In langNode.SelectNodes("Message")
					Dim id As String = message.Attributes("id").Value
					Dim description As String = message.InnerText
					' A repeated id within one language keeps the last text.
					langMessages(id) = description
				Next

				messages(langCode) = langMessages
			Next
		Else
			Throw New IO.FileNotFoundException($"No se encontró el archivo XML en la ruta: {xmlFilePath}")
		End If
	End Sub

	Public Shared Function GetMessage(num As Integer) As String
		Dim errorCode As String = num.ToString()
		If messages.ContainsKey(Lang) AndAlso messages(Lang).ContainsKey(errorCode) Then
			Return messages(Lang)(errorCode)
		Else
			Return $"Message {num} not found for language {Lang}."
		End If
	End Function

	Public Shared Function GetLanguages() As String()
		Dim langs As String() = {}
		For Each langKey In messages.Keys
			ReDim Preserve langs(langs.Length)
			langs(langs.Length - 1) = langKey
		Next
		Return langs
	End Function
End Class
