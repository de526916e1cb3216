' Test probe: lists application state, the session's connection index and whether the master sync
' task is in the cache, one "name=value" a line. It changes nothing.
Public Class Probe
	Inherits System.Web.UI.Page

	Private Sub Probe_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
		For Each key As String In Application.Keys
			Response.Write(key & "=" & Convert.ToString(Application(key)) & vbLf)
		Next
		Response.Write("SessDbConnectionIndex=" & Convert.ToString(Session("SessDbConnectionIndex")) & vbLf)
		Response.Write("BG_TASK_MasterSync_Licenses=" & Convert.ToString(System.Web.HttpRuntime.Cache("BG_TASK_MasterSync_Licenses")) & vbLf)
	End Sub
End Class
