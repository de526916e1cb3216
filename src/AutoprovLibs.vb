Imports HelpersObnorelPublic

Namespace AutoprovLibs.v2

	Public Class Config
		' The Config built from the settings file; reload = True reads the file again first.
		Public Shared Function GetConfig(ByVal reload As Boolean, ByVal dbConnectionIndex As Integer) As Structures.Config
			' Settings(reload) hands back the Ini kept in application state, building it anew from
			' config.ini when reload is True.
			Dim ini As Ini = HelpersAutoprov.Application.Settings(reload)
			Dim cfg As New Structures.Config()
			For Each type As Structures.Config.Enums.InteractionType In [Enum].GetValues(GetType(Structures.Config.Enums.InteractionType))
				' Each InteractionType value gets an entry that is True only when the same-named
				' key in the Interactions section is exactly "1", so "fDect_CP_log=1" gives True
				' and "true" gives False; a missing key or section throws KeyNotFoundException.
				cfg.Interactions(type) = ini("Interactions")(type.ToString()) = "1"
			Next
			' Each section whose name starts with ServerSync is one entry.
			For Each section As KeyValuePair(Of String, Dictionary(Of String, String)) In ini.Where(Function(x) x.Key.StartsWith("ServerSync", StringComparison.OrdinalIgnoreCase))
				' Absent keys read as "", giving False flags, Val("") = 0 minutes and the
				' application root as XmlResultsFolder, while an empty Type makes Enum.Parse
				' throw.
				Dim s As Func(Of String, String) = Function(key) If(section.Value.ContainsKey(key), section.Value(key), "")
				' Type must match a SyncServerType name with the same case, since Enum.Parse is
				' called without ignoreCase.
				cfg.ServerSyncs.Add(New Structures.Config.ServerSync() With {
					.Type = [Enum].Parse(GetType(Structures.Config.ServerSync.Enums.SyncServerType), s("Type")),
					.IsBgTask = s("IsBgTask") = "1",
					.BgTaskTimerInMinutes = Val(s("BgTaskTimerInMinutes")),
					.SaveXmlResults = s("SaveXmlResults") = "1",
					.XmlResultsFolder = Path.Combine(HttpRuntime.AppDomainAppPath, s("XmlResultsFolder")),
					.Url = s("Url")})
			Next
			Return cfg
		End Function
	End Class

End Namespace

Namespace AutoprovLibs.v2.Structures

	Public Class Config
		''' <summary>
		''' MasterSync.SyncLicenses queries only the ClientServer entries, in list order.
		''' </summary>
		Public ServerSyncs As New List(Of ServerSync)
		Public Interactions As New Dictionary(Of Enums.InteractionType, Boolean)

		Public Class Enums
			Public Enum InteractionType
				fDect_CP_log
				fFw2Tdm_CP_log
				IntenseCallLog
				CallBookIpDect
			End Enum
		End Class

		Public Class ServerSync
			Public Type As Enums.SyncServerType
			Public IsBgTask As Boolean
			Public BgTaskTimerInMinutes As Integer
			Public SaveXmlResults As Boolean
			Public XmlResultsFolder As String
			Public Url As String

			Public Class Enums
				Public Enum SyncServerType
					MasterServer
					ClientServer
				End Enum
			End Class
		End Class
	End Class

End Namespace

Namespace AutoprovLibs.v2.Structures.Sync
	Public Class SyncResult
		Public Server As String
		Public Success As Boolean
		Public Answer As String ' the server's answer, or the error's message
	End Class
End Namespace
