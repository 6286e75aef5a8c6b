''' <summary>
''' The matching-mail templates, read from the Hinagata folder beside the library when it is
''' created.
''' </summary>
Public Class clsHinagata

	''' <summary>
	''' TextTemplates holds the text files. HtmlTemplates gets only the two HTML files, so its phone
	''' fields stay empty.
	''' </summary>
	Public ReadOnly Property TextTemplates As New Templates
	Public ReadOnly Property HtmlTemplates As New Templates

	Public Class Templates
		Public Matching_c As String = ""
		Public Matching_parts As String = ""
		Public Matching_ph As String = ""
		Public Matching_parts_ph As String = ""
	End Class

	Public Sub New()
		' The folder sits beside the library's assembly file, not in the working directory.
		Dim strFolder As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(clsHinagata).Assembly.Location), "Hinagata")
		' A missing file throws from the constructor, so no half-filled object is returned.
		TextTemplates.Matching_c = IO.File.ReadAllText(IO.Path.Combine(strFolder, "Matching_c.txt"))
		TextTemplates.Matching_parts = IO.File.ReadAllText(IO.Path.Combine(strFolder, "Matching_parts.txt"))
		TextTemplates.Matching_ph = IO.File.ReadAllText(IO.Path.Combine(strFolder, "Matching_ph.txt"))
		TextTemplates.Matching_parts_ph = IO.File.ReadAllText(IO.Path.Combine(strFolder, "Matching_parts_ph.txt"))
		HtmlTemplates.Matching_c = IO.File.ReadAllText(IO.Path.Combine(strFolder, "Matching_c.html"))
		HtmlTemplates.Matching_parts = IO.File.ReadAllText(IO.Path.Combine(strFolder, "Matching_parts.html"))
	End Sub

End Class
