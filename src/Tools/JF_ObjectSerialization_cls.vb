Option Compare Text
Imports VALSALOR.Tools

Namespace VALSALOR.Tools
Public Class JF_ObjectSerialization_cls
    ''' <summary>
    ''' get set the return value of the called methode
    ''' </summary>
    ''' <value>Return value</value>
    ''' <returns>Return value</returns>
	Property ReturnValues As New JF_Return_cls

    ''' <summary>
    ''' set to default values
    ''' set to default values
    ''' </summary>
	Public Sub ResetToDefaultValues()
		ReturnValues.ResetToDefaultValues()
	End Sub

	''' <summary>
	''' read from the XML file the details to opject o
	''' 
	''' </summary>
	''' <param name="XMLFile_DPNE_p">XML_File DPNE</param>
	''' <param name="Obj_p">Obj in that will be serialize the XML_File_Content</param>
	''' <param name="encoding_p">detect encoding</param>
	''' <param name="timeout_p">timeout</param>
	''' <returns>Obj_p; the complete detials found in the XMLFile are copied in Obj_p</returns>
    Public Function ReadFromXML_DPNE(Of t)(XMLFile_DPNE_p As String,
										  ByRef Obj_p As t,
										  Optional ByVal encoding_p As System.Text.Encoding = Nothing,
										  Optional ByVal timeout_p As TimeSpan? = Nothing) _
											  As JF_Return_cls

		If encoding_p Is Nothing Then encoding_p = System.Text.Encoding.Default
		' Obj_p is always overwritten, so it becomes Nothing when the file is missing or reading
		' fails. Check ReturnValues for the outcome.
		Obj_p = ReadFromXML_DPNE(Of t)(XMLFile_DPNE_p, encoding_p, timeout_p)

		Return ReturnValues

	End Function

	''' <summary>
	''' read from the XML file the details to opject o
	''' </summary>
	''' <param name="XMLFile_DPNE">XML_File DPNE</param>
	''' <param name="timeout">time to wait until file is freed</param>
	''' <returns>XMLFile_DPNE</returns>
	Public Function ReadFromXML_DPNE(Of t)(XMLFile_DPNE As String, 
										   Optional ByVal timeout As TimeSpan? = Nothing) As t

		Return ReadFromXML_DPNE(Of t)(XMLFile_DPNE, System.Text.Encoding.Default, timeout)

	End Function

    ''' <summary>
    ''' read from the XML file the details to opject o,
    ''' invalid chars will be replaced by a blank
    ''' </summary>
    ''' <typeparam name="t">any object type</typeparam>
    ''' <param name="XMLFile_DPNE_p">file DPNE</param>
    ''' <param name="timeout">if file used then wait timeout value until ev, use default</param>
    ''' <returns>Xml object is returnd</returns>
    Public Function ReadFromXML_DPNE(Of t)(XMLFile_DPNE_p As String, 
										   encoding As System.Text.Encoding, 
										   Optional ByVal timeout As TimeSpan? = Nothing) As t

		Try

			' A missing file is reported through ReturnValues instead of an exception, and the
			' default of t is returned.
			If IO.File.Exists(XMLFile_DPNE_p) = False Then
				ReturnValues.ErrMsg_enum = JF_ErrHandler_cls.Appl_ErrMsg_Enum.err0101_FileNotFound
				ReturnValues.ErrMsg = "fnf:" & XMLFile_DPNE_p
				Return Nothing
			End If

			Dim o As t
			Dim xs As New System.Xml.Serialization.XmlSerializer(GetType(t))

			Using fs As IO.FileStream = JF_ToolsFile.FileStreamGet(XMLFile_DPNE_p, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, timeout)
				Using sr As New IO.StreamReader(fs, encoding)

					' The text is cleaned in memory before XmlSerializer sees it, so the file on
					' disk is never changed.
					Using stream1 As IO.MemoryStream = ReplaceInvalidCharsinXml(sr, encoding)
						o = xs.Deserialize(stream1)

					End Using

				End Using
			End Using


			ReturnValues.ResetResultValuesToOk()
			Return o

		Catch ex As Exception
			ReturnValues.Ex = ex
			ReturnValues.ExMsg = "reading XML File:" & XMLFile_DPNE_p

		End Try
		Return Nothing

	End Function
    ''' <summary>
    ''' read orginal file from XML
    ''' replace invalid chars with blanks
    ''' return changed XML file
    ''' then: xml = object CType(xs.Deserialize(rdr), T), where rdr is XmlReader in XMLMemoryStream
    ''' </summary>
    Public Function ReplaceInvalidCharsinXml(orgFileStream_p As IO.StreamReader, encoding As System.Text.Encoding) As IO.MemoryStream
        Const StartPos As Int64 = 0

        Dim XMLMemoryStream As New IO.MemoryStream(StartPos)
        ' The writer is not disposed, because disposing it would also close the returned stream.
        Dim sw As New IO.StreamWriter(XMLMemoryStream, encoding)

        Dim FileContent_org As String = orgFileStream_p.ReadToEnd
        Dim FileContent = FileContent_org.Replace(ChrW(1), " "c)

        ' The references to the control characters 0x00-0x1F that XML does not allow, written in
        ' upper-case hex as the serializer writes them (i = 11 gives "&#xB;"), become blanks; tab,
        ' line feed and carriage return are valid and stay. String.Replace matches case-sensitively.
        For i As Integer = 0 To &H1F
            If i <> 9 AndAlso i <> 10 AndAlso i <> 13 Then FileContent = FileContent.Replace("&#x" & Hex(i) & ";", " ")
        Next

        sw.Write(FileContent)
        sw.Flush()
        ' Rewind to the start, or Deserialize would start reading at the end of the data.
        XMLMemoryStream.Seek(0, IO.SeekOrigin.Begin)

        Return XMLMemoryStream

    End Function

    ''' <summary>
    ''' writes to the XML-File the details given in "ObjectToSeralicze
    ''' </summary>
    ''' <param name="ObjectToSerialize">obj containing the values to be stred into XML file</param>
    ''' <param name="XMLFile_DPNE">XML file DPNE</param>
    ''' <param name="timeout">wait time until file access is free</param>
	Public Sub WriteToXML_DPNE(ObjectToSerialize As Object, 
							   XMLFile_DPNE As String, 
							   Optional ByVal timeout As TimeSpan? = Nothing)

		' Writing defaults to code page 1252, while reading defaults to Encoding.Default. The two
		' agree only when the system ANSI code page is 1252.
		WriteToXML_DPNE(ObjectToSerialize, XMLFile_DPNE, System.Text.Encoding.GetEncoding(1252), timeout)

	End Sub

    ''' <summary>
    ''' writes to the XML-File the details given in "ObjectToSeralicze
    ''' </summary>
    ''' <param name="ObjectToSerialize">obj containing the values to be stred into XML file</param>
    ''' <param name="XMLFile_DPNE">XML file DPNE</param>
    Public Sub WriteToXML_DPNE(ObjectToSerialize As Object,
							   XMLFile_DPNE As String,
							   encoding As System.Text.Encoding,
							   Optional ByVal timeout As TimeSpan? = Nothing)

        ' Errors only set Ex and ExMsg. Result values from an earlier call are not reset here.
        Try

            Dim x As New System.Xml.Serialization.XmlSerializer(ObjectToSerialize.GetType)
			' FileMode.Create truncates an existing file, and FileShare.None keeps other readers
			' out while it is written.
			Using fs As IO.FileStream = JF_ToolsFile.FileStreamGet(XMLFile_DPNE, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None, timeout)

				Using sw As New IO.StreamWriter(fs, encoding)
					x.Serialize(sw, ObjectToSerialize)
					sw.Close()
				End Using
            End Using
        Catch ex As Exception
            ReturnValues.Ex = ex
            ReturnValues.ExMsg = "writing XML_File:" & XMLFile_DPNE
        End Try
    End Sub
    Public Function toStringConvert(ObjectToSerialize As Object) As String
		Return toStringConvert(ObjectToSerialize, System.Text.Encoding.GetEncoding(1252))

	End Function

	Public Function toStringConvert(ObjectToSerialize As Object, encoding As System.Text.Encoding) As String
		Dim x As New System.Xml.Serialization.XmlSerializer(ObjectToSerialize.GetType)

		Dim im As New IO.MemoryStream
		x.Serialize(New IO.StreamWriter(im, encoding), ObjectToSerialize)

		Dim sr As New IO.StreamReader(im, encoding)

		' Serialize leaves the position at the end, so without this seek ReadToEnd returns an
		' empty string.
		sr.BaseStream.Seek(0, IO.SeekOrigin.Begin)
		Return sr.ReadToEnd

	End Function

End Class
End Namespace
