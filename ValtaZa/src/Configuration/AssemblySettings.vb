' Loads the assemblySettings section of valtaZa.dll.config, looked up in the process's current
' directory, and exposes it as a string lookup by key. Each instance calls GetConfig once in its
' constructor and keeps the resulting dictionary, so later edits to the file are not seen by an
' existing instance. Any load or parse failure is logged and leaves the dictionary as Nothing,
' which the indexer treats like an empty section.
Imports System.Configuration
Imports System.Xml
Imports System.IO
Imports System.Reflection

Namespace Configuration
	''' <summary>
	''' Reads the key/value settings of the assemblySettings section in valtaZa.dll.config.
	''' </summary>
	Public Class AssemblySettings
        Dim settings As IDictionary


		Public Sub New()
			' GetCallingAssembly is evaluated in this frame, so it names the code that called this
			' constructor.
			Me.New(System.Reflection.Assembly.GetCallingAssembly)
		End Sub

		Public Sub New(ByVal asm As Assembly)
			settings = GetConfig(asm)
		End Sub

        Default Public ReadOnly Property Item(ByVal key As String) As String
            Get
                Dim value As String = String.Empty
                ' A missing key, like a failed load, gives String.Empty.
                If Not (Me.settings Is Nothing) AndAlso Me.settings.Contains(key) Then
                    value = Me.settings(key)
                End If
                Return value
            End Get
        End Property

        Public Shared Function GetConfig() As IDictionary
            Try
                ' The inner overload catches and logs its own failures, so this handler only sees
                ' errors raised while getting the calling assembly.
                Return GetConfig(System.Reflection.Assembly.GetCallingAssembly)
            Catch ex As Exception
				MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.aocErr, AocCommon.Category.AuditTrailErr, "Exception thrown getting ValtaZa Assembly settings")
				MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.aocErr, AocCommon.Category.AuditTrailErr, ex.ToString)
                Return Nothing
            End Try
        End Function

        Public Shared Function GetConfig(ByVal asm As Assembly) As IDictionary
			Try
				' The path depends on the working directory at call time, not on where the
				' assembly was loaded from, so a different current directory means a missing file
				' and a result of Nothing.
				Dim confPath As String = Path.Combine(Directory.GetCurrentDirectory(), "valtaZa.dll.config")
				Dim docSettings As New XmlDocument
				Using confReader As New XmlTextReader(confPath)
					' Clearing the resolver stops the reader from fetching external DTDs or
					' entities that the file refers to.
					confReader.XmlResolver = Nothing
					docSettings.Load(confReader)
				End Using
				Dim settingsNodes As XmlNodeList = docSettings.GetElementsByTagName("assemblySettings")
				For Each docNode As XmlNode In settingsNodes
					If docNode.LocalName = "assemblySettings" Then
						Dim sectionHandler As New DictionarySectionHandler
						' DictionarySectionHandler turns the section's add, remove and clear child
						' elements into a key/value table; only the first assemblySettings element
						' is used.
						Return CType(sectionHandler.Create(Nothing, Nothing, docNode), IDictionary)
					End If
				Next
            Catch ex As Exception
				MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.aocErr, AocCommon.Category.AuditTrailErr, "Exception thrown getting ValtaZa Assembly settings")
				MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.aocErr, AocCommon.Category.AuditTrailErr, ex.ToString)
            End Try
            Return Nothing
        End Function

	End Class
End Namespace
