' Requests pages of the site as start.sh serves it on 127.0.0.1, with MariaDB running.
' Probe.aspx (tests/Probe) lists what the site holds, one "name=value" a line.
Public Class SiteTests
	Private Const Probe As String = "http://127.0.0.1:8080/Probe.aspx"
	Private Const DbMessage As String = "Data base is not accessible!"
	''' <summary>
	''' Four levels up from the test's base directory, then src: the folder whose
	''' App_Data/config.ini the tests edit and whose bin/App.dll they touch.
	''' </summary>
	Private Shared ReadOnly Site As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src")

	Private Shared Function GetProbe() As String
		Using web As New WebClient()
			Return web.DownloadString(Probe)
		End Using
	End Function

	' Touching bin/App.dll restarts the application, which then reads config.ini again.
	Private Shared Sub RestartSite()
		File.SetLastWriteTime(Path.Combine(Site, "bin", "App.dll"), Now)
		' The pause gives the restarted application time before the next probe request.
		Threading.Thread.Sleep(5000)
	End Sub

	<Fact>
	Public Sub PageIsNeverCached()
		Using web As New WebClient()
			web.DownloadString(Probe)
			Assert.Contains("no-cache", web.ResponseHeaders("Cache-Control"))
			Assert.Contains("no-store", web.ResponseHeaders("Cache-Control"))
			' "-1", as Mono writes it, is not a date and so counts as already expired.
			Dim expires As Date
			Assert.NotNull(web.ResponseHeaders("Expires"))
			' Passes when Expires cannot be parsed as a date or lies in the past.
			Assert.True(Not Date.TryParse(web.ResponseHeaders("Expires"), expires) OrElse expires < Now)
		End Using
	End Sub

	<Fact>
	Public Sub ApplicationStateHoldsWhatBeginRequestSets()
		Dim page As String = GetProbe()
		' The probe writes values with Convert.ToString, so objects show their type name, the
		' nested Lic as ServerLicense+Lic, and the interaction flags show as True or False.
		For Each line As String In {"Application_NinjaToolsHelper=HelpersObnorelPublic.Ini", "AppVarName_License=HelpersAutoprov.ServerLicense+Lic",
			"AppAllowCloseDbConnection=1", "DbConnections=System.Collections.Generic.List`1[System.String]", "Application_Context=System.Web.HttpContext",
			"fDect_CP_log=True", "fFw2Tdm_CP_log=False", "IntenseCallLog=True", "CallBookIpDect=False"}
			' The trailing vbLf makes each line match a whole value rather than a prefix.
			Assert.Contains(line & vbLf, page)
		Next
	End Sub

	<Fact>
	Public Sub DatabaseMessageOnlyWhileDatabaseIsUnreachable()
		Dim config As String = Path.Combine(Site, "App_Data", "config.ini")
		Dim original As String = File.ReadAllText(config)
		Try
			' With port 1 the connection fails to open; the Finally block restores the file and
			' restarts even when the assertion fails.
			File.WriteAllText(config, original.Replace("Port=3306", "Port=1"))
			RestartSite()
			Assert.Contains(DbMessage, GetProbe())
		Finally
			File.WriteAllText(config, original)
			RestartSite()
		End Try
		Assert.DoesNotContain(DbMessage, GetProbe())
	End Sub

	<Fact>
	Public Sub SessionHoldsConnectionIndex()
		Assert.Contains("SessDbConnectionIndex=0" & vbLf, GetProbe())
	End Sub

	<Fact>
	Public Sub NoMasterSyncWithoutLicence()
		' Convert.ToString of a missing cache entry gives "", so the line ends right after "=".
		Assert.Contains("BG_TASK_MasterSync_Licenses=" & vbLf, GetProbe())
	End Sub

	<Fact>
	Public Sub RemoveQueryParamDropsOnlyThatName()
		Assert.Equal("?a=1&b=2", HelpersObnorelPublic.RemoveQueryParam("?a=1&SessionID=7&b=2", "sessionid"))
		Assert.Equal("", HelpersObnorelPublic.RemoveQueryParam("", "sessionid"))
	End Sub

	<Fact>
	Public Sub SyncAsksEachClientAndSavesResultsAsXml()
		Dim cfg As New AutoprovLibs.v2.Structures.Config()
		For Each url As String In {Probe, "http://127.0.0.1:1/"}
			cfg.ServerSyncs.Add(New AutoprovLibs.v2.Structures.Config.ServerSync() With {.Type = AutoprovLibs.v2.Structures.Config.ServerSync.Enums.SyncServerType.ClientServer, .Url = url})
		Next
		' SyncLicenses reads neither the licence nor the connection index, so Nothing and 0 are
		' enough here; results follow ServerSyncs order.
		Dim results = HelpersAutoprov.MasterSync.SyncLicenses(Nothing, cfg, 0, HelpersAutoprov.Enums.Sync.RequestType.Client_GetLicenseFromMasterByDevice, "")
		Assert.True(results(0).Success)
		Assert.Contains("SessDbConnectionIndex=0", results(0).Answer)
		' The port-1 request throws, so Success stays False and Answer holds the exception
		' message.
		Assert.False(results(1).Success)
		Dim xml As String = HelpersObnorelPublic.XML.Converts.IndentXML(HelpersObnorelPublic.GenericToXML(results, "SyncResults"))
		' IndentXML puts the first SyncResult on its own line, indented two spaces under the
		' SyncResults root, whose tag may carry namespace attributes.
		Assert.Matches("^<SyncResults[^>]*>\r?\n  <SyncResult>", xml)
	End Sub
End Class
