' Keeps the screen-saver settings as a small XML document in isolated storage, scoped to the user
' and assembly. The constructor opens the store and creates the file with default values if it is
' absent. After that, WriteToFile replaces or adds one element under the root, and ReadFromFile
' returns the text of the first element with a matching name. Every read or write opens and closes
' its own stream, so no stream stays open between calls.
Imports System
Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Security
Imports System.Security.Policy
Imports System.ComponentModel
Imports System.Reflection
Imports System.IO.IsolatedStorage

Public NotInheritable Class FileAccess
	''' <summary>
	''' FileMode.Create truncates any existing file. The root element name written here must match
	''' the XPath that WriteToFile uses to find the parent.
	''' </summary>
	Private Sub CreateFile(ByVal FileName As String)
		Dim filStream As IsolatedStorageFileStream
		filStream = New IsolatedStorageFileStream(FileName, FileMode.Create, _isoStore)
		Dim xmlWriter As New XmlTextWriter(filStream, New UTF8Encoding())
		Try
			With xmlWriter
				.Formatting = Formatting.Indented
				.WriteStartDocument()
				.WriteStartElement("PreventScreenSaverSettings")
				.WriteElementString("MaxRunTime", "2")
				.WriteElementString("StartAtLoad", "True")
				.WriteElementString("QuitOnStop", "False")
				.WriteEndElement()
				.Close()
			End With
		Catch ex As Exception
			' The message is kept and the original exception is attached as the inner exception.
			Throw New Exception(ex.Message, ex)
		Finally
			filStream.Close()
			If xmlWriter IsNot Nothing And xmlWriter.WriteState <> WriteState.Closed Then xmlWriter.Close()
		End Try
	End Sub
	Public Sub New(ByVal fileName As String)
		Dim storeNames As String()
		Dim storeName As String
		Try
			_fileName = fileName
			' An empty name is thrown and then swallowed by the catches below, so the object is
			' built with no store and later reads or writes fail when they open their stream.
			If _fileName.Length = 0 Then
				Throw New ArgumentException
			Else
				_isoStore = IsolatedStorageFile.GetStore(IsolatedStorageScope.User Or IsolatedStorageScope.Assembly, GetType(System.Security.Policy.Url), GetType(System.Security.Policy.Url))
				' The name is used as a search pattern, so the loop still checks for an exact
				' match. Returning early leaves an existing file untouched.
				storeNames = _isoStore.GetFileNames(_fileName)
				For Each storeName In storeNames
					If storeName = _fileName Then
						_fileExists = True
						Return
					End If
				Next
				If Not _fileExists Then CreateFile(_fileName)
			End If
		Catch ae As ArgumentException
		Catch ex As Exception
		End Try
	End Sub
	Public Sub WriteToFile(ByVal Key As String, ByVal Value As String)
		Dim xmlDoc As XmlDocument
		Dim outStream As IsolatedStorageFileStream
		Dim docElement As XmlElement
		Dim fileElement As XmlElement
		Dim newElement As XmlElement

		xmlDoc = New XmlDocument
		xmlDoc.XmlResolver = Nothing
		outStream = New IsolatedStorageFileStream(_fileName, FileMode.Open, System.IO.FileAccess.ReadWrite, _isoStore)
		Try
			xmlDoc.Load(outStream)

			' This finds the first element with that tag anywhere in the document, or Nothing if
			' there is none.
			docElement = xmlDoc.GetElementsByTagName(Key).Item(0)

			newElement = xmlDoc.CreateElement(Key)
			newElement.InnerText = Value

			fileElement = xmlDoc.SelectSingleNode("/PreventScreenSaverSettings")

			If Not docElement Is Nothing Then
				' Replacing keeps the element's position. A new key is appended at the end of the
				' root.
				fileElement.ReplaceChild(newElement, docElement)
			Else
				fileElement.AppendChild(newElement)
			End If

			' After Load, the stream is positioned at its end. Cutting the length to zero also
			' moves the position to zero, so Save rewrites from the start and a shorter document
			' leaves no old bytes behind.
			outStream.SetLength(0)
			xmlDoc.Save(outStream)

		Catch ex As Exception
		Finally
			xmlDoc = Nothing
			outStream.Close()
		End Try
	End Sub
	Public Function ReadFromFile(ByVal Key As String) As String
		Return ReadFromFile(Key, "")
	End Function
	Public Function ReadFromFile(ByVal Key As String, ByVal DefaultValue As String) As String
		Dim inStream As IsolatedStorageFileStream
		Dim inXml As XmlTextReader

		' The stream is opened before the Try, so a failure here reaches the caller rather than
		' returning DefaultValue.
		inStream = New IsolatedStorageFileStream(_fileName, FileMode.Open, _isoStore)
		inXml = New XmlTextReader(inStream)

		Try
			With inXml
				.XmlResolver = Nothing
				.WhitespaceHandling = WhitespaceHandling.None
				.MoveToContent()
				' If no element matches, the loop ends and the function returns Nothing, not
				' DefaultValue.
				Do While .Read
					If .NodeType = XmlNodeType.Element AndAlso .Name = Key Then
						Return .ReadElementString
					End If
				Loop
			End With
		Catch ex As Exception
			Return DefaultValue
		Finally
			inStream.Close()
			If (inXml IsNot Nothing) And (inXml.ReadState <> ReadState.Closed) Then inXml.Close()
		End Try

	End Function
	Private _fileName As String
	Private _fileExists As Boolean = False
	Private _isoStore As IsolatedStorageFile
End Class
