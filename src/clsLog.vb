''' <summary>
''' Appends messages, stamped with the date and time, to the log file named when it is created.
''' </summary>
Public Class clsLog

	Private _LogFile As String

	Public Sub New(ByVal LogFile As String)
		_LogFile = LogFile
	End Sub

	Public Sub WriteLog(ByVal strMessage As String)
		IO.File.AppendAllText(_LogFile, Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & strMessage & vbCrLf)
	End Sub

End Class
