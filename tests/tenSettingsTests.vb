''' <summary>
''' Checks tenSettings against a temporary ini file. Saved values must read back from the same
''' object and from a fresh one, with names matched regardless of case. A missing known key returns
''' its default and is written out, while unknown names return an empty string, change nothing and
''' log to standard error. Dispose deletes each test's file.
''' </summary>
Public Class tenSettingsTests
	Implements IDisposable

	''' <summary>
	''' GetTempFileName creates the file empty, so each test starts with no sections.
	''' </summary>
	Private ReadOnly IniPath As String = Path.GetTempFileName()

	Public Sub Dispose() Implements IDisposable.Dispose
		File.Delete(IniPath)
	End Sub

	<Fact>
	Public Sub SavedSettingsReadBack()
		Dim settings As New tenSettings(IniPath)
		settings.SaveSetting("General", "UdpPort", "5000")
		settings.SaveSetting("Last", "Time", "04:00")
		settings.SaveSetting("General", "DbFileName", "energy.db3")
		settings.SaveSetting("General", "UdpPort", "5001")
		' The fresh instance proves the values reached the file.
		For Each reader In {settings, New tenSettings(IniPath)}
			' Odd casing must still match, and the later 5001 must replace 5000.
			Assert.Equal("5001", reader.GetSetting("GENERAL", "udpport"))
			Assert.Equal("04:00", reader.GetSetting("Last", "Time"))
			Assert.Equal("energy.db3", reader.GetSetting("General", "DbFileName"))
		Next
	End Sub

	<Fact>
	Public Sub MissingKnownKeyReturnsAndStoresItsDefault()
		Dim settings As New tenSettings(IniPath)
		Assert.Equal("3741", settings.GetSetting("General", "UdpPort"))
		Assert.Equal("0", settings.GetSetting("MonthlyEnergy", "Channel"))
		Assert.Equal(" ", settings.GetSetting("Last", "Time"))
		Assert.Equal({"[General]", "UdpPort=3741", "[MonthlyEnergy]", "Channel=0", "[Last]", "Time= "}, File.ReadAllLines(IniPath))
	End Sub

	<Fact>
	Public Sub UnknownSectionOrKeyReturnsEmptyAndIsLogged()
		Dim settings As New tenSettings(IniPath)
		Dim log As New StringWriter()
		Console.SetError(log)
		Assert.Equal("", settings.GetSetting("General", "Nope"))
		Assert.Equal("", settings.GetSetting("Nope", "UdpPort"))
		Assert.Equal("", File.ReadAllText(IniPath))
		' This valid call must not log, so the log must hold only the two lines below.
		settings.GetSetting("General", "UdpPort")
		Assert.Equal("tenEcmDbLogger: Invalid GetSetting Parms: General/Nope" & Environment.NewLine &
			"tenEcmDbLogger: Invalid GetSetting Parms: Nope/UdpPort" & Environment.NewLine, log.ToString())
	End Sub

	<Fact>
	Public Sub LongValueReadsBackWhole()
		Dim settings As New tenSettings(IniPath)
		Dim value As New String("x"c, 500)
		settings.SaveSetting("First", "Time", value)
		Assert.Equal(value, settings.GetSetting("First", "Time"))
	End Sub

End Class
