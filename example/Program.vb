' Runs tenSettings as its program would: <ini> <section> <key> prints GetSetting,
' and a fourth argument is saved first with SaveSetting.
Module Program

	Sub Main(ByVal args As String())
		Dim settings As New tenSettings(args(0))
		If args.Length > 3 Then settings.SaveSetting(args(1), args(2), args(3))
		Console.WriteLine(settings.GetSetting(args(1), args(2)))
	End Sub

End Module
