' Stand-in for Microsoft.VisualBasic's StrConv, whose VbStrConv.Wide conversion needs Windows.
' Being in the global namespace, it binds before the imported one. It does the one conversion that
' AutoSender calls, VbStrConv.Wide: half-width ASCII characters become full-width ("5" gives "５").
Public Module StrConvStandIn

	Public Function StrConv(ByVal str As String, ByVal Conversion As VbStrConv, Optional ByVal LocaleID As Integer = 0) As String
		Dim chars() As Char = str.ToCharArray()
		For i As Integer = 0 To chars.Length - 1
			If chars(i) = " "c Then
				chars(i) = "　"c
			ElseIf chars(i) >= "!"c AndAlso chars(i) <= "~"c Then
				chars(i) = ChrW(AscW(chars(i)) + &HFEE0)
			End If
		Next
		Return New String(chars)
	End Function

End Module
