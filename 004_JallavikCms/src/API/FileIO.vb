Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Data
Imports System.Web
Imports Jallavik.Cms.Common

Namespace API
	''' <summary>
	''' API for Jallavik File Input/Output
	''' </summary>
	Public Class FileIO
		Inherits Common

		''' <summary>
		''' Calls in this class go to EkFileIOInstance and have no Try/Finally, so no acting user is
		''' restored after them.
		''' </summary>
		Public Function CreateThumbnail(ByVal FileName As String, ByVal Destination As String, ByVal lnWidth As Integer, ByVal lnHeight As Integer) As Boolean
			CreateThumbnail = EkFileIOInstance.CreateThumbnail(FileName, Destination, lnWidth, lnHeight)
		End Function
		''' <summary>
		''' This is the loosely typed overload. NameConflict defaults to Nothing and the other
		''' optional values to empty strings, and all are passed through unchanged.
		''' </summary>
		Public Function SaveFile(ByRef BinaryFormData As Object, ByVal FormFieldName As Object, ByVal DestinationDir As Object, ByRef ErrorCode As Object, Optional ByVal NameConflict As Object = Nothing, Optional ByVal AcceptType As Object = "", Optional ByVal FilePermissionSetting As Object = "", Optional ByVal FileAttributes As Object = "") As Object
			SaveFile = EkFileIOInstance.EkFileSave(BinaryFormData, FormFieldName, DestinationDir, ErrorCode, NameConflict, AcceptType, FilePermissionSetting, FileAttributes)
		End Function
		Public Function GetFileSize(ByRef BinaryFormData As Object, ByVal FormFieldName As Object, ByRef ErrorCode As Object) As Object
			GetFileSize = EkFileIOInstance.EkFileSize(BinaryFormData, FormFieldName, ErrorCode)
		End Function
		Public Function GetFormFieldValue(ByRef BinaryFormData As Object, ByVal FormFieldName As Object, ByRef ErrorCode As Object) As Object
			GetFormFieldValue = EkFileIOInstance.EkFormFieldValue(BinaryFormData, FormFieldName, ErrorCode)
		End Function
		''' <summary>
		''' This strongly typed overload adds NewFilename and GetSizeOnly, and it calls pEkFileSave2
		''' rather than EkFileSave.
		''' </summary>
		Public Function SaveFile(ByRef BinaryFormData As Object, ByVal FormFieldName As String, ByVal DestinationDir As String, ByRef ErrorCode As Object, ByVal NameConflict As String, ByVal NewFilename As String, ByVal AcceptType As String, ByVal FilePermissionSetting As String, ByVal FileAttributes As String, ByVal GetSizeOnly As Boolean) As Object
			SaveFile = EkFileIOInstance.pEkFileSave2(BinaryFormData, FormFieldName, DestinationDir, ErrorCode, NameConflict, NewFilename, AcceptType, FilePermissionSetting, FileAttributes, GetSizeOnly)
		End Function
		''' <summary>
		''' Takes a file path then reads the full contents of the file.
		''' </summary>
		''' <param name="FullPath">Path to the file.</param>
		''' <param name="ErrInfo">Will contain any error messages produced by this method.</param>
		''' <returns>Returns the value of the contents of the file.</returns>
		''' <remarks></remarks>
		Public Function GetFileContents(ByVal FullPath As String, Optional ByRef ErrInfo As String = "") As String
			Dim strContents As String
			strContents = ""
			' Errors never escape this method: the message goes to ErrInfo and the empty initial
			' value is returned. An empty file also returns an empty string, so check ErrInfo to
			' tell the two apart.
			Try
				Dim objReader As New StreamReader(FullPath)
				strContents = objReader.ReadToEnd()
				objReader.Close()
			Catch e As Exception
				' Report Error Here
				ErrInfo = e.Message
			End Try
			Return strContents
		End Function
		''' <summary>
		''' Takes a file path plus the contents of the file then writes it to disk.
		''' </summary>
		''' <param name="Path">This is the path to the file.</param>
		''' <param name="value">This is the contents of the file.</param>
		''' <returns>Returns True if the file was written. Otherwise it will return False and throw an exception.</returns>
		''' <remarks></remarks>
		Public Function WriteFile(ByVal Path As String, ByVal value As String) As Boolean
			WriteFile = True
			Try
				' The old file is deleted before the new one is created, so a failure after the
				' delete leaves nothing at the path.
				If File.Exists(Path) Then
					File.Delete(Path)
				End If
				Using fs As FileStream = File.Create(Path)
				' The True flag only affects GetPreamble. GetBytes emits no byte order mark, so
				' the file is written without one.
				Dim info As Byte() = New System.Text.UTF8Encoding(True).GetBytes(value)
				fs.Write(info, 0, info.Length)
				fs.Close()
				End Using
			Catch ex As Exception
				' False is set before rethrowing, so a caller only ever sees True or an exception.
				WriteFile = False
				Throw ex
			End Try
		End Function

	End Class
End Namespace
