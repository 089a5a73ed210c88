Imports StedySoft.SenseSDK

' The options program, SettingsForm, as its users start and use it.
<Collection("Programs")>
Public Class OptionsProgramTests
    Implements IDisposable

    ''' <summary>
    ''' The field initializer runs before the constructor's NewProgramFolder, so the folder is
    ''' handed to the form afterwards.
    ''' </summary>
    Private ReadOnly _form As New SettingsForm()

    Public Sub New()
        NewProgramFolder()
        _form.strAppFolder = Folder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _form.Dispose()
        CleanUp()
    End Sub

    Private Function Item(ByVal name As String) As SensePanelItem
        ' senseListCtrl is reached through Member, as a Friend control's WithEvents property.
        Return CType(CType(Member(_form, "senseListCtrl"), SenseListControl)(name), SensePanelItem)
    End Function

    Private Function Text(ByVal index As Integer) As String
        Return SettingsForm.SelectedLanguageText(index)
    End Function

    Private Sub Type(ByVal name As String, ByVal value As String)
        Inner(Of TextBox)(Item(name)).Text = value
    End Sub

    ''' <summary>
    ''' Runs the OK menu handler with the given answers for its dialogs, in order.
    ''' </summary>
    Private Function Ok(ByVal ParamArray answers() As String) As List(Of String)
        Return WithDialogs(Sub() CallPrivate(_form, "MenuItem_OK_Click", Nothing, EventArgs.Empty), answers)
    End Function

    Private Function Settings() As String()
        Return IO.File.ReadAllLines(Path.Combine(Folder, "Settings.ini"))
    End Function

    ' Today's times as ipraytime gives them for these settings, as the calendar has them.
    Private Function IprayTime(ByVal ParamArray settings() As String) As String
        ' Writes the settings as an ipraytime file, runs it for today and turns today's row into a
        ' calendar line: yyyyMMdd, then the row's fields after its bracketed date.
        Dim file As String = Path.Combine(Folder, "iprayrc")
        IO.File.WriteAllLines(file, settings)
        Dim run As Process = Process.Start(New ProcessStartInfo("ipraytime", "--file " & file & " --brief --date " & Format(Now, "yyyyMMdd")) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' The row for today is the first output line holding the date in brackets as dd-MM-yyyy.
        Dim row As String = run.StandardOutput.ReadToEnd().Split(CChar(vbLf)).First(Function(l) l.Contains("[" & Format(Now, "dd-MM-yyyy") & "]"))
        ' Skip(1) drops the bracketed date field, leaving the six times.
        Return Format(Now, "yyyyMMdd") & " " & String.Join(" ", row.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Skip(1))
    End Function

    Private Function CalendarToday() As String
        ' Single fails when the calendar holds no line for today or more than one.
        Return IO.File.ReadAllLines(Path.Combine(Folder, Now.Year & "_Calendar.txt")).Single(Function(l) l.StartsWith(Format(Now, "yyyyMMdd")))
    End Function

    <Fact>
    Public Sub StartShowsTheListWithTheSavedSettings()
        WriteFile("Settings.ini", "http://updates.example/PrayerTimes/year", "", "Karachi", "Sindh", "PAKISTAN", "2", "0")
        WithDialogs(AddressOf _form.Show)
        Dim country As SensePanelComboItem = CType(Item("sTextCountry"), SensePanelComboItem)
        ' The country list holds 250 entries, and the saved country is selected among them.
        Assert.Equal(250, country.Items.Count)
        Assert.Equal("PAKISTAN", country.SelectedText)
        Assert.Equal("Karachi", Item("sTextCity").Text)
        Assert.Equal("Sindh", Item("sTextState").Text)
        Assert.False(Item("sTextZipCode").Visible)
        ' The saved "2" shows as Hanafi on; the OK test saves "2" after clicking Hanafi.
        Assert.Equal(ItemStatus.On, CType(Item("HanafiRadioItem"), SensePanelRadioItem).Status)
        Assert.Equal(ItemStatus.Off, CType(Item("IHMRadioItem"), SensePanelRadioItem).Status)
        Assert.Equal(Text(121), CType(Item("PTCMDComboItem"), SensePanelComboItem).SelectedText)
        ' The Fajr and Isha angle lists are hidden for a method that isn't custom.
        Assert.False(Item("FAIA1ComboItem").Visible Or Item("FAIA2ComboItem").Visible)
        Assert.Equal({"1", "1"}, {Item("EnableDhuhrInterval").Text, Item("EnableMagribInterval").Text})
        Assert.Equal(Text(135), CType(Item("DaylightCheckBox"), SensePanelCheckboxItem).PrimaryText)
        Assert.Equal("Salat Reminder - Options", CType(Member(_form, "senseSettingsHeader"), Control).Text)
        ' A second LoadCountriesInCombo leaves one divider with text 84, so reloading adds no
        ' duplicate.
        CallPrivate(_form, "LoadCountriesInCombo")
        Dim list As SenseListControl = CType(Member(_form, "senseListCtrl"), SenseListControl)
        Assert.Single(list.Controls.OfType(Of SensePanelDividerItem)(), Function(d) d.PrimaryText = Text(84))
    End Sub

    <Fact>
    Public Sub UsaAndCanadaTakeAZipCodeAndOtherCountriesACityAndState()
        WithDialogs(AddressOf _form.Show)
        ' Both USA and CANADA show only the zip code box.
        For Each country As String In {"USA", "CANADA"}
            Pick(Item("sTextCountry"), country)
            Assert.Equal({True, False, False}, {Item("sTextZipCode").Visible, Item("sTextCity").Visible, Item("sTextState").Visible})
        Next
        Pick(Item("sTextCountry"), "PAKISTAN")
        Assert.Equal({False, True, True}, {Item("sTextZipCode").Visible, Item("sTextCity").Visible, Item("sTextState").Visible})
    End Sub

    <Fact>
    Public Sub CustomMethodsShowTheAngleListsAndKeepThePicks()
        WithDialogs(AddressOf _form.Show)
        Dim method As SensePanelItem = Item("PTCMDComboItem")
        ' The custom method sets sPTCM to "6", and the angle picks are stored without the degree
        ' sign.
        Pick(method, Text(127))
        Assert.True(Item("FAIA1ComboItem").Visible And Item("FAIA2ComboItem").Visible)
        Pick(Item("FAIA1ComboItem"), "18.5" & Chr(176))
        Pick(Item("FAIA2ComboItem"), "17" & Chr(176))
        Assert.Equal({"6", "18.5", "17"}, {Field(_form, "sPTCM"), Field(_form, "fajrTwilight"), Field(_form, "ishaTwilight")})
        ' The custom method with an Isha interval sets "7"; the Isha list switches to minutes and
        ' ishaTwilight drops to "0".
        Pick(method, Text(127) & " " & Text(62) & " " & Text(128))
        Dim isha As SensePanelComboItem = CType(Item("FAIA2ComboItem"), SensePanelComboItem)
        Assert.Equal(Text(130), isha.SelectedText)
        Pick(isha, "90 " & Text(131))
        Assert.Equal({"7", "90", "0"}, {Field(_form, "sPTCM"), Field(_form, "ishaInterval"), Field(_form, "ishaTwilight")})
        ' Method text 122 sets "4" and hides both lists.
        Pick(method, Text(122))
        Assert.False(Item("FAIA1ComboItem").Visible Or isha.Visible)
        Assert.Equal("4", Field(_form, "sPTCM"))
    End Sub

    <Fact>
    Public Sub OkAsksForAPlaceAndACalculationMethod()
        WithDialogs(AddressOf _form.Show)
        Pick(Item("sTextCountry"), "PAKISTAN")
        ' With no city, the dialog caption is text 84 and the text 83 follows; with a city but no
        ' method, texts 90 and 89; neither writes Settings.ini.
        Assert.StartsWith(Text(84) & " | " & Text(83), Ok().Single())
        Type("sTextCity", "Karachi")
        Assert.StartsWith(Text(90) & " | " & Text(89), Ok().Single())
        Assert.False(IO.File.Exists(Path.Combine(Folder, "Settings.ini")))
    End Sub

    <Fact>
    Public Sub OkFetchesTheYearsTimesOfACityOrAZipIntoTheSettingsAndCalendar()
        WithDialogs(AddressOf _form.Show)
        Pick(Item("sTextCountry"), "PAKISTAN")
        Type("sTextCity", "Karachi")
        ' OnClick is called on the radio button inside the Hanafi item, as a tap would do.
        CallPrivate(Inner(Of RadioButton)(Item("HanafiRadioItem")), "OnClick", EventArgs.Empty)
        Pick(Item("PTCMDComboItem"), Text(126))
        Ok("OK")
        Dim saved As String() = Settings()
        Assert.Equal({"", "Karachi", "", "PAKISTAN", "2", "0"}, saved.Skip(1))
        Assert.StartsWith("http://updates.example/PrayerTimes/year?lat=24.8667&lon=67.05&tz=Asia/Karachi&", saved(0))
        Assert.Contains("&juristic=2&method=2&", saved(0))
        ' Today's calendar line must equal ipraytime's for Karachi at UTC+5 with method 2, Hanafi
        ' and the same offsets.
        Assert.Equal(IprayTime("Latitude: 24.8667", "Longitude: 67.05", "UTC: 5", "AngleMethod: 2", "Mathhab: 2", "OffsetList: 0 0 1 0 1 0", "DST: 0"), CalendarToday())
        ' The downloaded iNet.txt is gone after it has been turned into the calendar.
        Assert.False(IO.File.Exists(Path.Combine(Folder, "iNet.txt")))
        Assert.Equal("Karachi", Item("sTextCity").Text)

        Pick(Item("sTextCountry"), "USA")
        Type("sTextZipCode", "10001")
        Pick(Item("PTCMDComboItem"), Text(124))
        Ok("OK")
        saved = Settings()
        Assert.Equal({"10001", "", "", "USA", "2", "0"}, saved.Skip(1))
        Assert.Contains("&tz=America/New_York&", saved(0))
        ' ipraytime runs with the base offset and DST 0, so when New York is on daylight time at
        ' noon today each time after the date moves an hour later, e.g. 5:30 becomes 6:30.
        Dim utc As Double = TimeZoneInfo.FindSystemTimeZoneById("America/New_York").BaseUtcOffset.TotalHours
        Dim times As String() = IprayTime("Latitude: 40.7506", "Longitude: -73.9973", "UTC: " & utc, "AngleMethod: 4", "Mathhab: 2", "OffsetList: 0 0 1 0 1 0", "DST: 0").Split(" "c)
        If TimeZoneInfo.FindSystemTimeZoneById("America/New_York").IsDaylightSavingTime(Now.Date.AddHours(12)) Then
            times = times.Take(1).Concat(times.Skip(1).Select(Function(t) Format(Date.Parse(t).AddHours(1), "H:mm"))).ToArray()
        End If
        Assert.Equal(String.Join(" ", times), CalendarToday())
    End Sub

    <Fact>
    Public Sub AnUnknownPlaceLeavesTheSettingsAsTheyWere()
        WriteFile("Settings.ini", "link", "", "Karachi", "", "PAKISTAN", "2", "0")
        WithDialogs(AddressOf _form.Show)
        Type("sTextCity", "Atlantis")
        Pick(Item("PTCMDComboItem"), Text(126))
        Dim said As List(Of String) = Ok("OK")
        Assert.Contains(said, Function(s) s.Contains(Text(104)))
        Assert.Equal({"link", "", "Karachi", "", "PAKISTAN", "2", "0"}, Settings())
        Assert.False(IO.File.Exists(Path.Combine(Folder, Now.Year & "_Calendar.txt")))
        Dim okItem As MenuItem = CType(Member(_form, "MenuItem_OK"), MenuItem)
        ' The form and the OK item are enabled again after the failure, and stay enabled after an
        ' answer of "Cancel".
        Assert.True(_form.Enabled And okItem.Enabled)
        Ok("Cancel")
        Assert.True(okItem.Enabled)
    End Sub

    <Fact>
    Public Sub TheTimetableBecomesACalendarLineADay()
        ' A header line, then rows with a bracketed dd-MM-yyyy date and uneven spacing; the header
        ' is dropped and each row becomes yyyyMMdd and its six times.
        WriteFile("iNet.txt", "     Date         Fajr    Shorooq   Zuhr     Asr    Maghrib   Isha ", "[01-01-2026] 5:54 7:14 12:35 16:16 17:53 19:13", " [31-12-2026]     5:53     7:13    12:33    16:14    17:51    19:12")
        CallPrivate(_form, "FormatTimmingiNet")
        Assert.Equal({"20260101 5:54 7:14 12:35 16:16 17:53 19:13", "20261231 5:53 7:13 12:33 16:14 17:51 19:12"},
                     IO.File.ReadAllLines(Path.Combine(Folder, Now.Year & "_Calendar.txt")))
    End Sub

    <Fact>
    Public Sub ExitStartsTheMainProgram()
        WithDialogs(AddressOf _form.Show)
        ' ExecuteSalatReminder must start the main exe as a new process, found by Started.
        Dim program As Process = Started(Sub() CallPrivate(_form, "ExecuteSalatReminder"), "Salat Reminder - SMS.exe")
        Assert.NotNull(program)
        program.Kill()
    End Sub
End Class
