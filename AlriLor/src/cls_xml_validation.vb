Imports System.Xml
Imports System.Xml.Schema

''' <summary>
''' is_valid and error_text are shared, so calls that overlap overwrite each other's results.
''' </summary>
Public Class cls_xml_validation

	Private Shared is_valid As Boolean = True
	Public Shared error_text As String

	Public Shared Function validate_document(ByVal e_document_path As String) As Boolean
		Dim reader As XmlTextReader = Nothing
		Try
			If Not IO.File.Exists(e_document_path) Then
				' Clears error_text so it holds no messages from the previous call.
				error_text = ""
				Return False
			End If


			reader = New XmlTextReader(e_document_path)
			Dim objXMLReader As XmlValidatingReader = New XmlValidatingReader(reader)


			' Reset before reading. The callback then appends one message per line for each
			' validation error.
			is_valid = True
			error_text = ""
			AddHandler objXMLReader.ValidationEventHandler, AddressOf ValidationCallBack
			While objXMLReader.Read()
			End While
			objXMLReader.Close()
		Catch ex As Exception
			' An exception gives False, and its message is added to error_text.
			is_valid = False
			error_text = error_text & ex.Message & vbCrLf
			If reader IsNot Nothing Then reader.Close()
		End Try

		Return is_valid
	End Function

	Private Shared Sub ValidationCallBack(ByVal sender As Object, ByVal args As ValidationEventArgs)

		is_valid = False
		error_text = error_text & args.Message & vbCrLf
	End Sub

End Class
