Imports Microsoft.Win32
Imports StedySoft.SenseSDK

' The main program, FormMainPanel, as its users start and use it.
<Collection("Programs")>
Public Class MainProgramTests
    Implements IDisposable

    ''' <summary>
    ''' Created in the constructor only after NewProgramFolder has set FormMainPanel.strAppFolder
    ''' and cleared the registry key, so the form reads the fresh folder and starts with no stored
    ''' settings.
    ''' </summary>
    Private ReadOnly _form As FormMainPanel
    ''' <summary>
    ''' Fajr, sunrise, Dhuhr, Asr, Maghrib and Isha at -90, -60, +30, +60, +90 and +120 minutes from
    ''' the start of the current minute, so Fajr and sunrise have passed and Dhuhr, index 2, is the
    ''' next prayer.
    ''' </summary>
    Private ReadOnly _today As Date() = Day(-90, -60, 30, 60, 90, 120)

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own program folder,
    ''' registry key and form.
    ''' </summary>
    Public Sub New()
        NewProgramFolder()
        _form = New FormMainPanel()
    End Sub

    ''' <summary>
    ''' The form is closed and disposed before CleanUp deletes the folder and registry key it was
    ''' using.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _form.Close()
        _form.Dispose()
        CleanUp()
    End Sub

    Private Function Item(ByVal name As String) As SensePanelItem
        Return CType(_form.sMainPanelListControl(name), SensePanelItem)
    End Function

    ''' <summary>
    ''' Shows the form while WithDialogs answers any dialog that loading raises with the given
    ''' answers in order and then "OK", and returns what each dialog said.
    ''' </summary>
    Private Function Start(ParamArray answers() As String) As List(Of String)
        Return WithDialogs(AddressOf _form.Show, answers)
    End Function

    ''' <summary>
    ''' OpenSubKey returns Nothing when the key is absent, so call this only after the program has
    ''' written its key.
    ''' </summary>
    Private Function Reg(ByVal name As String) As Object
        Return Registry.CurrentUser.OpenSubKey("Software\Salat Reminder - SMS").GetValue(name)
    End Function

    ''' <summary>
    ''' The ceruns.txt line expected for a wake: the prayer time minus offset minutes, a tab, then
    ''' the quoted exe path in Bin with ",bg"; for Dhuhr at 13:30 with the default offset the time
    ''' part reads 13:20.
    ''' </summary>
    Private Function WakeTime(ByVal prayer As Date, Optional ByVal offset As Integer = 10) As String
        Return Format(prayer.AddMinutes(-offset), "yyyy-MM-dd HH:mm") & vbTab & """" & Path.Combine(Bin, "Salat Reminder - SMS.exe") & """,bg"
    End Function

    <Fact>
    Public Sub StartShowsTodaysTimesWithTheNextPrayerAndCountsDown()
        WriteSettings()
        WriteCalendar(_today)
        Start()
        Dim fajr As SensePanelTimeItem = CType(Item("sFajarTime"), SensePanelTimeItem)
        ' The time item shows the calendar's H:mm time in 12-hour form with AM/PM, and sunrise
        ' appears only as Fajr's secondary text.
        Assert.Equal(Format(_today(0), "h:mm tt"), fajr.Time.ToString())
        Assert.Equal("Sunrise: " & Format(_today(1), "h:mm tt"), fajr.SecondaryText)
        ' With Dhuhr the next prayer, only sZoharTime of the five prayer items is enabled.
        Assert.Equal({False, True, False, False, False}, {"sFajarTime", "sZoharTime", "sAsarTime", "sMagribTime", "sIshaTime"}.Select(Function(n) Item(n).Enabled))
        Assert.False(Item("senseBtnStart").Enabled)
        Assert.True(Item("senseBtnStop").Enabled)
        Assert.Equal("Recipients", Item("senseBtnRecipient").Text)
        ' Calls the timer handler once, without waiting for the real timer; after one tick the
        ' minimize button counts down from 30 seconds.
        CallPrivate(_form, "Timer1_Tick", Nothing, EventArgs.Empty)
        Assert.Equal("Exiting in 30 seconds", Item("senseBtnMinimize").Text)
    End Sub

    <Fact>
    Public Sub StartWithoutSettingsOrCalendarSaysWhatIsMissing()
        ' Neither Settings.ini nor a calendar exists, so the header shows language text 41 and the
        ' app menu item stays disabled.
        Start()
        Assert.Equal(FormMainPanel.SelectedLanguageText(41), _form.itmHeader.Text)
        Assert.False(CType(Member(_form, "MenuApp"), MenuItem).Enabled)
        _form.Close()
        ' With settings written but still no calendar, a second form shows language text 40
        ' instead of 41.
        WriteSettings()
        Dim second As New FormMainPanel()
        WithDialogs(AddressOf second.Show)
        Assert.Equal(FormMainPanel.SelectedLanguageText(40), second.itmHeader.Text)
        second.Close()
    End Sub

    <Fact>
    Public Sub StartSchedulesTheNextWakeTimeWithItsTaskAndAppointment()
        WriteSettings(appointment:="1")
        WriteCalendar(_today)
        Start()
        ' Dhuhr is next, so the single wake line is 10 minutes before _today(2).
        Assert.Equal({WakeTime(_today(2))}, DeviceFile("ceruns.txt"))
        ' The subject uses a two-digit hour ("hh:mm tt"), unlike the time item's "h:mm tt".
        Dim subject As String = "Subject=Dhuhr prayer at " & Format(_today(2), "hh:mm tt")
        Assert.Single(DeviceFile("tasks.txt"), Function(t) t.Contains(subject) AndAlso t.Contains("Categories=Salat Reminder - SMS"))
        Assert.Single(DeviceFile("appointments.txt"), Function(a) a.Contains(subject))
    End Sub

    <Fact>
    Public Sub StopClearsTheScheduleTasksAndAppointmentsAndStartPutsThemBack()
        WriteSettings(appointment:="1")
        WriteCalendar(_today)
        ' Two identical tasks in the program's category are seeded; Stop leaves tasks.txt empty
        ' and Start then writes exactly one, so the duplicates don't survive.
        Dim task As String = "Subject=Dhuhr prayer at 01:00 PM" & vbTab & "Categories=Salat Reminder - SMS"
        WriteDeviceFile("tasks.txt", task, task)
        Start()
        ' The click handler takes the clicked item as its only argument.
        CallPrivate(_form, "OnButtonItemClick", Item("senseBtnStop"))
        Assert.Empty(DeviceFile("ceruns.txt"))
        Assert.Empty(DeviceFile("tasks.txt"))
        Assert.Empty(DeviceFile("appointments.txt"))
        Assert.True(Item("senseBtnStart").Enabled)
        Assert.False(Item("senseBtnStop").Enabled)
        CallPrivate(_form, "OnButtonItemClick", Item("senseBtnStart"))
        Assert.Single(DeviceFile("ceruns.txt"))
        Assert.Single(DeviceFile("tasks.txt"))
        Assert.Single(DeviceFile("appointments.txt"))
        Assert.False(Item("senseBtnStart").Enabled)
    End Sub

    <Fact>
    Public Sub AfterTheDaysLastPrayerTheNextRunIsTomorrowsFajr()
        Dim tomorrow As Date() = _today.Select(Function(t) t.AddDays(1)).ToArray()
        WriteSettings()
        ' All of today's times lie 250 to 300 minutes in the past, so no prayer is left today and
        ' the wake is 10 minutes before tomorrow's Fajr, taken from the calendar's second line.
        WriteCalendar(Day(-300, -290, -280, -270, -260, -250), tomorrow)
        Start()
        Assert.Equal({WakeTime(tomorrow(0))}, DeviceFile("ceruns.txt"))
        ' With tomorrow's line removed there is no next prayer, and Start shows a dialog carrying
        ' error code SBS01.
        WriteCalendar(Day(-300, -290, -280, -270, -260, -250))
        Dim said As List(Of String) = WithDialogs(Sub() CallPrivate(_form, "OnButtonItemClick", Item("senseBtnStart")))
        Assert.Contains(said, Function(s) s.Contains("ErrCode: SBS01"))
    End Sub

    <Fact>
    Public Sub ARunStartedAtAWakeTimeTextsEachRecipientSchedulesTheNextAndExits()
        ' Asr is 10 minutes ahead, so its wake time is the current minute; waiting out the last 15
        ' seconds keeps that minute from ending before the child run checks it.
        AwayFromMinuteEnd()
        Dim times As Date() = Day(-300, -290, -280, 10, 60, 120)
        WriteSettings()
        WriteCalendar(times)
        WriteFile("Recipient(s).txt", "15555550100;15555550123")
        Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Salat Reminder - SMS")
        ' Flush writes the value out before the separate process starts and reads the key.
        key.SetValue("Azan", "\")
        key.Flush()
        ' A separate mono process with the bg argument, as a scheduled wake starts it, which must
        ' finish within 60 seconds.
        Dim run As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Folder, "Salat Reminder - SMS.exe") & """ bg") With {.UseShellExecute = False})
        Assert.True(run.WaitForExit(60000))
        ' Each outbox line is a recipient, a tab, then the message naming Asr with its "hh:mm tt"
        ' time.
        Dim text As String = vbTab & "Asr prayer at " & Format(times(3), "hh:mm tt")
        Assert.Equal({"15555550100" & text, "15555550123" & text}, DeviceFile("outbox.txt"))
        ' The next wake is Maghrib, times(4); the path is Folder's copy of the exe, because that
        ' copy is the one that ran.
        Assert.Equal({WakeTime(times(4)).Replace(Bin, Folder)}, DeviceFile("ceruns.txt"))
        Assert.Empty(DeviceFile("sounds.txt"))
    End Sub

    <Fact>
    Public Sub AtFajrsWakeTimeTheFajrAzanPlaysAndDisabledSmsSendsNothing()
        ' Fajr is 10 minutes ahead, so starting the form lands on Fajr's wake minute.
        AwayFromMinuteEnd()
        WriteSettings()
        WriteCalendar(Day(10, 30, 60, 90, 120, 150))
        WriteFile("Recipient(s).txt", "15555550100")
        Registry.CurrentUser.CreateSubKey("Software\Salat Reminder - SMS").SetValue("DisableSMS", 1, RegistryValueKind.DWord)
        Dim said As List(Of String) = Start()
        ' The azan notification is recognised by its Stop link, which WithDialogs clicks, so
        ' sounds.txt holds a play of the Fajr azan followed by a stop.
        Assert.Contains(said, Function(s) s.StartsWith("Salat Reminder - Azan"))
        Assert.Equal({"play" & vbTab & Folder & "/Audio/Azan-Fajr.mp3", "stop" & vbTab}, DeviceFile("sounds.txt"))
        Assert.Empty(DeviceFile("outbox.txt"))
    End Sub

    <Fact>
    Public Sub OnlyTheWakeMinuteSendsAndEachRecipientGetsOne()
        WriteFile("Recipient(s).txt", "1")
        WriteSettings()
        WriteCalendar(_today)
        Start()
        ' SendIt sends to each of the three semicolon-separated numbers in strRecipient, not to
        ' the file's single one.
        _form.strRecipient = "1;2;3"
        _form.SendIt("x")
        Assert.Equal(3, DeviceFile("outbox.txt").Length)
        ' Nine minutes before Dhuhr is one minute past its wake minute (10 before), so CheckTime
        ' sends nothing and the count stays at 3.
        _form.TimeNow = _today(2).AddMinutes(-9).ToShortTimeString()
        CallPrivate(_form, "CheckTime")
        Assert.Equal(3, DeviceFile("outbox.txt").Length)
    End Sub

    <Fact>
    Public Sub RecipientsShowsTheSavedNumbersSavesEditsAndAddsAPickedContact()
        WriteSettings()
        WriteCalendar(_today)
        WriteFile("Recipient(s).txt", "15555550100")
        ' Contacts are tab-separated Key=Value lines; FileAs is the shown name and
        ' MobileTelephoneNumber the number added.
        WriteDeviceFile("contacts.txt", "FileAs=Ann" & vbTab & "MobileTelephoneNumber=15555550111", "FileAs=Bob" & vbTab & "MobileTelephoneNumber=15555550122")
        Start()
        ' "pick:1" picks the second contact, Bob, and "No" answers the next dialog; the picked
        ' number is appended after a semicolon.
        WithDialogs(Sub() CallPrivate(_form, "OnButtonItemClick", Item("senseBtnRecipient")), "pick:1", "No")
        Dim box As SensePanelTextboxItem = CType(Item("Recipients"), SensePanelTextboxItem)
        Assert.True(box.Parent Is _form.sMainPanelListControl)
        Assert.Equal("15555550100;15555550122", box.Text)
        Assert.Equal("15555550100;15555550122", IO.File.ReadAllText(Path.Combine(Folder, "Recipient(s).txt")))
        ' Typing in the inner text box saves the file at once, with no separate save step.
        Inner(Of TextBox)(box).Text = "111;222"
        Assert.Equal("111;222", IO.File.ReadAllText(Path.Combine(Folder, "Recipient(s).txt")))
        ' After the exit handler the text box item has left the list and the exit menu item reads
        ' "Exit".
        CallPrivate(_form, "MenuItem_Exit_Click", Nothing, EventArgs.Empty)
        Assert.False(box.Parent Is _form.sMainPanelListControl)
        Assert.Equal("Exit", CType(Member(_form, "MenuItem_Exit"), MenuItem).Text)
    End Sub

    <Fact>
    Public Sub TestSmsSendsTheMessageToEachRecipientAndNothingWithoutOne()
        Start()
        ' The answers go to the dialogs in order: Cancel, then the recipients, then the message
        ' text.
        WithDialogs(Sub() CallPrivate(_form, "MenuItem_SMSTest_Click", Nothing, EventArgs.Empty), "Cancel", "type:111;222", "type:hello")
        Assert.Equal({"111" & vbTab & "hello", "222" & vbTab & "hello"}, DeviceFile("outbox.txt"))
        ' With an empty recipient answer nothing is sent, so the outbox keeps its two lines.
        WithDialogs(Sub() CallPrivate(_form, "MenuItem_SMSTest_Click", Nothing, EventArgs.Empty), "Cancel", "type:")
        Assert.Equal(2, DeviceFile("outbox.txt").Length)
    End Sub

    <Fact>
    Public Sub MenuTogglesAreStoredAndKeptAfterARestart()
        WriteFile("Recipient(s).txt", "1")
        WriteSettings()
        WriteCalendar(_today)
        Start()
        ' The handlers run under WithDialogs because they may show dialogs; the first Azan click
        ' stores "\" and the second stores the path of an existing file.
        WithDialogs(Sub()
                        CallPrivate(_form, "MenuItemAzan_Click", Nothing, EventArgs.Empty)
                        Assert.Equal("\", Reg("Azan"))
                        CallPrivate(_form, "MenuItemAzan_Click", Nothing, EventArgs.Empty)
                        CallPrivate(_form, "MenuItemSMSDisabled_Click", Nothing, EventArgs.Empty)
                        CallPrivate(_form, "MenuApp_Click", Nothing, EventArgs.Empty)
                    End Sub)
        Assert.True(IO.File.Exists(CStr(Reg("Azan"))))
        Assert.Equal(1, Reg("DisableSMS"))
        Assert.Equal("1", IO.File.ReadAllLines(Path.Combine(Folder, "Settings.ini"))(6))
        _form.Close()
        ' A new form reads the registry and Settings.ini again, so all three checks show the
        ' toggles outlived the first form.
        Dim restarted As New FormMainPanel()
        WithDialogs(AddressOf restarted.Show)
        Assert.True(CType(Member(restarted, "MenuItemAzan"), MenuItem).Checked)
        Assert.True(CType(Member(restarted, "MenuItemSMSDisabled"), MenuItem).Checked)
        Assert.True(CType(Member(restarted, "MenuApp"), MenuItem).Checked)
        restarted.Close()
    End Sub

    <Fact>
    Public Sub ReminderTimeIsStoredAndMovesTheNextWakeTime()
        WriteSettings()
        WriteCalendar(_today)
        Start()
        ' The handler shows the ReminderTime item; setting 15 stores the string "15" under rTime.
        CallPrivate(_form, "MenuItemRTime_Click", Nothing, EventArgs.Empty)
        Inner(Of NumericUpDown)(Item("ReminderTime")).Value = 15
        Assert.Equal("15", Reg("rTime"))
        ' Exit rewrites the schedule with the 15-minute offset.
        WithDialogs(Sub() CallPrivate(_form, "MenuItem_Exit_Click", Nothing, EventArgs.Empty))
        Assert.Equal({WakeTime(_today(2), 15)}, DeviceFile("ceruns.txt"))
    End Sub

    <Fact>
    Public Sub SelectLanguageListsEachLanguageFileAndStoresThePick()
        WriteSettings()
        WriteCalendar(_today)
        ' A copy of the English file with only its first line changed, so the menu lists each file
        ' by its Language= value.
        Dim lines As String() = IO.File.ReadAllLines(Path.Combine(Folder, "Languages", "eng.Language"))
        lines(0) = "Language=Second"
        IO.File.WriteAllLines(Path.Combine(Folder, "Languages", "sec.Language"), lines)
        Start()
        Dim items As String() = CType(Member(_form, "MenuItemLanguageSelection"), MenuItem).MenuItems.Cast(Of MenuItem)().Select(Function(m) m.Text).ToArray()
        ' The menu order isn't fixed, so the texts are sorted before comparing.
        Assert.Equal({"English", "Second"}, items.OrderBy(Function(t) t))
        Dim said As List(Of String) = WithDialogs(Sub() CType(Member(_form, "MenuItemLanguageSelection"), MenuItem).MenuItems(Array.IndexOf(items, "Second")).PerformClick())
        Assert.EndsWith("sec.Language", CStr(Reg("Language")))
        Assert.Contains(said, Function(s) s.Contains(FormMainPanel.SelectedLanguageText(79)))
    End Sub

    <Fact>
    Public Sub UpdateStartMenuIconSetsItsValueAndSaysSo()
        Start()
        Dim said As List(Of String) = WithDialogs(Sub() CallPrivate(_form, "MenuItemUpdateIcon_Click", Nothing, EventArgs.Empty))
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey("Security\Shell\StartInfo\Start\Salat Reminder - SMS.lnk")
        ' The handler writes the folder, a backslash and Icon.png under the shortcut's key in
        ' HKLM.
        Assert.Equal(Folder & "\Icon.png", key.GetValue("Icon"))
        Assert.Contains(said, Function(s) s.Contains(FormMainPanel.SelectedLanguageText(23)))
    End Sub

    <Fact>
    Public Sub AboutDrawsTheIconAndTextsAndClosesOnAClick()
        Start()
        Dim drawn As Bitmap = Nothing
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim about As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Name = "SenseAboutBox")
                                   If about Is Nothing OrElse drawn IsNot Nothing Then Return
                                   drawn = New Bitmap(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
                                   Using g As Graphics = Graphics.FromImage(drawn)
                                       CallPrivate(about, "OnPaint", New PaintEventArgs(g, New Rectangle(Point.Empty, drawn.Size)))
                                   End Using
                               End Sub
        timer.Start()
        WithDialogs(Sub() CallPrivate(_form, "MenuItem_About_Click", Nothing, EventArgs.Empty), "click")
        timer.Dispose()
        Dim colours = From x In Enumerable.Range(0, drawn.Width) From y In Enumerable.Range(0, drawn.Height) Select drawn.GetPixel(x, y).ToArgb()
        Assert.Contains(Color.FromArgb(&H2E, &H7D, &H32).ToArgb(), colours)
        Assert.Contains(Color.White.ToArgb(), colours)
        Assert.DoesNotContain(Application.OpenForms.Cast(Of Form)(), Function(f) f.Name = "SenseAboutBox")
    End Sub

    <Fact>
    Public Sub CheckForUpdatesDownloadsANewerVersionAndSaysWhenThereIsNone()
        Start()
        ' VB array bounds are inclusive, so this is 6001 bytes.
        Dim cab(6000) As Byte
        cab(0) = 77
        IO.File.WriteAllBytes(Path.Combine(UpdateFolder, "SalatReminder-SMS.CAB"), cab)
        ' The update server was started with UpdateFolder, so it serves LatestVersion and the CAB
        ' from there.
        IO.File.WriteAllText(Path.Combine(UpdateFolder, "LatestVersion"), "1.0.0.1")
        Dim check = Function(answer As String) WithDialogs(Sub() CallPrivate(_form, "MenuItemUpdateCheck_Click", Nothing, EventArgs.Empty), answer)
        Dim said As List(Of String) = check("Yes")
        ' "Yes" accepts the download, and the CAB arrives byte for byte under Update with a "!"
        ' prefix.
        Assert.Contains(FormMainPanel.SelectedLanguageText(65), said(0))
        Assert.Equal(cab, IO.File.ReadAllBytes(Path.Combine(Folder, "Update", "!SalatReminder-SMS.CAB")))
        IO.File.WriteAllText(Path.Combine(UpdateFolder, "LatestVersion"), "1.0.0.0")
        said = check("OK")
        Assert.Contains(FormMainPanel.SelectedLanguageText(67), said(0))
        IO.File.WriteAllText(Path.Combine(UpdateFolder, "LatestVersion"), "")
        said = check("OK")
        Assert.Contains(FormMainPanel.SelectedLanguageText(69), said(0))
        IO.File.Delete(Path.Combine(UpdateFolder, "LatestVersion"))
        said = check("OK")
        Assert.Contains("ErrCode: UC01", said(0))
    End Sub

    <Fact>
    Public Sub CalendarSettingsStartsTheOptionsProgram()
        Start()
        ' Started records the running process ids, runs the handler, waits 3 seconds and picks the
        ' new process whose command line names the exe; it is killed so it doesn't outlive the
        ' test.
        Dim program As Process = Started(Sub() CallPrivate(_form, "ExecuteOptions"), "SRSMS_Options.exe")
        Assert.NotNull(program)
        program.Kill()
    End Sub
End Class
