Namespace HelpersObnorelPublic

	Public Module HTTP
		' "?a=1&sessionid=7&b=2" without "sessionid" gives "?a=1&b=2"; the name is matched without regard to case.
		Public Function RemoveQueryParam(ByVal query As String, ByVal name As String) As String
			' The query is split on "&" with empty pieces dropped, and each pair is kept unless
			' its text before the first "=" equals name, so a pair without "=" is compared whole.
			Dim pairs As String() = query.TrimStart("?"c).Split({"&"c}, StringSplitOptions.RemoveEmptyEntries).Where(Function(p) Not p.Split("="c)(0).Equals(name, StringComparison.OrdinalIgnoreCase)).ToArray()
			' A query left with no pairs, such as "" or "?sessionid=7", returns "" rather than
			' "?".
			Return If(pairs.Length = 0, "", "?" & String.Join("&", pairs))
		End Function
	End Module

	Public Module Data
		Public Function GenericToXML(ByVal obj As Object, ByVal rootName As String) As String
			Using writer As New StringWriter()
				' The XmlRootAttribute renames only the root, so a List(Of SyncResult) becomes a
				' rootName element with one SyncResult element for each item.
				Dim serializer As New XmlSerializer(obj.GetType(), New XmlRootAttribute(rootName))
				serializer.Serialize(writer, obj)
				Return writer.ToString()
			End Using
		End Function
	End Module

	Public Module InOut
		' Nothing as encoding writes UTF-8.
		Public Sub WriteTextData(ByVal fileName As String, ByVal text As String, ByVal encoding As System.Text.Encoding)
			File.WriteAllText(fileName, text, If(encoding, System.Text.Encoding.UTF8))
		End Sub
	End Module

	' The settings file as read: each [section] with its key=value lines, names matched without regard to case.
	Public Class Ini
		Inherits Dictionary(Of String, Dictionary(Of String, String))

		Public Sub New(ByVal fileName As String)
			MyBase.New(StringComparer.OrdinalIgnoreCase)
			Dim section As Dictionary(Of String, String) = Nothing
			For Each line As String In File.ReadAllLines(fileName)
				line = line.Trim()
				If (line.StartsWith("[")) Then
					section = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
					' Brackets are trimmed from both ends, so "[ServerSync1]" names section
					' ServerSync1; a repeated name replaces the earlier section.
					Me(line.Trim("["c, "]"c)) = section
				ElseIf (line.Contains("=") And Not line.StartsWith(";")) Then
					section(line.Substring(0, line.IndexOf("="c)).Trim()) = line.Substring(line.IndexOf("="c) + 1).Trim()
				End If
			Next
		End Sub
	End Class

End Namespace

Namespace HelpersObnorelPublic.XML
	Public Module Converts
		Public Function IndentXML(ByVal xml As String) As String
			Return XDocument.Parse(xml).ToString()
		End Function
	End Module
End Namespace
