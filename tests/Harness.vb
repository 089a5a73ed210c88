Imports System.Reflection
Imports Microsoft.Win32

' Test helpers: a program folder and a device folder for each test, the programs' private
' members, and the modal dialogs answered as a user would.
Friend Module Harness
    Public ReadOnly Bin As String = Path.GetDirectoryName(GetType(Harness).Assembly.Location)
    Public ReadOnly UpdateFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "srsms-updates")).FullName
    Public ReadOnly Server As Process = StartServer()
    Public Folder As String

    Private Function StartServer() As Process
        Dim port As Integer = 20000 + Process.GetCurrentProcess().Id Mod 20000
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & port)
        Dim server As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}""", Path.Combine(Bin, "UpdateServer.exe"), port, UpdateFolder)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        server.StandardOutput.ReadLine()
        Return server
    End Function

    ' A new program folder (data files and programs copied from bin/), device folder and registry.
    Public Function NewProgramFolder() As String
        Folder = Path.Combine(Path.GetTempPath(), "srsms-" & Guid.NewGuid().ToString("N"))
        For Each file As String In Directory.GetFiles(Bin, "*", SearchOption.AllDirectories)
            Dim name As String = file.Substring(Bin.Length + 1)
            If name Like "Languages/*" OrElse name Like "Audio/*" OrElse name = "Icon.png" OrElse name Like "*.exe*" OrElse
               name Like "lib*.so" OrElse name Like "StedySoft*.dll" OrElse name Like "Microsoft.Windows*.dll" Then
                Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Folder, name)))
                IO.File.Copy(file, Path.Combine(Folder, name))
            End If
        Next
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Folder, "config"))
        Registry.CurrentUser.DeleteSubKeyTree("Software\Salat Reminder - SMS", False)
        FormMainPanel.strAppFolder = Folder
        Return Folder
    End Function

    Public Sub CleanUp()
        Directory.Delete(Folder, True)
        Registry.CurrentUser.DeleteSubKeyTree("Software\Salat Reminder - SMS", False)
    End Sub

    Public Function DeviceFile(ByVal name As String) As String()
        Dim file As String = Path.Combine(Folder, "config", "WindowsMobile", name)
        Return If(IO.File.Exists(file), IO.File.ReadAllLines(file), New String() {})
    End Function

    Public Sub WriteDeviceFile(ByVal name As String, ByVal ParamArray lines() As String)
        IO.File.WriteAllLines(Path.Combine(Directory.CreateDirectory(Path.Combine(Folder, "config", "WindowsMobile")).FullName, name), lines)
    End Sub

    Public Sub WriteFile(ByVal name As String, ByVal ParamArray lines() As String)
        IO.File.WriteAllLines(Path.Combine(Folder, name), lines)
    End Sub

    ' Settings.ini as the options program writes it, with line 7 (Set as Appointment).
    Public Sub WriteSettings(Optional ByVal appointment As String = "0")
        WriteFile("Settings.ini", "http://updates.example/PrayerTimes/year", "", "Karachi", "", "PAKISTAN", "2", appointment)
    End Sub

    ' This year's calendar with the given day's Fajr, sunrise, Dhuhr, Asr, Maghrib and Isha.
    Public Sub WriteCalendar(ByVal ParamArray days()() As Date)
        IO.File.WriteAllLines(Path.Combine(Folder, Now.Year & "_Calendar.txt"),
            From d In days Select Format(d(0), "yyyyMMdd") & " " & String.Join(" ", d.Select(Function(t) Format(t, "H:mm"))))
    End Sub

    ' Six times from now, whole minutes apart, not crossing midnight.
    Public Function Day(ByVal ParamArray minutes() As Integer) As Date()
        Dim start As Date = Now.AddSeconds(-Now.Second)
        Return minutes.Select(Function(m) start.AddMinutes(m)).ToArray()
    End Function

    ' Waits for the start of a minute when fewer than 15 seconds of this one are left.
    Public Sub AwayFromMinuteEnd()
        If Now.Second > 45 Then Threading.Thread.Sleep((61 - Now.Second) * 1000)
    End Sub

    ' The process of the program exe that action starts, found by its command line.
    Public Function Started(ByVal action As Action, ByVal exe As String) As Process
        Dim before As Integer() = Process.GetProcesses().Select(Function(p) p.Id).ToArray()
        action()
        Threading.Thread.Sleep(3000)
        Return Process.GetProcesses().Where(Function(p) Not before.Contains(p.Id)).
            FirstOrDefault(Function(p) IO.File.ReadAllText("/proc/" & p.Id & "/cmdline").Contains(exe))
    End Function

    Public Function CallPrivate(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
    End Function

    Public Function Field(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(target)
    End Function

    ' A Friend control of a form (its WithEvents property).
    Public Function Member(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target)
    End Function

    Public Function Inner(Of T As Control)(ByVal item As Control) As T
        Return item.Controls.OfType(Of T)().First()
    End Function

    ' A user's pick in a list item's combo box.
    Public Sub Pick(ByVal item As Control, ByVal text As String)
        Dim combo As ComboBox = Inner(Of ComboBox)(item)
        combo.SelectedIndex = combo.FindStringExact(text)
    End Sub

    ' Runs action, answering each dialog it shows with the next answer (then "OK"): a button's
    ' text, "type:TEXT" into its text box then OK, "pick:N" from its list then OK, or "click" on it.
    ' The azan notification's Stop link is clicked. Returns what each dialog said.
    Public Function WithDialogs(ByVal action As Action, ByVal ParamArray answers() As String) As List(Of String)
        Dim said As New List(Of String)
        Dim queue As New Queue(Of String)(answers)
        Dim handled As New HashSet(Of Form)
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    Dim stopLink As LinkLabel = AllControls(form).OfType(Of LinkLabel)().FirstOrDefault(Function(l) l.Text = "Stop")
                    If handled.Contains(form) OrElse Not form.Visible OrElse Not (form.Modal OrElse stopLink IsNot Nothing) Then Continue For
                    handled.Add(form)
                    said.Add(Describe(form))
                    If stopLink IsNot Nothing Then
                        CallPrivate(stopLink, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(stopLink.Links(0)))
                    Else
                        Answer(form, If(queue.Count > 0, queue.Dequeue(), "OK"))
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return said
    End Function

    Private Sub Answer(ByVal form As Form, ByVal answer As String)
        Dim controls As List(Of Control) = AllControls(form)
        If answer.StartsWith("type:") Then controls.OfType(Of TextBox)().First().Text = answer.Substring(5) : answer = "OK"
        If answer.StartsWith("pick:") Then controls.OfType(Of ListBox)().First().SelectedIndex = CInt(answer.Substring(5)) : answer = "OK"
        If answer = "click" Then CallPrivate(form, "OnClick", EventArgs.Empty) : Return
        Dim button As Button = controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = answer)
        If button IsNot Nothing Then button.PerformClick() Else form.Close()
    End Sub

    Private Function AllControls(ByVal parent As Control) As List(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c))).ToList()
    End Function

    ' The dialog's caption, the texts of its controls and its own text fields (a message box's).
    Private Function Describe(ByVal form As Form) As String
        Dim fields = From f In form.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)
                     Where f.FieldType Is GetType(String) Select CStr(f.GetValue(form))
        Return String.Join(" | ", {form.Text}.Concat(fields).Concat(AllControls(form).Select(Function(c) c.Text)))
    End Function
End Module

' Both test classes share one collection, whose end stops the server stand-in.
<CollectionDefinition("Programs")>
Public Class ProgramsCollection
    Implements ICollectionFixture(Of ServerStop)
End Class

Public Class ServerStop
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
    End Sub
End Class
