' Holds the connection, notification and output-folder options, and saves them as Settings.xml in
' the application's directory. The shared LoadSettings and SaveSettings both use an XmlSerializer
' over this same type, so each public read/write property becomes an XML element. LoadSettings
' returns a fresh default instance when the file is absent but Nothing when reading fails, so
' callers must handle both cases. SaveSettings reports failure through a message box and a False
' result.
Imports System
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml

<Serializable()> _
Public Class Settings

	'   XML Properties

	Private _Server As String = ""
	''' <summary>
	''' These initial values of empty strings and False survive loading for any element missing from
	''' the XML.
	''' </summary>
	Private _User As String = ""
	Private _Password As String = ""
	Private _Database As String = ""
	Private _NotificationName As String = ""
	Private _NotificationEmail As String = ""
	Private _DestinationFolder As String = ""
	Private _DeletePrevious As Boolean = False

	Public Property Server() As String
		Get
			Return _Server
		End Get
		Set(ByVal Value As String)
			_Server = Value
		End Set
	End Property

	Public Property User() As String
		Get
			Return _User
		End Get
		Set(ByVal Value As String)
			_User = Value
		End Set
	End Property

	Public Property Password() As String
		Get
			Return _Password
		End Get
		Set(ByVal Value As String)
			_Password = Value
		End Set
	End Property

	Public Property Database() As String
		Get
			Return _Database
		End Get
		Set(ByVal Value As String)
			_Database = Value
		End Set
	End Property

	Public Property NotificationName() As String
		Get
			Return _NotificationName
		End Get
		Set(ByVal Value As String)
			_NotificationName = Value
		End Set
	End Property

	Public Property NotificationEmail() As String
		Get
			Return _NotificationEmail
		End Get
		Set(ByVal Value As String)
			_NotificationEmail = Value
		End Set
	End Property

	Public Property DestinationFolder() As String
		Get
			Return _DestinationFolder
		End Get
		Set(ByVal Value As String)
			_DestinationFolder = Value
		End Set
	End Property

	Public Property DeletePrevious() As Boolean
		Get
			Return _DeletePrevious
		End Get
		Set(ByVal Value As Boolean)
			_DeletePrevious = Value
		End Set
	End Property

	Public Shared Function LoadSettings() As Settings
		' This default instance is returned unchanged when no settings file exists.
		Dim ret As New Settings
		Dim FilePath As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "Settings.xml")


		If My.Computer.FileSystem.FileExists(FilePath) Then
			Try
				'	open the file and serialize
				Dim x As New XmlSerializer(GetType(Settings))
				Dim fileStream As System.IO.FileStream = File.OpenRead(FilePath)

				' If deserializing fails, the result is Nothing, and the Finally still closes the
				' stream.
				Try
					ret = CType(x.Deserialize(fileStream), Settings)
				Catch ex As Exception
					ret = Nothing
				Finally
					fileStream.Close()
				End Try
			Catch ex As Exception
				' Failures to open the file are only logged to debug output.
				System.Diagnostics.Debug.WriteLine(ex.ToString)
				ret = Nothing
			End Try
			Return ret
		Else
			Return ret
		End If
	End Function

	Public Shared Function SaveSettings(ByVal s As Settings) As Boolean
		Dim ret As Boolean = False
		Dim FilePath As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "Settings.xml")


		' serialize the object
		Dim x As New XmlSerializer(GetType(Settings))
		Try
			' FileMode.Create truncates an existing Settings.xml before anything is written.
			Dim file As New FileStream(FilePath, FileMode.Create)
			Dim writer As New XmlTextWriter(file, System.Text.Encoding.UTF8)
			writer.Formatting = Formatting.Indented
			Try
				x.Serialize(writer, s)
				ret = True
			Catch ex As Exception
				' This rethrows to the outer Catch, which shows the error and returns False.
				Throw ex
			Finally
				'	dont forget to flush and close the output stream!
				writer.Close()
				' The file is closed after the writer, so the writer's buffered XML reaches it
				' first.
				file.Close()
			End Try
		Catch ex As Exception
			MessageBox.Show(ex.ToString, "Error While Saving Search Options", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		End Try
		' This is True only when Serialize completed.
		Return ret
	End Function
End Class
