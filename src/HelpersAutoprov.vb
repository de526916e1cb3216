Imports HelpersObnorelPublic
Imports AutoprovLibs.v2.Structures
Imports AutoprovLibs.v2.Structures.Sync
Imports MySqlConnector

Namespace HelpersAutoprov

	Public Class Application
		' The settings and licence files; ASP.NET never serves App_Data.
		Private Shared ReadOnly ConfigFile As String = Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data", "config.ini")
		Private Shared ReadOnly LicenseFile As String = Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data", "license.xml")

		' Sets Application(name) when force is True or it is still Nothing.
		Public Shared Sub SetApplicationGlobalVariable(ByVal name As String, ByVal force As Boolean)
			Dim app As HttpApplicationState = HttpContext.Current.Application
			If (Not force And app(name) IsNot Nothing) Then
				Return
			End If
			Select Case name
				Case "Application_NinjaToolsHelper"
					app(name) = New Ini(ConfigFile)
				Case "AppVarName_License"
					' Without a licence file the licence has no features.
					app(name) = If(File.Exists(LicenseFile), New XmlSerializer(GetType(ServerLicense.Lic)).Deserialize(New StringReader(File.ReadAllText(LicenseFile))), New ServerLicense.Lic())
				Case "Application_Context"
					app(name) = HttpContext.Current
				Case Else
					Dim values As Dictionary(Of String, String) = Settings()("Application")
					app(name) = If(values.ContainsKey(name), values(name), Nothing)
			End Select
		End Sub

		' The settings file's connection strings, index 0 first.
		Public Shared Sub SetDbConnectionsII(ByVal force As Boolean)
			Dim app As HttpApplicationState = HttpContext.Current.Application
			If (force Or app("DbConnections") Is Nothing) Then
				app("DbConnections") = New List(Of String)(Settings()("DbConnections").Values)
			End If
		End Sub

		' The settings file as read, kept in application state; reload = True reads the file again first.
		Friend Shared Function Settings(Optional ByVal reload As Boolean = False) As Ini
			SetApplicationGlobalVariable("Application_NinjaToolsHelper", reload)
			Return HttpContext.Current.Application("Application_NinjaToolsHelper")
		End Function

		Public Class v2
			Public Shared Sub SetApplicationGlobalVariable(ByVal cfg As Config, ByVal interactionType As Config.Enums.InteractionType, ByVal force As Boolean)
				Dim app As HttpApplicationState = HttpContext.Current.Application
				If (force Or app(interactionType.ToString()) Is Nothing) Then
					app(interactionType.ToString()) = cfg.Interactions(interactionType)
				End If
			End Sub
		End Class
	End Class

	Public Class SQL2
		' True when the connection at Session("SessDbConnectionIndex") opens (index 0 without a session).
		Public Shared Function DbIsAccessible() As Boolean
			Dim context As HttpContext = HttpContext.Current
			Dim index As Integer = 0
			If (context.Session IsNot Nothing AndAlso context.Session("SessDbConnectionIndex") IsNot Nothing) Then
				index = context.Session("SessDbConnectionIndex")
			End If
			Dim connections As List(Of String) = context.Application("DbConnections")
			If (connections Is Nothing OrElse index >= connections.Count) Then
				Return False
			End If
			Try
				Using connection As New MySqlConnection(connections(index))
					connection.Open()
				End Using
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function
	End Class

	Public Class ServerLicense
		Public Class Lic
			Public MasterSync As MasterSyncLicense ' Nothing where the licence has no such part
		End Class

		Public Class MasterSyncLicense
			Public Enabled As Boolean
			Public IsMasterSyncServer As Boolean
		End Class
	End Class

	Public Class MasterSync
		' Asks each ClientServer entry, at its Url, for the request type and device: one result for each.
		Public Shared Function SyncLicenses(ByVal license As ServerLicense.Lic, ByVal cfg As Config, ByVal dbConnectionIndex As Integer, ByVal requestType As Enums.Sync.RequestType, ByVal device As String) As List(Of SyncResult)
			Dim results As New List(Of SyncResult)
			For Each client As Config.ServerSync In cfg.ServerSyncs.FindAll(Function(x) x.Type = Config.ServerSync.Enums.SyncServerType.ClientServer)
				Dim result As New SyncResult() With {.Server = client.Url}
				Try
					Using web As New System.Net.WebClient()
						result.Answer = web.DownloadString(client.Url & "?request=" & requestType.ToString() & "&device=" & Uri.EscapeDataString(device))
					End Using
					result.Success = True
				Catch ex As Exception
					result.Answer = ex.Message
				End Try
				results.Add(result)
			Next
			Return results
		End Function
	End Class

End Namespace

Namespace HelpersAutoprov.Enums.Sync
	Public Enum RequestType
		Client_GetLicenseFromMasterByDevice
	End Enum
End Namespace
