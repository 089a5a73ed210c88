Imports System.Threading
Imports StedySoft.SenseSDK
Imports StedySoft.SenseSDK.DrawingCE
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Reflection
Imports Microsoft.Win32
Imports System.Net
Imports Microsoft.WindowsCE.Forms
Partial Public Class FormMainPanel
    Inherits Form

    'Power Management
#Region "GetHibernatefrom WinStartUp"
    ''' <summary>
    ''' Power-state flags for SetSystemPowerState. The code here passes only POWER_STATE_ON together
    ''' with POWER_FORCE: once when Load starts, and again at intervals during azan playback so the
    ''' screen is turned back on.
    ''' </summary>
    Const POWER_STATE_ON As Integer = &H10000
    Const POWER_STATE_OFF As Integer = &H20000
    Const POWER_STATE_SUSPEND As Integer = &H200000
    Private Const POWER_FORCE As Integer = 4096
    Const POWER_STATE_RESET As Integer = &H800000

#Region "Code for Screen Hidden from WinStartUp"
    ''' <summary>
    ''' Number of pixels that sip_EnabledChanged scrolled the list up when the input panel covered a
    ''' textbox item. It is kept so the list can later be scrolled down by exactly the same amount;
    ''' zero means there is nothing to undo.
    ''' </summary>
    Private _sipOffset As Integer = 0 ' deals with the input panel

    ''' <summary>
    ''' psState is marshalled as an ANSI string. Every call here passes Nothing for it, so the
    ''' StateFlags argument alone selects the power state.
    ''' </summary>
    Public Declare Function SetSystemPowerState Lib "Coredll" (<MarshalAs(UnmanagedType.LPStr)> ByVal psState As String, ByVal StateFlags As Integer, ByVal Options As Integer) As Integer

    ''' <summary>
    ''' Load sends -1 with this message on entry. Timer1_Tick renews the -1 on every tick. The
    ''' automatic-run exit in Load and the final countdown tick send 0 before the app exits.
    ''' </summary>
    Const PPN_UNATTENDEDMODE As Integer = 3

    '/*Appointment
    Public Declare Function CeRunAppAtTime Lib "coredll" (ByVal AppName As String, ByRef ExecTime As SYSTEMTIME) As Boolean
    ''' <summary>
    ''' This overload must be called with the same command string that senseBtnStart_Click
    ''' scheduled, which CancelCeSchedule rebuilds from FullAppName. A different string would leave
    ''' the earlier scheduled run in place.
    ''' </summary>
    Public Declare Function CeRunAppAtTime Lib "coredll" (ByVal AppName As String, ByVal ExecTime As IntPtr) As Boolean 'no time: the run is cancelled

    Private Declare Function PowerPolicyNotify Lib "coredll" (ByVal dwMessage As Integer, ByVal onOrOff As Integer) As Boolean

    ''' <summary>
    ''' The field order and the 16-bit widths follow the native SYSTEMTIME layout, because the
    ''' structure is passed by reference to CeRunAppAtTime. senseBtnStart_Click never sets wSecond
    ''' or wMilliseconds, so they stay zero and the run is scheduled on the whole minute.
    ''' </summary>
    Public Structure SYSTEMTIME
        Public wYear As Int16
        Public wMonth As Int16
        Public wDayOfWeek As Int16
        Public wDay As Int16 ' 1 + the number of the day in the month
        Public wHour As Int16 ' must be 0 - 23
        Public wMinute As Int16 ' must be 0 - 59
        Public wSecond As Int16 ' must be 0 - 59
        Public wMilliseconds As Int16 ' must be 0 - 999
    End Structure
#End Region

    Public booClicked As Boolean = True
    Private Const POWER_STATE_SCREENOFF As UInteger = &H400000
    Private Const POWER_STATE_BACKLIGHTON As UInteger = &H2000000
#End Region
    ''' <summary>
    ''' Main sets this flag when the process starts with any command-line argument. Load then
    ''' performs one scheduling pass and exits without showing the form.
    ''' </summary>
    Private Shared booRanAutomatically As Boolean = False
    ''' <summary>
    ''' Each member is passed unchanged to waveOutSetVolume as a single Integer. AzanCall raises the
    ''' volume to HIGH for playback and afterwards writes back whatever value waveOutGetVolume
    ''' returned.
    ''' </summary>
    Public Enum Volumes
        OFF = 0
        LOW = 858993459
        NORMAL = 1717986918
        MEDIUM = -1717986919
        HIGH = -858993460
        VERY_HIGH = -1
    End Enum
    ''' <summary>
    ''' This is the date whose times were last loaded by ChangeDay. RunIt_Sub, TimerThread and
    ''' Timer_Tick compare it with today as "MMddyyyy" strings, and reload the times when the day
    ''' has changed.
    ''' </summary>
    Public Shared AlarmDay As DateTime
    ''' <summary>
    ''' Minutes between the wake-up (SMS, azan, Outlook reminder) and the prayer time itself. Load
    ''' assigns it from the registry string "rTime", which defaults to "10", and
    ''' OnReminderTimeChange updates it.
    ''' </summary>
    Public TimeReminderOffset As Integer
    ''' <summary>
    ''' Short-time text of the moment being checked. CheckTime compares it by plain string equality
    ''' with each wake time formatted the same way, so a match happens only within the same minute.
    ''' </summary>
    Public TimeNow As String
    Public strProgFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Salat Reminder - SMS"
    Public strRecipient As String
    ''' <summary>
    ''' Holds the five prayer times of AlarmDay in the order Fajr, Zohar, Asar, Magrib, Isha. This
    ''' is the same 0 to 4 order used by intNextSalat, intTimeTo and the list item names. ChangeDay
    ''' replaces the whole array and keeps sunrise separately in dtSunrise, so sunrise never
    ''' triggers a reminder.
    ''' </summary>
    Public aSalatTimes(4) As DateTime
    Public dtSunrise As DateTime
    ''' <summary>
    ''' Folder of the running executable. Settings.ini, Recipient(s).txt, the yearly calendar, and
    ''' the Languages, Audio and Update folders are all resolved under it. It is Shared so that
    ''' SenseAboutBox can read it without a form instance.
    ''' </summary>
    Public Shared strAppFolder As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
    '/MAIN
    Public Timer As Threading.Timer
    ''' <summary>
    ''' Gates RunIt_Sub and TimerThread. Stop, Minimize and Exit clear it, and so does any failure
    ''' while sending SMS. After Load's first start pass, a True value (or an automatic launch)
    ''' makes the app exit at once.
    ''' </summary>
    Public RunIt As Boolean
    ''' <summary>
    ''' The next prayer time chosen by SetNextAlarm. senseBtnStart_Click resets it to Date.MinValue
    ''' before each search, so MinValue afterwards means no prayer time was left on the loaded day.
    ''' </summary>
    Public dtNewDate As Date
    ''' <summary>
    ''' Reference moment for scheduling. senseBtnStart_Click sets it to Now, and ChangeDay(True)
    ''' moves it to midnight of the next day. SetNextAlarm, GetTimeFromSystemTime, Timer_Tick and
    ''' WriteDayEnded read this value rather than the clock.
    ''' </summary>
    Public theNowDate As Date
    ''' <summary>
    ''' Countdown counter for Timer1_Tick. Load starts it at 1, and the form closes itself when it
    ''' reaches 31.
    ''' </summary>
    Public TicTicked As Int16
    ''' <summary>
    ''' Index of the next prayer, as returned by SetNextAlarm. It selects the subject text in
    ''' sSetAppointment and SetOutlookTask.
    ''' </summary>
    Public intTimeTo As Int16


    ''' <summary>
    ''' Holds 81 entries, filled from the first 81 lines of the selected language file. The numeric
    ''' indexes used throughout the form refer to those line positions, so reordering the file
    ''' changes every label.
    ''' </summary>
    Public Shared SelectedLanguageText(80) As String
    ''' <summary>
    ''' Built by splitting text 14 on commas: element (0) is the Exit caption and element (1) is the
    ''' Apply caption. MenuItem_Exit_Click compares the menu text with element (1) to tell whether a
    ''' child panel is open.
    ''' </summary>
    Public Shared ExitOrApply(1) As String
    ''' <summary>
    ''' The header text saved before a child panel replaces it. MenuItem_Exit_Click restores it when
    ''' the user applies.
    ''' </summary>
    Public Shared itmHeaderText As String = ""
    ''' <summary>
    ''' A one-minute Forms timer, created once by senseBtnMinimize_Click. Each tick reruns
    ''' senseBtnStart_Click.
    ''' </summary>
    Public TimerNew As System.Windows.Forms.Timer
    ''' <summary>
    ''' Index 0 to 4 of the next prayer. When SetNextAlarm finds no prayer still ahead, this keeps
    ''' its previous value.
    ''' </summary>
    Private intNextSalat As Integer
    Private senseDownloading As String

    ''' <summary>
    ''' A scratch reference that many methods reassign. Load's Finally clears it, and
    ''' senseBtnMinimize_Click only looks up the Minimize button while it is not Nothing.
    ''' </summary>
    Public oItm As SensePanelButtonItem 'used for easier button disabler
    ''' <summary>
    ''' Full path of the executable. Both CeRunAppAtTime calls wrap it in quotes and append ",bg".
    ''' </summary>
    Public FullAppName As String = System.Reflection.Assembly.GetExecutingAssembly.Location


    Private WithEvents Notification1 As Notification

    ''' <summary>
    ''' Built by splitting text 25 on commas: (0) is the unit word in the countdown, while (1) and
    ''' (2) replace "AM" and "PM" in displayed times and in subjects.
    ''' </summary>
    Public Shared SecAMPM() As String
    ''' <summary>
    ''' Built by splitting text 71 on commas: (0) is the title or the start of the download overlay
    ''' text, and (1) is the message shown when the update server answers with a status other than
    ''' OK.
    ''' </summary>
    Public Shared ConMsg() As String

    ''' <summary>
    ''' Sound handle filled by SndOpen in AzanCall and released by SndClose, either at the end of
    ''' AzanCall or in StopAzan.
    ''' </summary>
    Dim hSound As IntPtr
    ''' <summary>
    ''' Completion event returned by SndGetWaitHandle. AzanCall waits on it with no timeout when
    ''' playback is not dismissed.
    ''' </summary>
    Dim soundCompletePointer As IntPtr = IntPtr.Zero

    ''' <summary>
    ''' Reads exactly 81 lines and keeps the text between the first and the second "=" of each line;
    ''' for example "Key=Some text" stores "Some text". A line without "=", or a missing line, makes
    ''' index 1 fail. The exception is caught and reported, entries before it keep their new values,
    ''' and the three Split calls below are skipped, so SecAMPM, ExitOrApply and ConMsg stay as they
    ''' were.
    ''' </summary>
    Private Sub readLanguage()
        Dim LanguageReader As StreamReader = Nothing
        Try
            Dim LanguageLine As String
            Dim tempArray() As String
            LanguageLine = ""
            ' Passing "" asks only for the stored path. On first run that call also stores the
            ' default English file.
            LanguageReader = File.OpenText(SetOrGetLanguagePathInReg(""))
            Dim getIndex As Integer
            For getIndex = 0 To 80
                LanguageLine = LanguageReader.ReadLine
                tempArray = Split(LanguageLine, "=")
                SelectedLanguageText(getIndex) = tempArray(1)
            Next

            SecAMPM = Split(SelectedLanguageText(25), ",")
            ExitOrApply = Split(SelectedLanguageText(14), ",")
            ConMsg = Split(SelectedLanguageText(71), ",")
        Catch ex As Exception
            MessageBox.Show("ErrCode: RL01")
            MessageBox.Show(ex.Message)
        Finally
            If Not LanguageReader Is Nothing Then LanguageReader.Close()
            LanguageReader = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Reads only the first line of the file. When that line contains "Language=", the first nine
    ''' characters are cut off, so "Language=English" yields "English" and the marker is expected at
    ''' the very start. Any other first line gives "" after a warning, and GetLanguages then leaves
    ''' the file out of the menu.
    ''' </summary>
    Private Function GetLanguageName(ByVal strLanguageFile As String) As String
        Dim lanReader As StreamReader
        Dim strLanguage As String
        strLanguage = ""
        Try
            lanReader = New StreamReader(strLanguageFile)
            strLanguage = lanReader.ReadLine
            lanReader.Close()
            lanReader.Dispose()
            lanReader = Nothing
            If InStr(strLanguage, "Language=") > 0 Then
                strLanguage = strLanguage.Remove(0, 9)
            Else
                strLanguage = ""
                ' InStrRev returns the 1-based position of the last backslash, and Remove(0,
                ' position) drops everything up to and including it. For example "\A\eng.Language"
                ' gives position 3 and displays "eng.Language".
                MsgBox(SelectedLanguageText(80) & vbCrLf & "File: " & strLanguageFile.Remove(0, InStrRev(strLanguageFile, "\")))
            End If
        Catch ex As Exception
            MessageBox.Show("ErrCode: LANG01")
            MessageBox.Show(ex.Message)
        End Try
        Return strLanguage
    End Function
    ''' <summary>
    ''' Adds one menu entry per matching language file. The entry shows the name read from the file
    ''' and keeps the full path in Tag, which LanguageItemClicked writes to the registry.
    ''' </summary>
    Private Sub GetLanguages()
        Dim strFiles() As String
        Dim intFiles As Integer
        Dim mi As MenuItem
        Try
            strFiles = Directory.GetFiles((strAppFolder & "\Languages"), "???.Language")
            For intFiles = 0 To strFiles.Length - 1
                mi = New MenuItem()
                mi.Text = GetLanguageName(strFiles(intFiles))
                mi.Tag = strFiles(intFiles)

                If mi.Text <> "" Then
                    AddHandler mi.Click, AddressOf LanguageItemClicked
                    Me.MenuItemLanguageSelection.MenuItems.Add(mi)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("ErrCode: GL01")
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Stops scheduling, then stores the chosen file path. SelectedLanguageText is not reloaded
    ''' here; readLanguage reads the stored path on the next Load.
    ''' </summary>
    Private Sub LanguageItemClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        senseBtnMinimize_Click(Nothing, Nothing)
        senseBtnStop_Click(Nothing, Nothing)
        Application.DoEvents()
        Try
            Dim selectedMenuItem As MenuItem = CType(sender, MenuItem)
            If VerifyLanguage() Then
                SetOrGetLanguagePathInReg(selectedMenuItem.Tag)
                SenseAPIs.SenseMessageBox.Show(SelectedLanguageText(79), Me.Text, SenseMessageBoxButtons.OK)
            End If
        Catch ex As Exception
            MessageBox.Show("ErrCode: LIC01")
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    Private Function VerifyLanguage() As Boolean
        Try

            VerifyLanguage = True
        Catch ex As Exception
            MessageBox.Show("ErrCode: VG01")
            MessageBox.Show(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Combined getter and setter: "" means read, and a non-empty argument overwrites the stored
    ''' path. When no value exists yet, the argument is replaced by the default eng path, so a path
    ''' passed on that very first call is not stored. If the default file is missing, the app is
    ''' told to exit. The stored value is returned.
    ''' </summary>
    Private Function SetOrGetLanguagePathInReg(ByRef regValue As Object) As String
        Try
            Dim regKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Salat Reminder - SMS")
            ' GetValue returns Nothing for a missing value, and VB's loose comparison treats
            ' Nothing as equal to "". So the default branch runs both for a missing value and for
            ' an empty one.
            If regKey.GetValue("Language") = "" Then
                regValue = strAppFolder & "\Languages\eng.Language" 'default language set
                If File.Exists(regValue.ToString) Then
                    regKey.SetValue("Language", regValue, Microsoft.Win32.RegistryValueKind.String)
                Else
                    MsgBox("Language file is missing, please reinstall and try again.")
                    Application.Exit()
                End If
            Else
                If regValue <> "" Then
                    regKey.SetValue("Language", regValue, Microsoft.Win32.RegistryValueKind.String)

                End If
            End If
            SetOrGetLanguagePathInReg = regKey.GetValue("Language")
            regKey.Close()
        Catch ex As Exception
            SetOrGetLanguagePathInReg = ""
            MessageBox.Show("ErrCode: SOGL01")
            MessageBox.Show(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same getter/setter pattern for "rTime". Only numeric arguments are stored, and only that set
    ''' path updates TimeReminderOffset. For example, OnReminderTimeChange(15) stores "15", sets the
    ''' offset to 15 and returns "15". Text such as "abc" is ignored and the old value is returned.
    ''' On first run "10" is written whatever argument was given.
    ''' </summary>
    Private Function SetOrGetReminderTimeFromReg(ByRef regValue As Object) As String
        Try
            Dim regKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Salat Reminder - SMS")
            If regKey.GetValue("rTime") = "" Then
                regValue = "10" 'default 10 minutes before azan is called
                regKey.SetValue("rTime", regValue.ToString, Microsoft.Win32.RegistryValueKind.String)
            Else
                If regValue.ToString <> "" Then
                    If IsNumeric(regValue.ToString) Then
                        regKey.SetValue("rTime", regValue.ToString, Microsoft.Win32.RegistryValueKind.String)
                        TimeReminderOffset = CType(regValue.ToString, Integer)
                    End If
                End If
            End If
            SetOrGetReminderTimeFromReg = regKey.GetValue("rTime").ToString
            regKey.Close()
        Catch ex As Exception
            SetOrGetReminderTimeFromReg = ""
            MessageBox.Show("ErrCode: SOGRT01")
            MessageBox.Show(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the exact quoted path plus ",bg" used when scheduling, so that passing IntPtr.Zero
    ''' cancels that same scheduled run.
    ''' </summary>
    Private Sub CancelCeSchedule()
        Dim AppToRun As String = """" & FullAppName & """,bg" 'run background actions only (see last part of command ,bg)
        CeRunAppAtTime(AppToRun, IntPtr.Zero)
    End Sub

    ''' <summary>
    ''' Returns True only when the string is non-empty and every character passes Char.IsNumber. For
    ''' example "0123" gives True, while "12a" and "-5" give False because of 'a' and '-'.
    ''' </summary>
    Private Function IsNumber(ByVal StringToCheck As String) As Boolean
        Dim iLen As Integer
        Dim intChar As Integer
        If StringToCheck = "" Then
            IsNumber = False
        Else
            iLen = Len(StringToCheck) - 1

            For intChar = 0 To iLen

                If Not Char.IsNumber(StringToCheck.Chars(intChar)) Then
                    IsNumber = False
                    Exit Function
                End If

            Next
            IsNumber = True
        End If

    End Function
    ''' <summary>
    ''' Sends a test SMS. Recipients come from the saved file plus any contacts picked, the user can
    ''' edit them in an input box, and the message defaults to text 34 plus the current time. An
    ''' empty recipient list or an empty message cancels without sending.
    ''' </summary>
    Private Sub MenuItem_SMSTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem_SMSTest.Click
        Dim intRecipient As Integer
        Dim strMsg As String
        Dim strRecipients As String
        Dim selMulti() As String = Nothing
        strMsg = ""
        strRecipients = ""
        senseBtnMinimize_Click(Nothing, Nothing)
        Application.DoEvents()
        Dim strAddedContact As String

        strRecipients = GetRecipient()
        strAddedContact = sGetContact()
        ' The pieces are joined with ";" without trimming, so a file holding ";" plus one picked
        ' number "A" gives ";;A". Split then yields two empty entries before "A".
        If strAddedContact <> "" Then strRecipients = strRecipients & ";" & strAddedContact

        strRecipients = InputBox(SelectedLanguageText(28) & vbCrLf & SelectedLanguageText(29), SelectedLanguageText(30), strRecipients)
        If strRecipients <> "" Then
            strMsg = InputBox(SelectedLanguageText(31) & vbCrLf & SelectedLanguageText(32), SelectedLanguageText(33), (SelectedLanguageText(34) & ": " & Now()))
            If strMsg <> "" Then
                Try
                    ' Each piece between semicolons, empty ones included, goes to SendSMSMessage
                    ' in order. The first exception ends the loop, so recipients after the failing
                    ' one receive nothing.
                    selMulti = Split(strRecipients, ";")

                    For intRecipient = 0 To selMulti.Length - 1

                        SendSMSMessage(selMulti(intRecipient), strMsg)
                        ' The 300 ms pause sits between individual sends and blocks the UI thread
                        ' for the whole loop.
                        Thread.Sleep(300)
                    Next
                Catch ex As Exception
                    MessageBox.Show("ErrCode: SMST01")
                    MessageBox.Show(ex.Message)
                    RunIt = True
                    If Not Notification1 Is Nothing Then Notification1.Dispose()
                End Try
            End If
        End If
    End Sub

    ' This handles Form_OnClosing event to forcely dispose all the SenseSDK controls!
    Private Sub FormMainPanel_Closing(ByVal sender As System.Object,
             ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        DisposeAllBeforeClose()
    End Sub

    ''' <summary>
    ''' Minimizes, then stops (which cancels the scheduled run and removes this app's Outlook
    ''' items), tears down the UI, launches the options program, waits five seconds and exits.
    ''' Settings written by the options program are therefore read only on the next Load.
    ''' </summary>
    Private Sub MenuItem_Setings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem_Setings.Click
        Me.Enabled = False
        senseBtnMinimize_Click(Nothing, Nothing)
        Application.DoEvents()
        ' The handler ignores its sender, so "" works here just as Nothing does elsewhere.
        senseBtnStop_Click("", e)
        System.Threading.Thread.Sleep(500)
        DisposeAllBeforeClose()
        ExecuteOptions()
        Thread.Sleep(5000)
        Me.Finalize()
        Me.Close()
        Me.Dispose()
        Application.Exit()
    End Sub
    ''' <summary>
    ''' When SRSMS_Options.exe is absent, the code only shows text 35. MenuItem_Setings_Click still
    ''' goes on to exit afterwards.
    ''' </summary>
    Private Sub ExecuteOptions()
        Dim SRSMS_OptionsStartInfo As New ProcessStartInfo(Path.Combine(strAppFolder, "SRSMS_Options.exe"), "")
        If File.Exists(SRSMS_OptionsStartInfo.FileName) Then
            SRSMS_OptionsStartInfo.UseShellExecute = True
            Process.Start(SRSMS_OptionsStartInfo)
        Else
            MsgBox(SelectedLanguageText(35), MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Opens the recipient editor as a child page. A hidden "more" item holds a multiline textbox,
    ''' which is shown through ShowChildren. The header is swapped, and the Exit menu becomes Apply
    ''' until MenuItem_Exit_Click restores it. TimerNew is stopped while editing; Apply re-enables
    ''' it.
    ''' </summary>
    Private Sub senseBtnRecipient_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Me.Enabled = False
        senseBtnMinimize_Click(Nothing, Nothing)
        senseBtnStop_Click(Nothing, Nothing)
        Application.DoEvents()

        If TimerNew IsNot Nothing Then TimerNew.Enabled = False

        Application.DoEvents()

        Dim DataRecipient As String = ""

        DataRecipient = GetRecipient()
        Dim strAddedContact As String = sGetContact()
        If strAddedContact <> "" Then DataRecipient = DataRecipient & ";" & strAddedContact

        ' List items are looked up by name, so any earlier editor item is removed first to keep a
        ' single item called "RecipientListMoreItem".
        If sMainPanelListControl.ItemExists("RecipientListMoreItem") Then _
          sMainPanelListControl.RemoveItem("RecipientListMoreItem")

        Dim oItmMore As SensePanelMoreItem : oItmMore = New SensePanelMoreItem("RecipientListMoreItem")
        oItmMore.Visible = False


        Dim oItmText As SensePanelTextboxItem

        'remove leading ";"
        While DataRecipient.StartsWith(";")
            ' Strips every leading semicolon, so ";;A;B" becomes "A;B". Empty entries in the
            ' middle stay.
            DataRecipient = DataRecipient.Remove(0, 1)
        End While
        oItmText = New SensePanelTextboxItem
        oItmText.Name = "Recipients"
        oItmText.Text = DataRecipient
        oItmText.Multiline = True
        ' The Double result of the division is converted to Integer on assignment. For example a
        ' working area 268 pixels high gives 89.33, which becomes 89.
        oItmText.Height = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height / 3

        ' Start 1 with count -1 replaces every ") " in text 36, putting a line break after each
        ' ")". A sample of the expected semicolon format is then appended.
        oItmText.LabelText = Replace(SelectedLanguageText(36), ") ", ")" & vbCrLf, 1, -1, CompareMethod.Binary) & " ;" & vbCrLf & SelectedLanguageText(37) & ":" & vbCrLf & "     15555550100;15555550123"
        oItmText.ShowSeparator = False
        ' GotFocus is wired to the same handler as the input panel. Focusing the textbox while the
        ' panel is already up therefore still runs the scroll check.
        AddHandler oItmText.GotFocus, AddressOf sip_EnabledChanged
        ' Every text change rewrites Recipient(s).txt through OnApplyRecipient, so edits are saved
        ' before Apply is pressed.
        AddHandler oItmText.TextChanged, AddressOf OnApplyRecipient


        sMainPanelListControl.AddItem(oItmMore)
        oItmMore.Children.Add(oItmText)

        sMainPanelListControl.FocusedItem = sMainPanelListControl("RecipientListMoreItem")
        sMainPanelListControl.ShowChildren()

        itmHeaderText = itmHeader.Text
        MenuItem_Exit.Text = ExitOrApply(1)
        itmHeader.Text = SelectedLanguageText(12)
        Application.DoEvents()
        Dim srRecipient As StreamWriter
        If DataRecipient <> "" Then
            srRecipient = New StreamWriter(strAppFolder & "\Recipient(s).txt")
            srRecipient.Write(DataRecipient)
            srRecipient.Flush()
            srRecipient.Close()
        End If

        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Overwrites Recipient(s).txt with the whole textbox text. Empty text is stored as a single
    ''' ";", the same content Load writes when it creates the file.
    ''' </summary>
    Private Sub OnApplyRecipient(ByVal Sender As Object, ByVal e As Object)
        Dim txtText As SensePanelTextboxItem : txtText = CType(Sender, SensePanelTextboxItem)
        Dim strRecip As String
        If txtText.Text = "" Then strRecip = ";" Else strRecip = txtText.Text
        Dim srRecipient As New StreamWriter(strAppFolder & "\Recipient(s).txt")
        srRecipient.Write(strRecip)
        srRecipient.Flush()
        srRecipient.Close()
    End Sub

    ''' <summary>
    ''' Creates a fresh notification on every call and assigns it to AzanNotification, which
    ''' AzanCall polls. The icon comes from an embedded resource, and the balloon HTML carries a
    ''' Stop link. On failure the new notification is disposed.
    ''' </summary>
    Private Sub ConfigNotification()

        AzanNotification = New Notification()
        ' Set Icon (use .ico file)
        Try

            Dim assem As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
            AzanNotification.Icon = New Icon(assem.GetManifestResourceStream("SalatReminder.Masjid(16).ico"), 16, 16)
            AzanNotification.Caption = "Salat Reminder - " & SelectedLanguageText(42)
            AzanNotification.Critical = False
            Dim sNotificationHtml As New System.Text.StringBuilder
            sNotificationHtml.Append("<html><body>")
            sNotificationHtml.Append("<font color=""#444444""><b>Calling for Prayer...</b></font>")
            ' The link target "dissmiss" must stay identical to the string compared in
            ' OnResponseSubmitted, or tapping Stop will do nothing.
            sNotificationHtml.Append("<br><br><br><br><p align=""right""><a href=""dissmiss"">Stop</a></p>")
            sNotificationHtml.Append("</body></html>")
            AzanNotification.Text = sNotificationHtml.ToString
            ' Sets how long the balloon stays up initially, in seconds.
            AzanNotification.InitialDuration = 18


            AzanNotification.Visible = True

        Catch ex As Exception
            MessageBox.Show("ErrCode: CN01")
            MessageBox.Show(ex.Message)
            If Not AzanNotification Is Nothing Then AzanNotification.Dispose()
        End Try
    End Sub
    Private Sub OnBalloonChanged(ByVal obj As Object, _
    ByVal balevent As BalloonChangedEventArgs) Handles AzanNotification.BalloonChanged
        If (balevent.Visible = True) Then
        End If
    End Sub
    ''' <summary>
    ''' Tapping the Stop link disposes the notification and calls StopAzan. StopAzan sets
    ''' AzanNotification to Nothing, and that is the value AzanCall's wait loop checks to end
    ''' playback early.
    ''' </summary>
    Private Sub OnResponseSubmitted(ByVal obj As System.Object, _
                                    ByVal resevent As ResponseSubmittedEventArgs) Handles AzanNotification.ResponseSubmitted
        If (resevent.Response = "dissmiss") Then
            If Not AzanNotification Is Nothing Then AzanNotification.Dispose()
            StopAzan()
        End If
    End Sub
    ''' <summary>
    ''' Shows the contact picker repeatedly. Each OK appends the chosen contact's mobile number,
    ''' joined with ";", and the user is then asked whether to add another. Cancelling the first
    ''' dialog returns "". A contact without a mobile number adds an empty piece.
    ''' </summary>
    Private Function sGetContact() As String
        Dim chooseDialog As New Microsoft.WindowsMobile.Forms.ChooseContactDialog
        Dim ol As New Microsoft.WindowsMobile.PocketOutlook.OutlookSession
        chooseDialog.HideNew = True

        Dim result As DialogResult
        Dim strRecipient As String = ""
        Dim enumerator As Microsoft.WindowsMobile.PocketOutlook.ContactCollection.ContactCollectionEnumerator = _
            ol.Contacts.Items.GetEnumerator()

        Dim ansMsgBox As Integer

        chooseDialog.Title = SelectedLanguageText(12)
        result = chooseDialog.ShowDialog()

        If result = DialogResult.OK Then
            If strRecipient = "" Then
                strRecipient = chooseDialog.SelectedContact.MobileTelephoneNumber
            Else
                strRecipient = strRecipient & ";" & chooseDialog.SelectedContact.MobileTelephoneNumber
            End If
            ' The first follow-up question uses text 38, later ones use text 39 plus "?".
            ' Answering No, or cancelling the picker, ends the loop.
            ansMsgBox = MsgBox(SelectedLanguageText(38), vbYesNo + vbQuestion, SelectedLanguageText(39))

            Do While ansMsgBox = vbYes
                result = chooseDialog.ShowDialog()
                If result = DialogResult.OK Then
                    If strRecipient = "" Then
                        strRecipient = chooseDialog.SelectedContact.MobileTelephoneNumber
                    Else
                        strRecipient = strRecipient & ";" & chooseDialog.SelectedContact.MobileTelephoneNumber
                    End If
                    ansMsgBox = MsgBox(SelectedLanguageText(39) & "?", vbYesNo + vbQuestion, SelectedLanguageText(39))
                Else
                    ansMsgBox = vbNo
                End If
            Loop
        End If
        ol.Dispose()
        Return strRecipient


    End Function
    ''' <summary>
    ''' Returns the trimmed first line of Recipient(s).txt. A missing file gives "". A read error
    ''' also gives "" and clears RunIt.
    ''' </summary>
    Private Function GetRecipient() As String
        Dim srRecipient As StreamReader
        Try
            If File.Exists(strAppFolder & "\Recipient(s).txt") Then
                srRecipient = New StreamReader(strAppFolder & "\Recipient(s).txt")
                GetRecipient = srRecipient.ReadLine()
                GetRecipient = Trim(GetRecipient)
                srRecipient.Close()
                srRecipient.Dispose()
            Else
                GetRecipient = ""
            End If
        Catch ex As Exception
            GetRecipient = ""
            MessageBox.Show("ErrCode: GR01")
            MessageBox.Show(ex.Message)
            RunIt = False
            If Not Notification1 Is Nothing Then Notification1.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Assembles four bytes starting at offset, least significant first. For example {&amp;H10,
    ''' &amp;H27, 0, 0} gives 16 + 39 × 256 = 10000. offset + 3 must lie inside the array.
    ''' </summary>
    Private Function ConvertByteArray(ByVal byteArray() As Byte, ByVal offset As Int32) As UInt32
        Dim result As UInt32 = 0

        result += byteArray(offset)
        result += byteArray(offset + 1) * &H100UI
        result += byteArray(offset + 2) * &H10000UI
        result += byteArray(offset + 3) * &H1000000UI

        Return result
    End Function
    ''' <summary>
    ''' Expects a time and its meridiem separated by one space, such as "5:30 AM". Without a space,
    ''' element (1) does not exist and the call throws.
    ''' </summary>
    Private Function ShortTimeToDateTime(ByVal ConvThisTime As String)
        Dim returnThisDT() As String
        returnThisDT = Split(ConvThisTime, " ")
        ShortTimeToDateTime = Now.Date & returnThisDT(0) & ":00 " & returnThisDT(1)
    End Function

    ''' <summary>
    ''' Startup order: enter unattended mode and turn the screen on, then load the reminder offset
    ''' and the language texts before any text is used. A missing recipients file marks first use.
    ''' When Settings.ini exists, the flags are read and one start pass runs. After that the app
    ''' either exits (automatic run), shows the UI with a countdown, or reports a missing calendar.
    ''' </summary>
    Private Sub FormMainPanel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            MainPanel.Visible = False
            '//Power Cycle - WunderBar
            PowerPolicyNotify(PPN_UNATTENDEDMODE, -1) ' PPN_UNATTENDEDMODE is a constant of value 3
            SetSystemPowerState(Nothing, POWER_STATE_ON, POWER_FORCE) ' Turns the screen on
            ' End WunderBar
            Me.Hide()


            ' The returned string is converted to Integer implicitly. An empty string from a
            ' registry failure would throw here, and the outer Catch (L01) would then skip the
            ' rest of Load.
            TimeReminderOffset = Me.SetOrGetReminderTimeFromReg("")
            readLanguage()
            If Not File.Exists(strAppFolder & "\Recipient(s).txt") Then
                Dim srRecipient As New StreamWriter(strAppFolder & "\Recipient(s).txt")
                srRecipient.Write(";")
                srRecipient.Flush()
                srRecipient.Close()
                srRecipient.Dispose()
                srRecipient = Nothing
                ' On first use SMS sending is switched off, both on the menu and in the registry.
                ' No message goes out until the user unchecks the entry.
                MenuItemSMSDisabled.Checked = True
                CheckSMSDisabled(MenuItemSMSDisabled.Checked)
            End If

            If File.Exists(strAppFolder & "\Settings.ini") Then

                sAppointmentCheck()
                If sGetRegValue("DisableSMS") = 1 Then _
                      MenuItemSMSDisabled.Checked = True
                ' "\" is the stored off marker written by MenuItemAzan_Click. Any other path
                ' checks the menu, and on first run this call also stores the default audio path.
                If Me.SetOrGetAzanPathInReg("") <> "\" Then _
                    MenuItemAzan.Checked = True

                ' The start pass loads today's times and runs CheckTime, which sends the SMS and
                ' plays the azan when the current minute is a wake time. It then schedules the
                ' next wake and replaces the Outlook items.
                senseBtnStart_Click("", e)
                ' On an automatic launch the work is already done by the start pass above. The app
                ' leaves unattended mode and exits without showing the form.
                If RunIt Or booRanAutomatically Then
                    'block added for Motorola's wUI
                    PowerPolicyNotify(PPN_UNATTENDEDMODE, 0) ' PowerCycle back to off!
                    DisposeAllBeforeClose()
                    Me.Finalize()
                    Me.Close()
                    Me.Dispose()
                    Application.Exit()
                    If Not Notification1 Is Nothing Then Notification1.Dispose()
                    Environment.Exit(0) 'Mono's Application.Run does not return for a form disposed in its Load
                Else
                    ' The UI is shown only when the calendar file for the current year exists.
                    ' Otherwise the header shows text 40 instead.
                    If File.Exists(strAppFolder & "\" & Format(DateAndTime.Now, "yyyy") & "_Calendar.txt") Then

                        Me.Hide()
                        Me.Visible = False
                        showInterface()
                        ' After a successful start pass a wake-up is scheduled, so Start is
                        ' disabled and Stop enabled to match.
                        oItm = CType(sMainPanelListControl("senseBtnStart"), SensePanelButtonItem)
                        If Not oItm Is Nothing Then oItm.Enabled = False
                        oItm = CType(sMainPanelListControl("senseBtnStop"), SensePanelButtonItem)
                        If Not oItm Is Nothing Then oItm.Enabled = True
                        Me.Show()
                        Me.Visible = True

                        ' Timer1_Tick counts up from this value and closes the form at 31, unless
                        ' Minimize disables Timer1 first.
                        TicTicked = 1
                        Timer1.Enabled = True
                        AddHandler sip.EnabledChanged, AddressOf sip_EnabledChanged
                    Else
                        itmHeader.Text = SelectedLanguageText(40)
                        sMainPanelListControl.EndUpdate()


                    End If

                End If
            Else
                ' Without Settings.ini nothing is scheduled. The appointment menu is disabled,
                ' since its setting is stored on line seven of that file.
                itmHeader.Text = SelectedLanguageText(41)
                MenuApp.Enabled = False

            End If

        Catch ex As Exception
            MessageBox.Show("ErrCode: L01")
            MessageBox.Show(ex.Message)
        Finally
            ' Resets the shared button reference so no later handler acts on an item looked up
            ' during Load.
            oItm = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the input panel changes state and when a textbox item gets focus; nothing happens
    ''' while the panel is hidden. If the focused textbox ends below the visible desktop, the list
    ''' scrolls up by the overlap. For example, a bottom edge at 300 with a visible height of 180
    ''' scrolls by 120. Focusing any other item scrolls back by the stored offset.
    ''' </summary>
    Private Sub sip_EnabledChanged(ByVal sender As Object, ByVal e As EventArgs)
        If sip.Enabled Then
            ' Get the focused control and its location.
            Dim item As SenseListControl.ISenseListItem = Me.sMainPanelListControl.FocusedItem
            Dim rect1 As Rectangle = item.ClientRectangle
            ' ClientRectangle is relative to the list, so it is shifted by the list's top edge
            ' before being compared with desktop heights.
            rect1.Offset(0, sMainPanelListControl.Bounds.Top)

            If TypeOf item Is SensePanelTextboxItem Then

                If rect1.Bottom > sip.VisibleDesktop.Height Then
                    ' If the focused control is hidden by the SIP, calculate the 
                    '  amount it needs to be scrolled to make it visible, 
                    '  and keep the value to scroll back to its original 
                    '  location when the SIP goes away.
                    _sipOffset = Math.Abs(sip.VisibleDesktop.Height - rect1.Bottom)

                    ' Scroll the focused control up to be visible, above the SIP
                    sMainPanelListControl.ScrollList(-_sipOffset)
                    sMainPanelListControl.Invalidate()
                End If
            Else
                ' Scroll the focused control down 
                If Not _sipOffset.Equals(0) Then
                    sMainPanelListControl.ScrollList(_sipOffset)
                    sMainPanelListControl.Invalidate()
                End If
                '  to its original location.
                _sipOffset = 0

            End If

        End If
    End Sub

    ''' <summary>
    ''' Stops and disposes both timers first, so no tick can reach controls that are being torn
    ''' down. It then disposes the panel, the list and the menu. The list field is set to Nothing,
    ''' so handlers that index it without a null check must not run afterwards; each caller here
    ''' closes or exits right after.
    ''' </summary>
    Private Sub DisposeAllBeforeClose()

        Try
            Me.Enabled = False
            If Timer1 IsNot Nothing Then
                Timer1.Enabled = False
                Timer1.Dispose()
            End If
            If TimerNew IsNot Nothing Then
                TimerNew.Enabled = False

                TimerNew.Dispose()
            End If


            If Not MainPanel Is Nothing Then MainPanel.Dispose()

            If Not sMainPanelListControl Is Nothing Then
                sMainPanelListControl.FocusedItem = Me.sMainPanelListControl("sFajarTime")
                sMainPanelListControl.Refresh()
                sMainPanelListControl.Update()
                sMainPanelListControl.Visible = False
                sMainPanelListControl.EndUpdate()
                sMainPanelListControl.Refresh()
                sMainPanelListControl.Clear()
                sMainPanelListControl.SuspendLayout()
                sMainPanelListControl.Dispose()
                sMainPanelListControl = Nothing
            End If

            If Not mainMenu1 Is Nothing Then mainMenu1.Dispose()


        Catch ex As Exception
            MessageBox.Show("ErrCode: DABC01")
            MessageBox.Show(ex.Message)
            If Not Notification1 Is Nothing Then Notification1.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the whole main list once. Five read-only time rows come first, then two dividers (the
    ''' second hidden), then four buttons that all route to OnButtonItemClick by name. Finally the
    ''' next prayer is highlighted: its label is made bold and its row enabled, while the other rows
    ''' stay disabled and dimmed.
    ''' </summary>
    Private Sub showInterface()
        GetLanguages()
        Try
            MenuItem_Exit.Text = ExitOrApply(0)
            MenuItem_Menu.Text = SelectedLanguageText(15)
            MenuItem_About.Text = SelectedLanguageText(16)
            MenuItemUpdateCheck.Text = SelectedLanguageText(17)
            MenuItem_SMSTest.Text = SelectedLanguageText(18)
            MenuItemSMSDisabled.Text = SelectedLanguageText(19)
            MenuApp.Text = SelectedLanguageText(20)
            MenuItem_Setings.Text = SelectedLanguageText(21)
            MenuItemUpdateIcon.Text = SelectedLanguageText(22)
            MenuItemLanguageSelection.Text = SelectedLanguageText(26)
            MenuItemRTime.Text = SelectedLanguageText(27)
            MenuItemAzan.Text = SelectedLanguageText(42)

            Dim oItmTime As SensePanelTimeItem : oItmTime = New SensePanelTimeItem("sFajarTime")
            oItmTime.Name = "sFajarTime"
            oItmTime.PrimaryText = SelectedLanguageText(3) & ":"
            ' Only the Fajr row carries sunrise, as secondary text. The label text was formatted
            ' "h:mm tt" by ChangeDay, and the AM and PM markers are then swapped for SecAMPM(1)
            ' and SecAMPM(2).
            oItmTime.SecondaryText = SelectedLanguageText(4) & ": " & LabelSunrizeTime.Text
            'if french had quirks for meridiem
            oItmTime.SecondaryText = Replace(oItmTime.SecondaryText, "AM", SecAMPM(1))
            oItmTime.SecondaryText = Replace(oItmTime.SecondaryText, "PM", SecAMPM(2))
            oItmTime.AutoShowDialog = False
            ' The label text is parsed back into a Date. It was produced by Format in ChangeDay
            ' under the same culture, so both use the same time format.
            oItmTime.Time = New StedySoft.SenseSDK.Time(CType(LabelFajarTime.Text, Date))
            oItmTime.Enabled = False
            sMainPanelListControl.AddItem(oItmTime)

            oItmTime = New SensePanelTimeItem("sZoharTime")
            oItmTime.Name = "sZoharTime"
            oItmTime.PrimaryText = SelectedLanguageText(5) & ":"
            oItmTime.AutoShowDialog = False
            oItmTime.Time = New StedySoft.SenseSDK.Time(CType(LabelZoharTime.Text, Date))
            oItmTime.Enabled = False
            sMainPanelListControl.AddItem(oItmTime)

            oItmTime = New SensePanelTimeItem("sAsarTime")
            oItmTime.Name = "sAsarTime"
            oItmTime.PrimaryText = SelectedLanguageText(6) & ":"
            oItmTime.AutoShowDialog = False
            oItmTime.Time = New StedySoft.SenseSDK.Time(CType(LabelAsarTime.Text, Date))
            oItmTime.Enabled = False
            sMainPanelListControl.AddItem(oItmTime)

            oItmTime = New SensePanelTimeItem("sMagribTime")
            oItmTime.Name = "sMagribTime"
            oItmTime.PrimaryText = SelectedLanguageText(7) & ":"
            oItmTime.AutoShowDialog = False
            oItmTime.Time = New StedySoft.SenseSDK.Time(CType(LabelMagribTime.Text, Date))
            oItmTime.Enabled = False
            sMainPanelListControl.AddItem(oItmTime)

            oItmTime = New SensePanelTimeItem("sIshaTime")
            oItmTime.Name = "sIshaTime"
            oItmTime.PrimaryText = SelectedLanguageText(8) & ":"
            oItmTime.AutoShowDialog = False
            oItmTime.Time = New StedySoft.SenseSDK.Time(CType(LabelIshaTime.Text, Date))
            oItmTime.Enabled = False
            ' The height of the last time row is kept and reused for every button, so buttons and
            ' rows line up.
            Dim nHeight As Integer = oItmTime.Height
            sMainPanelListControl.AddItem(oItmTime)

            Dim oItmDevider As SensePanelDividerItem : oItmDevider = New SensePanelDividerItem("senseDevider1", "")
            oItmDevider.Name = "senseDevider1"
            sMainPanelListControl.AddItem(oItmDevider)


            oItmDevider = New SensePanelDividerItem("senseDevider2", "")
            oItmDevider.Name = "senseDevider2"
            oItmDevider.Visible = False
            sMainPanelListControl.AddItem(oItmDevider)

            Dim oBtn As SensePanelButtonItem : oBtn = New SensePanelButtonItem("senseBtnStart")
            oBtn.Height = nHeight
            oBtn.Text = SelectedLanguageText(9)
            oBtn.Name = "senseBtnStart"
            oBtn.ShowSeparator = False
            AddHandler oBtn.OnClick, AddressOf OnButtonItemClick
            sMainPanelListControl.AddItem(oBtn)


            oBtn = New SensePanelButtonItem("senseBtnStop")
            oBtn.Height = nHeight
            oBtn.Text = SelectedLanguageText(10)
            oBtn.Name = "senseBtnStop"
            oBtn.Enabled = False
            oBtn.ShowSeparator = False
            AddHandler oBtn.OnClick, AddressOf OnButtonItemClick
            sMainPanelListControl.AddItem(oBtn)

            oBtn = New SensePanelButtonItem("senseBtnRecipient")
            oBtn.Height = nHeight
            oBtn.Text = SelectedLanguageText(12)
            oBtn.Name = "senseBtnRecipient"
            oBtn.ShowSeparator = False
            AddHandler oBtn.OnClick, AddressOf OnButtonItemClick
            sMainPanelListControl.AddItem(oBtn)


            oBtn = New SensePanelButtonItem("senseBtnMinimize")
            oBtn.Height = nHeight
            oBtn.Text = ExitOrApply(0)
            oBtn.Name = "senseBtnMinimize"
            oBtn.ShowSeparator = False
            sMainPanelListControl.AddItem(oBtn)
            AddHandler oBtn.OnClick, AddressOf OnButtonItemClick


            oItm = CType(sMainPanelListControl("senseBtnStart"), SensePanelButtonItem)

            If Not oItm.Enabled Then
                If Not oItm Is Nothing Then oItm.Enabled = False
                oItm = CType(sMainPanelListControl("senseBtnStop"), SensePanelButtonItem)
                If Not oItm Is Nothing Then oItm.Enabled = True
            End If

            ' intNextSalat was set by SetNextAlarm during Load's start pass, so the highlighted
            ' row matches the scheduled wake-up.
            Select Case intNextSalat
                Case 0

                    Me.LabelFajarTime.Font = New Font("Tahoma", 8, FontStyle.Regular Or FontStyle.Bold)
                    Dim item As SensePanelTimeItem = CType(sMainPanelListControl("sFajarTime"), SensePanelTimeItem)
                    item.Enabled = True
                Case 1

                    Me.LabelZoharTime.Font = New Font("Tahoma", 8, FontStyle.Regular Or FontStyle.Bold)
                    Dim item As SensePanelTimeItem = CType(sMainPanelListControl("sZoharTime"), SensePanelTimeItem)
                    item.Enabled = True
                Case 2

                    Me.LabelAsarTime.Font = New Font("Tahoma", 8, FontStyle.Regular Or FontStyle.Bold)
                    Dim item As SensePanelTimeItem = CType(sMainPanelListControl("sAsarTime"), SensePanelTimeItem)
                    item.Enabled = True
                Case 3

                    Me.LabelMagribTime.Font = New Font("Tahoma", 8, FontStyle.Regular Or FontStyle.Bold)
                    Dim item As SensePanelTimeItem = CType(sMainPanelListControl("sMagribTime"), SensePanelTimeItem)
                    item.Enabled = True
                Case 4

                    Me.LabelIshaTime.Font = New Font("Tahoma", 8, FontStyle.Regular Or FontStyle.Bold)
                    Dim item As SensePanelTimeItem = CType(sMainPanelListControl("sIshaTime"), SensePanelTimeItem)
                    item.Enabled = True
            End Select


        Catch ex As Exception
            MessageBox.Show("ErrCode: SSI01")
            MessageBox.Show(ex.Message)
            If Not Notification1 Is Nothing Then Notification1.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Sense buttons pass only the sender. Dispatch is by Name, so the names given in showInterface
    ''' must match these literals. The clicked button is also left in oItm, which lets
    ''' senseBtnMinimize_Click find the Minimize button.
    ''' </summary>
    Private Sub OnButtonItemClick(ByVal Sender As Object)
        oItm = CType(Sender, SensePanelButtonItem)

        Select Case oItm.Name
            Case "senseBtnMinimize"
                senseBtnMinimize_Click(Nothing, Nothing)

            Case "senseBtnRecipient"
                senseBtnRecipient_Click(Nothing, Nothing)

            Case "senseBtnStop"
                senseBtnStop_Click(Nothing, Nothing)

            Case "senseBtnStart"
                senseBtnStart_Click(Nothing, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Deletes every task whose Categories is exactly "Salat Reminder - SMS". The loop runs
    ''' backwards so that removals do not shift items not yet visited. On Error Resume Next silently
    ''' skips any failing statement.
    ''' </summary>
    Private Sub RemoveAllOutlookTasks()

        Dim myTask As Microsoft.WindowsMobile.PocketOutlook.Task
        Dim omgr As New Microsoft.WindowsMobile.PocketOutlook.OutlookSession
        On Error Resume Next
        If omgr.Tasks.Items.Count > 0 Then
            For intTasks As Integer = omgr.Tasks.Items.Count - 1 To 0 Step -1
                myTask = omgr.Tasks.Items(intTasks)
                If myTask.Categories = "Salat Reminder - SMS" Then
                    omgr.Tasks.Items.Remove(myTask)
                End If
            Next
        End If
        omgr.Dispose()
        myTask = Nothing
        omgr = Nothing
    End Sub
    ''' <summary>
    ''' First counts this app's appointments. It then removes the first one found, rescanning from
    ''' index 0 after each removal, until two are left, so the last two in collection order survive.
    ''' For example, five matching appointments lose three. During Stop, every matching appointment
    ''' is removed.
    ''' </summary>
    Private Sub RemoveAllOutlookCalendar()
        Dim omgr As Microsoft.WindowsMobile.PocketOutlook.OutlookSession
        Dim item As Integer
        Dim appointment As Microsoft.WindowsMobile.PocketOutlook.Appointment
        Dim countTotal As Integer = 0
        Try
            omgr = New Microsoft.WindowsMobile.PocketOutlook.OutlookSession
            For item = 0 To omgr.Appointments.Items.Count - 1
                appointment = omgr.Appointments.Items(item)
                If appointment.Categories = "Salat Reminder - SMS" Then
                    countTotal = countTotal + 1
                End If
            Next
            item = 0
            ' The Stop button's caption acts as a flag. senseBtnStop_Click sets it to text 11 plus
            ' "..." before calling here and restores it afterwards.
            oItm = CType(sMainPanelListControl("senseBtnStop"), SensePanelButtonItem)
            Dim mRunIt As Boolean
            mRunIt = False
            If Not oItm Is Nothing Then
                If oItm.Text = SelectedLanguageText(11) & "..." Then mRunIt = True
            End If
            Do Until item = omgr.Appointments.Items.Count
                appointment = omgr.Appointments.Items(item)
                If appointment.Categories = "Salat Reminder - SMS" Then
                    If countTotal > 2 Or mRunIt Then
                        omgr.Appointments.Items.Remove(appointment)
                        item = 0
                        countTotal = countTotal - 1
                    Else
                        item = item + 1
                    End If
                Else
                    item = item + 1
                End If
            Loop
        Catch ex As Exception
            MessageBox.Show("ErrCode: RAOC01")
            MessageBox.Show(ex.Message)
        Finally
            appointment = Nothing
            If omgr IsNot Nothing Then omgr.Dispose()
            omgr = Nothing

        End Try

    End Sub
    ''' <summary>
    ''' Reads seven lines of Settings.ini and keeps the seventh. MenuApp is checked exactly when
    ''' that line compares equal to 1. MenuApp_Click writes the flag at the same position.
    ''' </summary>
    Private Sub sAppointmentCheck()
        Try
            Dim strSettingsLine As String
            Dim srReader As StreamReader
            strSettingsLine = ""
            Dim bDirExists As Boolean = Directory.Exists(strAppFolder)
            If bDirExists Then
                bDirExists = File.Exists(strAppFolder & "\Settings.ini")
                srReader = Nothing
                If bDirExists Then
                    srReader = File.OpenText(strAppFolder & "\Settings.ini")
                    strSettingsLine = srReader.ReadLine
                    strSettingsLine = srReader.ReadLine
                    strSettingsLine = srReader.ReadLine
                    strSettingsLine = srReader.ReadLine
                    strSettingsLine = srReader.ReadLine
                    strSettingsLine = srReader.ReadLine
                    strSettingsLine = srReader.ReadLine
                End If
                srReader.Dispose()
                srReader = Nothing
                MenuApp.Checked = (strSettingsLine = 1)
            End If


        Catch ex As Exception
            MessageBox.Show("ErrCode: SAC01")
            MessageBox.Show(ex.Message)
            If Not Notification1 Is Nothing Then Notification1.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Scans all appointments for this app's category with exactly this subject. Any error is
    ''' reported as False, in which case sSetAppointment will add the appointment.
    ''' </summary>
    Private Function CheckOutlookCalendarExist(ByVal appSubject As String) As Boolean
        Dim omgr As Microsoft.WindowsMobile.PocketOutlook.OutlookSession
        Dim item As Integer
        Dim appointment As Microsoft.WindowsMobile.PocketOutlook.Appointment
        Dim appExist As Boolean = False
        Try
            omgr = New Microsoft.WindowsMobile.PocketOutlook.OutlookSession
            For item = 0 To omgr.Appointments.Items.Count - 1
                appointment = omgr.Appointments.Items(item)
                If appointment.Categories = "Salat Reminder - SMS" Then
                    If appointment.Subject = appSubject Then
                        appExist = True
                    End If
                End If
            Next
        Catch ex As Exception
            appExist = False
        Finally
            appointment = Nothing
            If omgr IsNot Nothing Then omgr.Dispose()
            omgr = Nothing

        End Try
        Return appExist
    End Function
    ''' <summary>
    ''' appTime is the wake-up time plus the offset, that is, the prayer time itself. For example,
    ''' with a 10-minute offset, a wake at 12:55 gives appTime 13:05 and a reminder at 12:55. No
    ''' appointment is added when the same subject already exists or the appointment option is off.
    ''' </summary>
    Private Sub sSetAppointment(ByVal AppWakeUpTime As Date)
        Dim appSubject As String
        Dim appTime As Date
        appTime = AppWakeUpTime.AddMinutes(TimeReminderOffset)

        ' Text indexes 47, 49, 50, 51 and 52 map prayers 0 to 4. The same mapping appears in
        ' SetOutlookTask and CheckTime, and the three must stay in step.
        Select Case intTimeTo
            Case 0
                appSubject = SelectedLanguageText(47) & " " & Format(appTime, "hh:mm tt")
            Case 1
                appSubject = SelectedLanguageText(49) & " " & Format(appTime, "hh:mm tt")
            Case 2
                appSubject = SelectedLanguageText(50) & " " & Format(appTime, "hh:mm tt")
            Case 3
                appSubject = SelectedLanguageText(51) & " " & Format(appTime, "hh:mm tt")
            Case 4
                appSubject = SelectedLanguageText(52) & " " & Format(appTime, "hh:mm tt")
            Case Else
                appSubject = "Not good! :D"
        End Select
        'if french had quirks for meridiem
        appSubject = Replace(appSubject, "AM", SecAMPM(1))
        appSubject = Replace(appSubject, "PM", SecAMPM(2))

        If Not CheckOutlookCalendarExist(appSubject) Then
            Try
                If Me.MenuApp.Checked Then
                    Dim omgr As New Microsoft.WindowsMobile.PocketOutlook.OutlookSession
                    Dim appointment As Microsoft.WindowsMobile.PocketOutlook.Appointment
                    appointment = omgr.Appointments.Items.AddNew
                    ' Rebuilding the Date from its parts drops any fraction of a second.
                    appointment.Start = New Date(appTime.Year, appTime.Month, appTime.Day, appTime.Hour, appTime.Minute, appTime.Second)
                    ' While the azan option is on, the appointment's own dialog and sound are
                    ' turned off; the reminder LED stays on.
                    If Me.MenuItemAzan.Checked Then
                        appointment.ReminderDialog = False
                    Else
                        appointment.ReminderDialog = True
                    End If
                    appointment.ReminderLed = True
                    appointment.ReminderSet = True
                    If Me.MenuItemAzan.Checked Then
                        appointment.ReminderSound = False
                    Else
                        appointment.ReminderSound = True
                    End If

                    ' The appointment lasts as many minutes as the reminder offset, so it ends
                    ' TimeReminderOffset minutes after the prayer time.
                    appointment.Duration = TimeSpan.FromMinutes(Me.TimeReminderOffset)
                    appointment.Subject = appSubject
                    appointment.Categories = "Salat Reminder - SMS"

                    appointment.ReminderMinutesBeforeStart = Me.TimeReminderOffset
                    appointment.Update()
                    appointment = Nothing
                    omgr.Dispose()
                    omgr = Nothing

                End If
            Catch ex As Exception
                MessageBox.Show("ErrCode: ST01")
                MessageBox.Show(ex.Message)
                If Not Notification1 Is Nothing Then Notification1.Dispose()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Adds one Outlook task due at the wake-up time, with the prayer time in its subject. The
    ''' session and task fields are created when they are Nothing and released in Finally, so every
    ''' call works with new objects.
    ''' </summary>
    Private Sub SetOutlookTask(ByVal TaskWakeUpTime As Date)
        Dim strTaskSubject As String
        Try
            Select Case intTimeTo
                Case 0
                    strTaskSubject = SelectedLanguageText(47) & " " & Format(TaskWakeUpTime.AddMinutes(TimeReminderOffset), "hh:mm tt")
                Case 1
                    strTaskSubject = SelectedLanguageText(49) & " " & Format(TaskWakeUpTime.AddMinutes(TimeReminderOffset), "hh:mm tt")
                Case 2
                    strTaskSubject = SelectedLanguageText(50) & " " & Format(TaskWakeUpTime.AddMinutes(TimeReminderOffset), "hh:mm tt")
                Case 3
                    strTaskSubject = SelectedLanguageText(51) & " " & Format(TaskWakeUpTime.AddMinutes(TimeReminderOffset), "hh:mm tt")
                Case 4
                    strTaskSubject = SelectedLanguageText(52) & " " & Format(TaskWakeUpTime.AddMinutes(TimeReminderOffset), "hh:mm tt")
                Case Else
                    strTaskSubject = "Not good :D"
            End Select

            'if french had quirks for meridiem
            strTaskSubject = Replace(strTaskSubject, "AM", SecAMPM(1))
            strTaskSubject = Replace(strTaskSubject, "PM", SecAMPM(2))
            '/OutlookTask
            If mOutlookSession Is Nothing Then mOutlookSession = New Microsoft.WindowsMobile.PocketOutlook.OutlookSession
            If mTask Is Nothing Then mTask = New Microsoft.WindowsMobile.PocketOutlook.Task
            Dim tskReminder As Date = TaskWakeUpTime
            Dim tskDueDate As Date = TaskWakeUpTime
            Try
                'Create WakeUp Point
                tskReminder = TaskWakeUpTime
                tskDueDate = TaskWakeUpTime
                If MenuItemAzan.Checked Then
                    mTask.ReminderSound = False
                Else
                    mTask.ReminderSound = True
                End If
                mTask.ReminderDialog = True
                mTask.Subject = strTaskSubject
                mTask.DueDate = tskDueDate
                mTask.StartDate = tskReminder
                mTask.ReminderSet = True
                mTask.Categories = "Salat Reminder - SMS"
                mTask.ReminderTime = New Date(tskReminder.Year, tskReminder.Month, tskReminder.Day, tskReminder.Hour, tskReminder.Minute, tskReminder.Second)
                mTask.Body = strTaskSubject

                mOutlookSession.Tasks.Items.Add(mTask)
                mTask.Update()

            Catch ex As Exception
                MessageBox.Show("ErrCode: SOT01")
                MessageBox.Show(ex.Message)
                If Not Notification1 Is Nothing Then Notification1.Dispose()
            Finally
                mTask = Nothing
                If mOutlookSession IsNot Nothing Then mOutlookSession.Dispose()
                mOutlookSession = Nothing
            End Try
        Catch ex As Exception
            MessageBox.Show("ErrCode: SOT02")
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a reference point: theNowDate's month, day, hour and minute, second 1, plus 15
    ''' minutes. It then picks the prayer with the smallest non-negative distance from that point.
    ''' For example, at 12:50 the reference is 13:05:01, so a Zohar at 13:05 is excluded and Asar is
    ''' chosen. With the default 10-minute offset, the prayer just announced at wake-up falls inside
    ''' that window, so the following prayer is chosen.
    ''' </summary>
    Public Function SetNextAlarm() As Integer
        Try

            Dim aTime(4) As Double
            Dim tHoursTo As Double = -1
            Dim tSalatTime As Double

            Dim lTime As Integer

            Dim tSpan As TimeSpan
            Dim dtTimeNow As DateTime
            ' Starting at 24 hours lets any time later on the loaded day qualify.
            tSalatTime = 24
            lTime = 0

            dtTimeNow = Nothing
            TimeNow = theNowDate.ToShortTimeString
            ' Passing only hour and minute drops the seconds. GetTimeFromSystemTime adds second 1
            ' and takes the year from theNowDate.
            dtTimeNow = GetTimeFromSystemTime(theNowDate.Month, theNowDate.Day, theNowDate.Hour & ":" & theNowDate.Minute)
            dtTimeNow = DateAdd("n", 15, dtTimeNow) 'just go 15 minutes in the future, so we dont get the alarm go off due to processing

            For lTime = 0 To 4
                tSpan = aSalatTimes(lTime) - dtTimeNow
                aTime(lTime) = tSpan.TotalHours
            Next
            For lTime = 0 To 4
                tHoursTo = aTime(lTime)
                If tHoursTo >= 0 Then
                    If tSalatTime > tHoursTo Then
                        tSalatTime = tHoursTo
                        intNextSalat = lTime
                        dtNewDate = aSalatTimes(lTime)
                    End If
                End If
            Next

            ' All five labels are reset to regular 9-point first, so only the chosen prayer ends
            ' up bold.
            Me.LabelFajarTime.Font = New Font("Tahoma", 9, FontStyle.Regular)
            Me.LabelZoharTime.Font = New Font("Tahoma", 9, FontStyle.Regular)
            Me.LabelAsarTime.Font = New Font("Tahoma", 9, FontStyle.Regular)
            Me.LabelMagribTime.Font = New Font("Tahoma", 9, FontStyle.Regular)
            Me.LabelIshaTime.Font = New Font("Tahoma", 9, FontStyle.Regular)

            Dim item As SensePanelTimeItem = Nothing
            Select Case intNextSalat
                Case 0

                    Me.LabelFajarTime.Font = New Font("Tahoma", 8, FontStyle.Regular Or FontStyle.Bold)
                    item = CType(sMainPanelListControl("sFajarTime"), SensePanelTimeItem)
                Case 1

                    Me.LabelZoharTime.Font = New Font("Tahoma", 8, FontStyle.Regular Or FontStyle.Bold)
                    item = CType(sMainPanelListControl("sZoharTime"), SensePanelTimeItem)
                Case 2

                    Me.LabelAsarTime.Font = New Font("Tahoma", 8, FontStyle.Regular Or FontStyle.Bold)
                    item = CType(sMainPanelListControl("sAsarTime"), SensePanelTimeItem)
                Case 3

                    Me.LabelMagribTime.Font = New Font("Tahoma", 8, FontStyle.Regular Or FontStyle.Bold)
                    item = CType(sMainPanelListControl("sMagribTime"), SensePanelTimeItem)
                Case 4

                    Me.LabelIshaTime.Font = New Font("Tahoma", 8, FontStyle.Regular Or FontStyle.Bold)
                    item = CType(sMainPanelListControl("sIshaTime"), SensePanelTimeItem)
            End Select
            If Not item Is Nothing Then item.Enabled = True
            ' This check relies on the caller having reset dtNewDate to MinValue. When nothing was
            ' found, tomorrow's times are loaded (theNowDate moves to midnight) and the search
            ' repeats, which normally selects tomorrow's Fajr. If tomorrow is not in the calendar,
            ' intNextSalat keeps its old value.
            If dtNewDate = dtNewDate.MinValue Then
                If ChangeDay(True) Then SetNextAlarm()
            End If
            SetNextAlarm = intNextSalat

        Catch ex As Exception
            MessageBox.Show("ErrCode: SNA01")
            MessageBox.Show(ex.Message)
            If Not Notification1 Is Nothing Then Notification1.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' When RunIt is set, it refreshes TimeNow from the clock and reloads the day's times through
    ''' ChangeDay whenever AlarmDay is not today. Dates are compared as "MMddyyyy" strings.
    ''' </summary>
    Public Sub RunIt_Sub()

        Dim dtTimeNow As Date : dtTimeNow = Nothing
        Try
            If RunIt Then
                dtTimeNow = Date.Now
                If Format(AlarmDay, "MMddyyyy") = Format(DateAndTime.Today, "MMddyyyy") Then
                    TimeNow = dtTimeNow.ToShortTimeString
                Else
                    If Format(AlarmDay, "MMddyyyy") <> Format(DateAndTime.Today, "MMddyyyy") Then
                        If ChangeDay(False) Then
                            TimeNow = dtTimeNow.ToShortTimeString
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("ErrCode: RI01")
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same day check as RunIt_Sub, followed by CheckTime. A reload failure skips both.
    ''' </summary>
    Public Sub TimerThread()
        Dim dtTimeNow As Date : dtTimeNow = Nothing
        If RunIt Then
            dtTimeNow = Date.Now

            If Format(AlarmDay, "MMddyyyy") = Format(DateAndTime.Today, "MMddyyyy") Then
                TimeNow = dtTimeNow.ToShortTimeString
                CheckTime()
            Else
                If Format(AlarmDay, "MMddyyyy") <> Format(DateAndTime.Today, "MMddyyyy") Then
                    If ChangeDay(False) Then
                        TimeNow = dtTimeNow.ToShortTimeString
                        CheckTime()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses SYSTEMTIME only as staging. The hour and minute strings convert implicitly to Int16,
    ''' the year comes from theNowDate, and the second is fixed at 1. For example, (3, 7, "13:5")
    ''' gives 7 March of that year at 13:05:01. On failure it reports the error and returns the
    ''' default Date.
    ''' </summary>
    Private Function GetTimeFromSystemTime(ByVal intMonth As Integer, ByVal intDay As Integer, ByVal intHourMin As String) As Date
        Dim ddtR As SYSTEMTIME = Nothing
        Try
            Dim hrminArray() As String
            hrminArray = Split(intHourMin, ":")

            ddtR.wDay = intDay
            ddtR.wHour = hrminArray(0)
            ddtR.wMilliseconds = 0
            ddtR.wMinute = hrminArray(1)
            ddtR.wMonth = intMonth
            ddtR.wSecond = 1
            ddtR.wYear = theNowDate.Year
            GetTimeFromSystemTime = New Date(ddtR.wYear, ddtR.wMonth, ddtR.wDay, ddtR.wHour, ddtR.wMinute, ddtR.wSecond)
        Catch ex As Exception
            MessageBox.Show("ErrCode: GTFST01")
            MessageBox.Show(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Marker files named by date ("yyyyMMdd") in the app folder. The default call creates an empty
    ''' file for theNowDate; DeleteIt removes the one for the day before.
    ''' </summary>
    Private Sub WriteDayEnded(Optional ByVal DeleteIt As Boolean = False)
        Dim swDayEnded As StreamWriter = Nothing
        Dim strPrevFileName As String : strPrevFileName = Format(DateAdd("d", -1, theNowDate), "yyyyMMdd")
        If DeleteIt Then
            If File.Exists(strAppFolder & "\" & strPrevFileName) Then File.Delete(strAppFolder & "\" & strPrevFileName)
        Else
            swDayEnded = New StreamWriter(strAppFolder & "\" & Format(theNowDate, "yyyyMMdd"))
            swDayEnded.Flush()
            swDayEnded.Close()
        End If
    End Sub
    ''' <summary>
    ''' Cancels everything that is scheduled. While cleanup runs, the Stop caption shows text 11
    ''' plus "...", which makes RemoveAllOutlookCalendar delete all of this app's appointments.
    ''' Afterwards Start is enabled, Stop disabled and all five rows dimmed. senseBtnMinimize_Click,
    ''' called at the start, enables TimerNew, so a start pass follows on its next tick unless
    ''' TimerNew is disabled.
    ''' </summary>
    Private Sub senseBtnStop_Click(ByVal sender As Object, ByVal e As System.EventArgs)


        RunIt = False
        Me.Enabled = False
        senseBtnMinimize_Click(Nothing, Nothing)
        Application.DoEvents()

        oItm = CType(sMainPanelListControl("senseBtnStop"), SensePanelButtonItem)
        If Not oItm Is Nothing Then
            oItm.Text = SelectedLanguageText(11) & "..."
            oItm.Enabled = False
        End If
        oItm = CType(sMainPanelListControl("senseBtnStart"), SensePanelButtonItem)
        If Not oItm Is Nothing Then
            oItm.Text = SelectedLanguageText(9)
        End If
        Me.Refresh()

        CancelCeSchedule()
        RemoveAllOutlookTasks()
        RemoveAllOutlookCalendar()

        oItm = CType(sMainPanelListControl("senseBtnStart"), SensePanelButtonItem)
        If Not oItm Is Nothing Then
            oItm.Enabled = True
        End If
        oItm = CType(sMainPanelListControl("senseBtnStop"), SensePanelButtonItem)
        If Not oItm Is Nothing Then
            oItm.Text = SelectedLanguageText(10)
        End If
        If Not oItm Is Nothing Then
            oItm.Enabled = False
        End If

        Me.LabelFajarTime.Font = New Font("Tahoma", 8, FontStyle.Regular Or FontStyle.Bold)
        Dim item As SensePanelTimeItem = CType(sMainPanelListControl("sFajarTime"), SensePanelTimeItem)
        If Not item Is Nothing Then
            item.Enabled = False
        End If
        Me.LabelZoharTime.Font = New Font("Tahoma", 8, FontStyle.Regular Or FontStyle.Bold)
        item = CType(sMainPanelListControl("sZoharTime"), SensePanelTimeItem)
        If Not item Is Nothing Then
            item.Enabled = False
        End If
        Me.LabelAsarTime.Font = New Font("Tahoma", 8, FontStyle.Regular Or FontStyle.Bold)
        item = CType(sMainPanelListControl("sAsarTime"), SensePanelTimeItem)
        If Not item Is Nothing Then
            item.Enabled = False
        End If
        Me.LabelMagribTime.Font = New Font("Tahoma", 8, FontStyle.Regular Or FontStyle.Bold)
        item = CType(sMainPanelListControl("sMagribTime"), SensePanelTimeItem)
        If Not item Is Nothing Then
            item.Enabled = False
        End If
        Me.LabelIshaTime.Font = New Font("Tahoma", 8, FontStyle.Regular Or FontStyle.Bold)
        item = CType(sMainPanelListControl("sIshaTime"), SensePanelTimeItem)
        If Not item Is Nothing Then
            item.Enabled = False
        End If
        Me.sMainPanelListControl.Refresh()
        Me.sMainPanelListControl.EndUpdate()
        Me.Enabled = True
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Loads today's times (and stops if the calendar has no line for today). CheckTime then does
    ''' the wake-up work if this minute is a wake time. After that it finds the next prayer,
    ''' schedules the executable for the prayer time minus the offset, and replaces the Outlook task
    ''' and appointment. For example, with a 10-minute offset and Asar at 16:30, the next launch is
    ''' at 16:20.
    ''' </summary>
    Private Sub senseBtnStart_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            theNowDate = DateAndTime.Now
            If Not ChangeDay(False) Then Exit Sub
            TimeNow = theNowDate.ToShortTimeString
            CheckTime()
            dtNewDate = Date.MinValue
            intTimeTo = SetNextAlarm()
            ' When SetNextAlarm found nothing, dtNewDate is Date.MinValue and subtracting minutes
            ' throws. The Catch (SBS01) then leaves the buttons unchanged.
            Dim dtWakeUp As Date = dtNewDate.AddMinutes(-TimeReminderOffset)
            Dim ExecTime As SYSTEMTIME
            ExecTime.wYear = dtWakeUp.Year
            ExecTime.wMonth = dtWakeUp.Month
            ExecTime.wDayOfWeek = dtWakeUp.DayOfWeek
            ExecTime.wDay = dtWakeUp.Day
            ExecTime.wHour = dtWakeUp.Hour
            ExecTime.wMinute = dtWakeUp.Minute
            ' The command string must stay identical to the one in CancelCeSchedule for Stop to
            ' cancel this run.
            CeRunAppAtTime("""" & FullAppName & """,bg", ExecTime)
            ' Removing before adding keeps a single task. Appointments are trimmed to the last two
            ' before the new one is added.
            RemoveAllOutlookTasks()
            SetOutlookTask(dtWakeUp)
            RemoveAllOutlookCalendar()
            sSetAppointment(dtWakeUp)
            oItm = CType(sMainPanelListControl("senseBtnStart"), SensePanelButtonItem)
            If Not oItm Is Nothing Then oItm.Enabled = False
            oItm = CType(sMainPanelListControl("senseBtnStop"), SensePanelButtonItem)
            If Not oItm Is Nothing Then oItm.Enabled = True
        Catch ex As Exception
            MessageBox.Show("ErrCode: SBS01")
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    'reads the day of theNowDate (the next day when booNextDay) from the year's calendar
    Public Function ChangeDay(ByVal booNextDay As Boolean) As Boolean
        Try
            ' Moving to the next day also drops the time of day, so the later search in
            ' SetNextAlarm starts from just after midnight.
            If booNextDay Then theNowDate = theNowDate.Date.AddDays(1)
            Dim strCalendar As String = strAppFolder & "\" & Format(theNowDate, "yyyy") & "_Calendar.txt"
            If Not File.Exists(strCalendar) Then Return False
            Dim aLabels() As Label = {LabelFajarTime, LabelSunrizeTime, LabelZoharTime, LabelAsarTime, LabelMagribTime, LabelIshaTime}
            ' Each calendar line holds a yyyyMMdd key followed by six space-separated values that
            ' TimeSpan.Parse accepts, in the order Fajr, sunrise, Zohar, Asar, Magrib, Isha.
            ' Returns False without an error when the file or the day is missing. A parse failure
            ' is reported and also returns False, possibly after some labels were already updated.
            For Each strDay As String In File.ReadAllLines(strCalendar)
                Dim aDay() As String = Split(strDay, " ")
                If aDay(0) = Format(theNowDate, "yyyyMMdd") Then
                    Dim aTimes(5) As Date
                    For intTime As Integer = 0 To 5
                        aTimes(intTime) = theNowDate.Date.Add(TimeSpan.Parse(aDay(intTime + 1)))
                        aLabels(intTime).Text = Format(aTimes(intTime), "h:mm tt")
                    Next
                    dtSunrise = aTimes(1)
                    ' Sunrise is left out, so aSalatTimes(i) equals aTimes(i + 1) for every i from
                    ' 1 to 4.
                    aSalatTimes = New Date() {aTimes(0), aTimes(2), aTimes(3), aTimes(4), aTimes(5)}
                    AlarmDay = theNowDate.Date
                    Return True
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("ErrCode: CD01")
            MessageBox.Show(ex.Message)
        End Try
        Return False
    End Function

    'at a wake time: the SMS naming the prayer and its time, and the azan
    Private Sub CheckTime()
        ' Entry i holds the text index for prayer i. It must match the subjects chosen in
        ' sSetAppointment and SetOutlookTask.
        Dim aSalatText() As Integer = {47, 49, 50, 51, 52}
        For intSalat As Integer = 0 To 4
            ' The comparison is made on short-time strings. It matches only during the exact
            ' minute that lies the offset before a prayer, and only when TimeNow was formatted the
            ' same way.
            If TimeNow = aSalatTimes(intSalat).AddMinutes(-TimeReminderOffset).ToShortTimeString Then
                ' Recipients are reread from the file at each match, so edits take effect without
                ' restarting.
                strRecipient = GetRecipient()
                SendIt(SelectedLanguageText(aSalatText(intSalat)) & " " & Format(aSalatTimes(intSalat), "hh:mm tt"))
                ' AzanCall runs synchronously. The start pass, including scheduling the next
                ' wake-up, waits until playback ends or is dismissed.
                AzanCall(intSalat = 0)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Used only by SetOutlookTask, which creates them on demand and sets both back to Nothing
    ''' after each task.
    ''' </summary>
    Dim mOutlookSession As Microsoft.WindowsMobile.PocketOutlook.OutlookSession
    Dim mTask As Microsoft.WindowsMobile.PocketOutlook.Task

    Public Sub MenuItem_About_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem_About.Click
        Me.Enabled = False
        senseBtnMinimize_Click(Nothing, Nothing)
        Application.DoEvents()
        ' SenseAboutBox.Show opens a modal full-screen form and returns when it is tapped.
        Dim aboutBox As New SenseAboutBox()
        aboutBox.Show()
        aboutBox = Nothing
        Me.Show()
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Same day check as TimerThread, except that TimeNow is taken from theNowDate rather than the
    ''' clock.
    ''' </summary>
    Public Sub Timer_Tick()

        Dim dtTimeNow As Date : dtTimeNow = Nothing
        dtTimeNow = theNowDate
        If Format(AlarmDay, "MMddyyyy") = Format(DateAndTime.Today, "MMddyyyy") Then
            TimeNow = dtTimeNow.ToShortTimeString
            CheckTime()
        Else
            If Format(AlarmDay, "MMddyyyy") <> Format(DateAndTime.Today, "MMddyyyy") Then
                If ChangeDay(False) Then
                    TimeNow = dtTimeNow.ToShortTimeString
                    CheckTime()
                End If
            End If
        End If

    End Sub


    Private Sub FormMainPanel_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Up Then
        End If
        If e.KeyCode = Keys.Down Then
        End If
        If e.KeyCode = Keys.Left Then
        End If
        If e.KeyCode = Keys.Right Then
        End If
        If e.KeyCode = Keys.Enter Then

        End If
    End Sub

    ''' <summary>
    ''' Sends one message to one number. Failures from Send propagate to the caller, and both
    ''' callers here catch them.
    ''' </summary>
    Private Sub SendSMSMessage(ByVal PhoneNumber As String, ByVal msg As String)
        Dim smsMsg As New Microsoft.WindowsMobile.PocketOutlook.SmsMessage
        smsMsg.Body = msg
        smsMsg.To.Add(New Microsoft.WindowsMobile.PocketOutlook.Recipient(PhoneNumber))
        smsMsg.Send()
    End Sub

    ''' <summary>
    ''' Does nothing while SMS is disabled. Otherwise it sends the text to each piece of
    ''' strRecipient, empty pieces included. The first exception stops the remaining sends and
    ''' clears RunIt without any message.
    ''' </summary>
    Public Sub SendIt(ByVal strMessage As String)
        If Not MenuItemSMSDisabled.Checked Then
            Dim selMulti() As String = Nothing
            Dim intRecipient As Integer = 0
            Try
                selMulti = Split(Me.strRecipient, ";")
                For intRecipient = 0 To selMulti.Length - 1
                    SendSMSMessage(selMulti(intRecipient), strMessage)
                    Thread.Sleep(300)
                Next

            Catch ex As Exception
                RunIt = False
                If Not Notification1 Is Nothing Then Notification1.Dispose()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Stops the Timer1 countdown, so the form no longer closes itself. It creates TimerNew once
    ''' and (re)starts it with a one-minute interval. Removing the handler before adding it keeps a
    ''' single subscription however often this runs; removing a handler that is not attached is
    ''' allowed. Many handlers call this first.
    ''' </summary>
    Private Sub senseBtnMinimize_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Timer1.Enabled = False
        Me.Enabled = False
        RunIt = False
        If TimerNew Is Nothing Then
            TimerNew = New System.Windows.Forms.Timer()
        End If
        TimerNew.Interval = 60000 'Every minute
        TimerNew.Enabled = True
        RemoveHandler TimerNew.Tick, AddressOf TimerNew_Tick
        AddHandler TimerNew.Tick, AddressOf TimerNew_Tick

        ' The Minimize button is looked up only while oItm already holds an item. After Load's
        ' Finally it is Nothing until a button click or another method sets it.
        If Not oItm Is Nothing Then
            oItm = CType(sMainPanelListControl("senseBtnMinimize"), SensePanelButtonItem)
        End If
        If Not oItm Is Nothing Then oItm.Visible = False

        If Not Notification1 Is Nothing Then Notification1.Dispose()

        Me.Show()
        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Reruns the whole start pass every minute: reload the day, CheckTime (SMS and azan in a
    ''' matching minute), then reschedule the wake-up and the Outlook items.
    ''' </summary>
    Private Sub TimerNew_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Show()
        senseBtnStart_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Renews unattended mode on every tick and counts down on the Minimize button. The subtraction
    ''' binds before the concatenation, so TicTicked 1 shows 30. The 31st tick leaves unattended
    ''' mode and exits.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        oItm = CType(sMainPanelListControl("senseBtnMinimize"), SensePanelButtonItem)
        PowerPolicyNotify(PPN_UNATTENDEDMODE, -1) ' PPN_UNATTENDEDMODE is a constant of value 3
        If TicTicked = 31 Then
            Timer1.Enabled = False
            PowerPolicyNotify(PPN_UNATTENDEDMODE, 0) ' PPN_UNATTENDEDMODE is a constant of value 3
            Me.Finalize()
            Me.Close()
            Me.Dispose()
            Application.Exit()
        Else
            If Not oItm Is Nothing Then oItm.Text = SelectedLanguageText(13) & " " & 31 - TicTicked & " " & SecAMPM(0)
            TicTicked = TicTicked + 1
        End If

    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Toggles the appointment option and rewrites Settings.ini. The first six lines are copied,
    ''' and the seventh is replaced with 1 or 0; lines beyond the seventh are dropped. Missing lines
    ''' are written back empty. Stop runs first so old appointments are removed, and a new start
    ''' pass then applies the choice. Without Settings.ini only the menu check changes.
    ''' </summary>
    Private Sub MenuApp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuApp.Click
        Dim strInfo As String = ""
        Dim settingsReader As StreamReader
        Me.Enabled = False
        senseBtnMinimize_Click(Nothing, Nothing)
        senseBtnStop_Click(Nothing, Nothing)
        Application.DoEvents()
        If MenuApp.Checked Then
            MenuApp.Checked = False
        Else
            MenuApp.Checked = True
        End If
        Dim bDirExists As Boolean = Directory.Exists(strAppFolder)
        If bDirExists Then
            bDirExists = File.Exists(strAppFolder & "\Settings.ini")
        End If
        settingsReader = Nothing
        If bDirExists Then
            settingsReader = File.OpenText(strAppFolder & "\Settings.ini")
            strInfo = strInfo & settingsReader.ReadLine & vbCrLf
            strInfo = strInfo & settingsReader.ReadLine & vbCrLf
            strInfo = strInfo & settingsReader.ReadLine & vbCrLf
            strInfo = strInfo & settingsReader.ReadLine & vbCrLf
            strInfo = strInfo & settingsReader.ReadLine & vbCrLf
            strInfo = strInfo & settingsReader.ReadLine & vbCrLf
            'appointment - varible
            settingsReader.Dispose()
            settingsReader = Nothing
            If MenuApp.Checked Then
                strInfo = strInfo & "1" & vbCrLf
            Else
                strInfo = strInfo & "0" & vbCrLf
            End If
            Dim fileWriter As StreamWriter
            fileWriter = File.CreateText(strAppFolder & "\Settings.ini")
            fileWriter.Write(strInfo)
            fileWriter.Flush()
            fileWriter.Dispose()
            fileWriter.Close()
        End If
        senseBtnStart_Click(Nothing, Nothing)
        Me.Enabled = True
    End Sub


    Private Sub MenuItemUpdateIcon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemUpdateIcon.Click
        Me.Enabled = False
        Try
            senseBtnMinimize_Click(Nothing, Nothing)
            Application.DoEvents()
            ' Writes an Icon value pointing to Icon.png in the app folder, under a LocalMachine
            ' key for the start-menu shortcut. CreateSubKey also creates the key when it is
            ' absent.
            Dim RegKey As RegistryKey = Registry.LocalMachine.CreateSubKey("Security\Shell\StartInfo\Start\Salat Reminder - SMS.lnk")
            RegKey.SetValue("Icon", strAppFolder & "\Icon.png", Microsoft.Win32.RegistryValueKind.String)
            SenseAPIs.SenseMessageBox.Show(SelectedLanguageText(23), SelectedLanguageText(53), SenseMessageBoxButtons.OK)
            RegKey.Close()
        Catch ex As Exception
            MessageBox.Show("ErrCode: IU01")
            MessageBox.Show(ex.Message)
        End Try
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Flips the menu check and stores it at once, so a scheduled run started later reads the same
    ''' setting in Load.
    ''' </summary>
    Private Sub MenuItemSMSDisabled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSMSDisabled.Click
        senseBtnMinimize_Click(Nothing, Nothing)
        Application.DoEvents()
        If Not MenuItemSMSDisabled.Checked Then
            MenuItemSMSDisabled.Checked = True
        Else
            MenuItemSMSDisabled.Checked = False
        End If
        CheckSMSDisabled(MenuItemSMSDisabled.Checked)
    End Sub
    ''' <summary>
    ''' Stores the setting as a DWORD, 1 for disabled and 0 for enabled. Load compares the value it
    ''' reads with 1.
    ''' </summary>
    Private Sub CheckSMSDisabled(ByVal DisableIt As Boolean)
        Try
            Dim regKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Salat Reminder - SMS")
            Dim regBoolean As Object = 0
            If DisableIt Then regBoolean = 1
            regKey.SetValue("DisableSMS", regBoolean, Microsoft.Win32.RegistryValueKind.DWord)
            regKey.Close()
        Catch ex As Exception
            MessageBox.Show("ErrCode: EI01")
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the value converted to String; a DWORD 1 becomes "1". A missing value gives Nothing.
    ''' CreateSubKey creates the app key when it is absent.
    ''' </summary>
    Private Function sGetRegValue(ByVal strName As String) As String
        Dim strReturnValue As String : strReturnValue = ""

        Try
            Dim regKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Salat Reminder - SMS")
            strReturnValue = regKey.GetValue(strName)
            regKey.Close()

        Catch ex As Exception
            MessageBox.Show("ErrCode: GRV01")
            MessageBox.Show(ex.Message)
        End Try
        Return strReturnValue
    End Function
    ''' <summary>
    ''' Looks for any value name containing "3.5" under the .NETCompactFramework key, but only when
    ''' that key has at least one subkey. It returns True at the first match.
    ''' </summary>
    Public Shared Function sGetNetCFVer() As Boolean
        Dim strValueNames() As String
        Dim regKey As RegistryKey : regKey = Registry.LocalMachine.CreateSubKey("Software\Microsoft\.NETCompactFramework")
        Dim ecount As Integer
        sGetNetCFVer = False
        If regKey.SubKeyCount > 0 Then
            strValueNames = regKey.GetValueNames
            For ecount = 0 To strValueNames.Length - 1
                If InStr(strValueNames(ecount), "3.5") > 0 Then

                    sGetNetCFVer = True
                    Exit For
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Any command-line argument marks the launch as automatic. The thread is raised to highest
    ''' priority before the form runs, and Load does all the remaining work.
    ''' </summary>
    Public Shared Sub Main(ByVal cmdArgs() As String)
        If cmdArgs.Length > 0 Then
            booRanAutomatically = True
            System.Threading.Thread.CurrentThread.IsBackground = True
            System.Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.Highest
            Application.DoEvents()
        End If
        Application.Run(My.Forms.FormMainPanel)
    End Sub

    Private Sub MenuItemUpdateCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemUpdateCheck.Click
        Me.Enabled = False
        senseBtnMinimize_Click(Nothing, Nothing)
        Dim checkSite As System.Net.WebRequest = Nothing
        If TimerNew IsNot Nothing Then TimerNew.Enabled = False
        Try
            checkSite = System.Net.WebRequest.Create("http://updates.example/xFiles/SalatReminder-SMS/LatestVersion")
            ' The timeout is in milliseconds, so the request gives up after 10 seconds.
            checkSite.Timeout = 10000
            Application.DoEvents()
            Dim response As System.Net.HttpWebResponse = checkSite.GetResponse
            If response.StatusCode = HttpStatusCode.OK Then
                Dim rStream As IO.StreamReader = New IO.StreamReader(response.GetResponseStream(), System.Text.Encoding.ASCII)
                Dim responseData As String
                Dim ansMsgBox As Integer : ansMsgBox = 0
                Application.DoEvents()
                responseData = rStream.ReadToEnd()
                rStream.Close()
                response.Close()

                If responseData <> "" Then

                    If New Version(responseData) > System.Reflection.Assembly.GetExecutingAssembly.GetName.Version Then
                        ansMsgBox = SenseAPIs.SenseMessageBox.Show(SelectedLanguageText(65), SelectedLanguageText(66), SenseMessageBoxButtons.YesNo)
                        If ansMsgBox = vbYes Then
                            GetCabFile()
                        Else
                            Me.Show()
                            Activate()
                            Application.DoEvents()
                        End If
                    Else
                        SenseAPIs.SenseMessageBox.Show(SelectedLanguageText(67), SelectedLanguageText(68), SenseMessageBoxButtons.OK)
                    End If
                Else
                    SenseAPIs.SenseMessageBox.Show(SelectedLanguageText(69), SelectedLanguageText(70), SenseMessageBoxButtons.OK)
                End If
            Else
                SenseAPIs.SenseMessageBox.Show(ConMsg(1), ConMsg(0), SenseMessageBoxButtons.OK)
            End If
        Catch ex As Exception
            Application.DoEvents()
            MessageBox.Show("ErrCode: UC01")
            MessageBox.Show(ex.Message)
            Me.Show()
            Activate()
            Application.DoEvents()
        Finally
            If checkSite IsNot Nothing Then
                checkSite = Nothing
            End If
        End Try

        Me.Enabled = True
        If TimerNew IsNot Nothing Then TimerNew.Enabled = True
    End Sub
    ''' <summary>
    ''' Draws the current senseDownloading text in white, starting at half the screen height,
    ''' left-aligned and unwrapped. The font size is the screen height divided by 100; for example
    ''' 320 pixels gives 3.2 at a top of 160. GetCabFile updates the text before each Refresh.
    ''' </summary>
    Private Sub OnDlRender(ByVal g As System.Drawing.Graphics)
        Dim screenWidth As Integer
        Dim screenHeight As Integer
        screenHeight = Screen.PrimaryScreen.Bounds.Height
        screenWidth = Screen.PrimaryScreen.Bounds.Width
        Dim verticalAlignment As Integer
        verticalAlignment = CType(screenHeight / 2, Integer)

        Using dlFont As Font = New Font("Helvetica Neue OTS", CType(screenHeight / 100, Single), (FontStyle.Bold))
            Dim dlRect As Rectangle

            Dim dlSize As SizeF = g.MeasureString(senseDownloading, dlFont)
            dlRect = New Rectangle(Resolution.LRMargin, verticalAlignment, screenWidth - (Resolution.LRMargin * 2), CType(dlSize.Height, Int32))

            Using dlBrush As Brush = New SolidBrush(Color.White)
                Using dlFormat As StringFormat = New StringFormat()
                    dlFormat.Alignment = StringAlignment.Near
                    dlFormat.FormatFlags = StringFormatFlags.NoWrap
                    g.DrawString(senseDownloading, dlFont, dlBrush, dlRect, dlFormat)
                End Using
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Stops scheduling and hides the form. It then shows a full-screen overlay drawn by OnDlRender
    ''' and reads the whole CAB into memory. The data is written to Update\!SalatReminder-SMS.CAB,
    ''' the file is handed to the shell, and the app exits. If the file is not present afterwards,
    ''' scheduling is restarted.
    ''' </summary>
    Private Sub GetCabFile()

        Dim dlStream As Stream = Nothing
        Dim streamout As FileStream = Nothing
        senseBtnStop_Click(Nothing, Nothing)
        Application.DoEvents()


        Me.Hide()
        Dim dlScreen As New ITranslucentForm()
        dlScreen.SuspendLayout()
        dlScreen.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        dlScreen.ClientSize = New Size(240, 320)
        dlScreen.ControlBox = False
        dlScreen.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        dlScreen.Location = New Point(0, 0)
        dlScreen.MinimizeBox = False
        dlScreen.Name = "SenseDownloadBox"
        dlScreen.WindowState = FormWindowState.Maximized
        dlScreen.ResumeLayout(False)
        AddHandler dlScreen.OnRender, AddressOf OnDlRender
        dlScreen.TopMost = True

        Try
            senseDownloading = ConMsg(0) & "..." & vbCrLf & SelectedLanguageText(72) & "..."
            dlScreen.Show()
            dlScreen.Refresh()

            Dim http As HttpWebRequest = CType(System.Net.WebRequest.Create("http://updates.example/xFiles/SalatReminder-SMS/SalatReminder-SMS.CAB"), HttpWebRequest)
            http.Timeout = 30000
            Dim response As HttpWebResponse : response = CType(http.GetResponse(), HttpWebResponse)
            If response.StatusCode = HttpStatusCode.OK Then
                dlStream = response.GetResponseStream
                Dim read As Integer : read = 0
                If response.ContentLength < 5000 Then
                    MsgBox(SelectedLanguageText(70), MsgBoxStyle.Exclamation)
                    ' Responses shorter than 5000 bytes are rejected. Exit Try leaves through
                    ' Finally, and execution then continues with the install block below.
                    Exit Try
                End If

                ' A VB array declared with bound n has n + 1 elements. For a ContentLength of 6000
                ' the buffer holds 6001 bytes: the loop reads 6000, the next Read returns 0 and
                ' ends it, and 6000 bytes are written.
                Dim dataArray(response.ContentLength) As Byte
                Dim dataLength As Integer : dataLength = dataArray.Length
                Dim totalRead As Integer : totalRead = 0
                While dataLength > 0
                    read = dlStream.Read(dataArray, totalRead, dataLength)
                    If read = 0 Then Exit While

                    ' The progress line shows the bytes read before this chunk, padded to six
                    ' digits; for example 1024 shows as "001024".
                    senseDownloading = SelectedLanguageText(73) & "..." & vbCrLf & Format(totalRead, "000000") & "/" & Format(response.ContentLength, "000000") & " " & SelectedLanguageText(74)
                    dlScreen.Show()
                    dlScreen.Refresh()
                    Application.DoEvents()
                    totalRead = totalRead + read
                    dataLength = dataLength - read

                End While
                Application.DoEvents()

                dlScreen.Refresh()
                senseDownloading = SelectedLanguageText(75) & "..."
                If Not Directory.Exists(strAppFolder & "\Update") Then
                    Directory.CreateDirectory(strAppFolder & "\Update")
                End If
                If File.Exists(strAppFolder & "\Update\!SalatReminder-SMS.CAB") Then
                    File.Delete(strAppFolder & "\Update\!SalatReminder-SMS.CAB")
                End If
                ' The old file was deleted just above, so OpenOrCreate always starts a new file
                ' here.
                streamout = New FileStream(strAppFolder & "\Update\!SalatReminder-SMS.CAB", FileMode.OpenOrCreate, FileAccess.Write)
                streamout.Write(dataArray, 0, totalRead)
            Else
                MsgBox(SelectedLanguageText(76), MsgBoxStyle.Exclamation)
                Me.Show()
                Activate()
                Application.DoEvents()
                Exit Sub
            End If

        Catch ex As Exception
            Application.DoEvents()
            MsgBox(SelectedLanguageText(77) & vbCrLf & "ErrCode: GCF01", MsgBoxStyle.Exclamation)
            MessageBox.Show(ex.Message)
            Me.Show()
            Activate()
            Application.DoEvents()
            Exit Sub
        Finally
            ' The overlay and both streams are closed on every path, including the early Exit Sub
            ' in the Catch.
            If Not dlScreen Is Nothing Then dlScreen.Close()
            If Not dlScreen Is Nothing Then dlScreen.Dispose()
            If Not dlStream Is Nothing Then dlStream.Close()
            If Not streamout Is Nothing Then streamout.Close()
            If Not dlScreen Is Nothing Then dlScreen = Nothing
            If Not dlStream Is Nothing Then dlStream = Nothing
            If Not streamout Is Nothing Then streamout = Nothing
        End Try

        Try
            ' Opening the CAB through the shell hands it to the system installer, and the app
            ' exits immediately after starting it.
            Dim SalatReminder_SMSCab As New ProcessStartInfo(strAppFolder & "\Update\!SalatReminder-SMS.CAB", "")
            If File.Exists(SalatReminder_SMSCab.FileName) Then
                SalatReminder_SMSCab.UseShellExecute = True
                Process.Start(SalatReminder_SMSCab)
                Application.Exit()

            Else
                MsgBox(SelectedLanguageText(78), MsgBoxStyle.Exclamation)
                senseBtnStart_Click(Nothing, Nothing)
            End If

        Catch ex As Exception
            Application.DoEvents()
            MsgBox("ErrCode: UF01")
            MsgBox(ex.Message)
            Me.Show()
        End Try
    End Sub


    ''' <summary>
    ''' Opens the reminder-offset editor as a child page, using the same hidden "more" item pattern
    ''' as the recipient editor. The stored string is converted implicitly to the numeric value.
    ''' Each change is saved at once; Apply reruns the start pass with the new offset.
    ''' </summary>
    Private Sub MenuItemRTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemRTime.Click

        If sMainPanelListControl.ItemExists("OptionsListMoreItemName") Then _
          sMainPanelListControl.RemoveItem("OptionsListMoreItemName")

        Dim oItmMore As SensePanelMoreItem : oItmMore = New SensePanelMoreItem("OptionsListMoreItemName")

        oItmMore.Visible = False

        Dim oItmNumeric As SensePanelNumericItem : oItmNumeric = New SensePanelNumericItem
        oItmNumeric.Name = "ReminderTime"
        oItmNumeric.AutoShowDialog = True
        oItmNumeric.AutoShowDialogText = SelectedLanguageText(27)
        oItmNumeric.PrimaryText = SelectedLanguageText(27)
        oItmNumeric.Value = SetOrGetReminderTimeFromReg("")

        AddHandler oItmNumeric.OnValueChanged, AddressOf OnReminderTimeChange

        sMainPanelListControl.AddItem(oItmMore)
        oItmMore.Children.Add(oItmNumeric)

        sMainPanelListControl.FocusedItem = sMainPanelListControl("OptionsListMoreItemName")
        sMainPanelListControl.ShowChildren()

        itmHeaderText = itmHeader.Text
        MenuItem_Exit.Text = ExitOrApply(1)
        itmHeader.Text = SelectedLanguageText(27)
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Stores the new value and updates TimeReminderOffset through the setter path.
    ''' </summary>
    Private Sub OnReminderTimeChange(ByVal sender As Object, ByVal e As Integer)
        SetOrGetReminderTimeFromReg(e)
    End Sub
    ''' <summary>
    ''' The same menu entry serves two roles, chosen by its caption. As Apply it closes the child
    ''' page, restores the header and the Exit caption, restarts TimerNew and reruns the start pass.
    ''' As Exit it tears everything down and exits; TimerNew, re-enabled by the minimize call, is
    ''' disposed again in DisposeAllBeforeClose.
    ''' </summary>
    Private Sub MenuItem_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem_Exit.Click
        If Not Me.sMainPanelListControl Is Nothing Then
            sMainPanelListControl.FocusedItem = sMainPanelListControl("sFajarTime")
        End If
        If MenuItem_Exit.Text = ExitOrApply(1) Then
            itmHeader.Text = itmHeaderText
            sMainPanelListControl.ShowParent()

            MenuItem_Exit.Text = ExitOrApply(0)
            sMainPanelListControl.FocusedItem = sMainPanelListControl("sFajarTime")
            If TimerNew IsNot Nothing Then TimerNew.Enabled = True
            senseBtnStart_Click(Nothing, Nothing)
        Else
            Me.Enabled = False
            RunIt = False
            senseBtnMinimize_Click(Nothing, Nothing)
            Application.DoEvents()
            DisposeAllBeforeClose()
            Me.Finalize()
            Me.Close()
            Me.Dispose()
            Application.Exit()
        End If
    End Sub


    'azan code
    Private Sub StopAzan()
        ' Closes the sound handle and stops every sound of this process, then drops the
        ' notification. Setting it to Nothing ends AzanCall's wait loop and skips its final
        ' blocking wait.
        SndClose(hSound)
        SndStop(SND_SCOPE_PROCESS, IntPtr.Zero)
        AzanNotification.Dispose()
        AzanNotification = Nothing
    End Sub
    ''' <summary>
    ''' Runs only while the azan option is on. It saves the volume, sets HIGH, shows the
    ''' notification and starts asynchronous playback of either the Fajr file or the stored azan
    ''' path. It then polls every 250 ms for 740 passes (185 s) or 564 passes (141 s), waits for the
    ''' sound to finish unless dismissed, and restores the volume. Each step has its own Try, so the
    ''' volume is restored even after earlier failures.
    ''' </summary>
    Private Sub AzanCall(Optional ByVal isFajr As Boolean = False)
        Try
            If Me.MenuItemAzan.Checked Then
                Dim intAzanVolume As Integer = Volumes.HIGH
                Dim intOriginalVolume As Integer = 0
                Dim tmrCycles As Long = 0
                Try
                    waveOutGetVolume(IntPtr.Zero, intOriginalVolume)
                    waveOutSetVolume(IntPtr.Zero, intAzanVolume)
                    ConfigNotification()
                Catch ex As Exception
                    MessageBox.Show("ErrCode: AC05")
                    MessageBox.Show(ex.Message)
                End Try
                Try
                    Dim strFilePath As String
                    If isFajr Then
                        strFilePath = strAppFolder & "\Audio\Azan-Fajr.mp3"
                        SndOpen(strFilePath, Me.hSound)
                        SndGetWaitHandle(Me.hSound, Me.soundCompletePointer)
                        SndPlayAsync(Me.hSound, 0)
                        tmrCycles = 740
                    Else
                        strFilePath = Me.SetOrGetAzanPathInReg("")
                        SndOpen(strFilePath, Me.hSound)
                        SndGetWaitHandle(Me.hSound, Me.soundCompletePointer)
                        SndPlayAsync(Me.hSound, 0)
                        tmrCycles = 564
                    End If

                Catch ex As Exception
                    MessageBox.Show("ErrCode: AC02")
                    MessageBox.Show(ex.Message)
                End Try
                Try
                    Dim intAcWake As Integer = 0

                    For index As Long = 1 To tmrCycles

                        ' DoEvents lets the notification's Stop link be processed while this loop
                        ' runs on the UI thread.
                        Application.DoEvents()
                        Thread.Sleep(250)
                        If AzanNotification Is Nothing Then Exit For
                        ' intAcWake starts at 0 and is incremented after the check. The first
                        ' forced power-on happens on pass 37 (about 9.25 s), and later ones every
                        ' 35 passes (about 8.75 s).
                        If intAcWake = 36 Then
                            SetSystemPowerState(Nothing, POWER_STATE_ON, POWER_FORCE)
                            intAcWake = 0
                        End If
                        intAcWake = intAcWake + 1
                    Next

                Catch ex As Exception
                    MessageBox.Show("ErrCode: AC03")
                    MessageBox.Show(ex.Message)
                End Try
                Try
                    If Not AzanNotification Is Nothing Then
                        ' A timeout of -1 means wait without limit, so the UI blocks until
                        ' playback signals completion.
                        WaitForSingleObject(soundCompletePointer, -1)
                        AzanNotification.Dispose()
                        SndClose(hSound)
                    End If
                Catch ex As Exception
                    MessageBox.Show("ErrCode: AC04")
                    MessageBox.Show(ex.Message)
                End Try
                Try
                    waveOutSetVolume(IntPtr.Zero, intOriginalVolume)
                Catch ex As Exception
                    MessageBox.Show("ErrCode: AC05")
                    MessageBox.Show(ex.Message)
                End Try

            End If
        Catch ex As Exception
            MessageBox.Show("ErrCode: AC01")
            MessageBox.Show(ex.Message)
        End Try
    End Sub

#Region "P/Invoke declarations"

    ''' <summary>
    ''' Scope value for SndStop: stop all sounds started by this process.
    ''' </summary>
    Private Const SND_SCOPE_PROCESS As Integer = &H1

    ''' <summary>
    ''' aygshell sound functions used by AzanCall and StopAzan. SndOpen fills a handle, SndPlayAsync
    ''' starts it, SndGetWaitHandle returns an event that is signalled when playback ends, and
    ''' SndClose releases the handle.
    ''' </summary>
    <DllImport("aygshell.dll")> _
    Private Shared Function SndOpen(ByVal pszSoundFile As String, ByRef phSound As IntPtr) As UInteger
    End Function

    <DllImport("aygshell.dll")> _
    Private Shared Function SndPlayAsync(ByVal hSound As IntPtr, ByVal dwFlags As UInteger) As UInteger
    End Function

    <DllImport("aygshell.dll")> _
    Private Shared Function SndPlaySync(ByVal Path As String, ByVal dwFlags As UInteger) As UInteger
    End Function

    <DllImport("aygshell.dll")> _
    Private Shared Function SndClose(ByVal hSound As IntPtr) As UInteger
    End Function

    <DllImport("aygshell.dll")> _
    Private Shared Function SndStop(ByVal SoundScope As Integer, ByVal hSound As IntPtr) As UInteger
    End Function

    <DllImport("aygshell.dll")> _
    Private Shared Function SndGetWaitHandle(ByVal hSound As IntPtr, ByRef phDoneEvent As IntPtr) As UInteger
    End Function

    <DllImport("coredll.dll", SetLastError:=True)> _
    Private Shared Function WaitForSingleObject(ByVal hHandle As IntPtr, ByVal dwMilliseconds As Integer) As Integer
    End Function

    ''' <summary>
    ''' A device argument of IntPtr.Zero addresses the first wave output device for both the set and
    ''' get calls.
    ''' </summary>
    <DllImport("coredll.dll", SetLastError:=True)> _
    Public Shared Function waveOutSetVolume(ByVal device As IntPtr, ByVal volume As Integer) As Integer
    End Function
    <DllImport("coredll.dll", SetLastError:=True)> _
    Public Shared Function waveOutGetVolume(ByVal device As IntPtr, ByRef volume As Integer) As Integer
    End Function
#End Region 'P/Invoke declarations


    ''' <summary>
    ''' "\" is stored as the off marker because an empty value would make SetOrGetAzanPathInReg
    ''' restore the default. Switching on stores the default Azan.mp3 path.
    ''' </summary>
    Private Sub MenuItemAzan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAzan.Click

        If MenuItemAzan.Checked Then
            MenuItemAzan.Checked = False
            SetOrGetAzanPathInReg("\")
        Else

            MenuItemAzan.Checked = True
            SetOrGetAzanPathInReg(strAppFolder & "\Audio\Azan.mp3")
        End If
    End Sub
    ''' <summary>
    ''' Same getter/setter pattern as the language path, for the "Azan" value. A missing or empty
    ''' value is replaced by the default audio file, and the app is told to exit when that file is
    ''' absent.
    ''' </summary>
    Private Function SetOrGetAzanPathInReg(ByRef regValue As Object) As String
        Try
            Dim regKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Salat Reminder - SMS")
            If regKey.GetValue("Azan") = "" Then
                regValue = strAppFolder & "\Audio\Azan.mp3" 'default azan audio set
                If File.Exists(regValue.ToString) Then
                    regKey.SetValue("Azan", regValue, Microsoft.Win32.RegistryValueKind.String)
                Else
                    MsgBox("Azan audio file is missing, please reinstall and try again.")
                    Application.Exit()
                End If
            Else
                If regValue <> "" Then
                    regKey.SetValue("Azan", regValue, Microsoft.Win32.RegistryValueKind.String)

                End If
            End If
            SetOrGetAzanPathInReg = regKey.GetValue("Azan")
            regKey.Close()
        Catch ex As Exception
            SetOrGetAzanPathInReg = ""
            MessageBox.Show("ErrCode: SOGA01")
            MessageBox.Show(ex.Message)
        End Try
    End Function

    Private Sub MenuItem_Menu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem_Menu.Click
        MsgBox("")
    End Sub

    ''' <summary>
    ''' Full-screen About overlay. Show builds a translucent form, OnRender draws its content, and
    ''' OnSenseClick closes it on a tap and records OK. If the form closes any other way, Show
    ''' returns None.
    ''' </summary>
    Friend Class SenseAboutBox
        Private _dr As System.Windows.Forms.DialogResult

        Public Sub New()
            _dr = System.Windows.Forms.DialogResult.None
        End Sub

        Public Function Show() As System.Windows.Forms.DialogResult
            Using aboutForm As New ITranslucentForm()
                aboutForm.SuspendLayout()
                aboutForm.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
                aboutForm.ClientSize = New Size(240, 320)
                aboutForm.ControlBox = False
                aboutForm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
                aboutForm.Location = New Point(0, 0)
                aboutForm.MinimizeBox = False
                aboutForm.Name = "SenseAboutBox"
                aboutForm.WindowState = System.Windows.Forms.FormWindowState.Maximized
                aboutForm.ResumeLayout(False)
                AddHandler aboutForm.OnRender, AddressOf OnRender
                AddHandler aboutForm.OnSenseClick, AddressOf OnSenseClick
                aboutForm.TopMost = True
                aboutForm.ShowDialog()
            End Using
            Return _dr
        End Function

        Protected Sub OnSenseClick(ByVal sender As Object)
            _dr = System.Windows.Forms.DialogResult.OK
            ' The sender is the overlay form itself; closing it returns control from ShowDialog in
            ' Show.
            Using clickedForm As System.Windows.Forms.Form = TryCast(sender, System.Windows.Forms.Form)
                clickedForm.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Lays out the page from the screen size. The icon is centred at a quarter of the height,
        ''' with the title above it and the version and build date below. The author, tagline,
        ''' credits and note follow, each font scaled by the screen height. For example, at 320
        ''' pixels the title font is 320 / 80 = 4. nextTop tracks the next free vertical position.
        ''' </summary>
        Protected Sub OnRender(ByVal g As System.Drawing.Graphics)
            Dim screenHeight As Integer
            Dim screenWidth As Integer
            screenHeight = Screen.PrimaryScreen.Bounds.Height
            screenWidth = Screen.PrimaryScreen.Bounds.Width
            Dim verticalAlignment As Integer = CInt(screenHeight / 2)

            Dim img As Microsoft.Drawing.IImage = SenseAPIs.SenseImage.LoadIImageFromFile(FormMainPanel.strAppFolder & "\Icon.png")
            Dim imgSize As Size = SenseAPIs.SenseImage.GetIImageSize(img)
            ' On screens that are not VGA the icon is drawn at half size; for example 96x96
            ' becomes 48x48.
            If Not Resolution.ScreenIsVGA Then
                imgSize.Width = CInt(imgSize.Width / 2)
                imgSize.Height = CInt(imgSize.Height / 2)
            End If
            Dim imgLeft As Integer = CInt(Math.Round(screenWidth / 2 - imgSize.Width / 2))
            ' Centres the icon on a quarter of the screen height. For example a height of 320 and
            ' a 48-pixel icon give 80 - 24 = 56.
            Dim imgTop As Integer = CInt(Math.Round(verticalAlignment / 2 - imgSize.Height / 2))
            Microsoft.Drawing.GraphicsExtension.DrawImageAlphaChannel(g, img, New Rectangle(imgLeft, imgTop, imgSize.Width, imgSize.Height))
            SenseAPIs.SenseImage.ReleaseIImage(img)

            Dim nextTop As Integer
            Dim halfAuthorWidth As Integer

            ' application name
            Using titleFont As New Font("Helvetica Neue OTS", CType(screenHeight / 80, Single), FontStyle.Bold)
                Dim strTitle As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
                Dim titleSize As SizeF = g.MeasureString(strTitle, titleFont)
                Dim titleRect As New Rectangle(Resolution.LRMargin, CInt(imgTop - titleSize.Height - 5.0F), screenWidth - Resolution.LRMargin * 2, CInt(titleSize.Height))
                Using textBrush As Brush = New SolidBrush(Color.White)
                    Using textFormat As New StringFormat()
                        textFormat.Alignment = StringAlignment.Center
                        textFormat.FormatFlags = StringFormatFlags.NoWrap
                        g.DrawString(strTitle, titleFont, textBrush, titleRect, textFormat)
                    End Using
                End Using
            End Using

            ' version and build date
            Using versionFont As New Font("Helvetica Neue OTS", CType(screenHeight / 145.45, Single), FontStyle.Regular)
                Dim strExePath As String = FormMainPanel.strAppFolder & "\Salat Reminder - SMS.exe"
                Dim exeInfo As New FileInfo(strExePath)
                ' The build date shown is the executable file's last write time, formatted
                ' yyyyMMdd.
                Dim dtBuild As DateTime = exeInfo.LastWriteTime
                Dim strVersion As String = FormMainPanel.SelectedLanguageText(24) & ": " & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString & vbCrLf & FormMainPanel.SelectedLanguageText(56) & ": " & Format(dtBuild, "yyyyMMdd")
                Dim versionSize As SizeF = g.MeasureString(strVersion, versionFont)
                Dim versionRect As New Rectangle(Resolution.LRMargin, imgTop + imgSize.Height + 5, screenWidth - Resolution.LRMargin * 2, CInt(versionSize.Height))
                ' nextTop leaves out the 5-pixel gap used for versionRect, so following text
                ' starts slightly higher than the version block's bottom.
                nextTop = CInt(imgTop + imgSize.Height + versionSize.Height)
                Using textBrush As Brush = New SolidBrush(Color.White)
                    Using textFormat As New StringFormat()
                        textFormat.Alignment = StringAlignment.Center
                        textFormat.FormatFlags = StringFormatFlags.NoWrap
                        g.DrawString(strVersion, versionFont, textBrush, versionRect, textFormat)
                    End Using
                End Using
            End Using

            ' author
            Using authorFont As New Font("Helvetica Neue OTS", CType(screenHeight / 112, Single), FontStyle.Regular)
                Dim strAuthor As String = "Sample Author"
                Dim authorSize As SizeF = g.MeasureString(strAuthor, authorFont)
                ' The author line is drawn one line height below nextTop, and the cursor then
                ' moves down by two line heights.
                Dim authorRect As New Rectangle(Resolution.LRMargin, CInt(nextTop + authorSize.Height), screenWidth - Resolution.LRMargin * 2, CInt(authorSize.Height))
                nextTop = CInt(nextTop + authorSize.Height * 2)
                halfAuthorWidth = CInt(authorSize.Width / 2)
                Using textBrush As Brush = New SolidBrush(Color.White)
                    Using textFormat As New StringFormat()
                        textFormat.Alignment = StringAlignment.Center
                        textFormat.FormatFlags = StringFormatFlags.NoWrap
                        g.DrawString(strAuthor, authorFont, textBrush, authorRect, textFormat)
                    End Using
                End Using
            End Using

            Using italicFont As New Font("Helvetica Neue OTS", CType(screenHeight / 112, Single), FontStyle.Italic)
                Dim strLine As String = FormMainPanel.SelectedLanguageText(57)
                Dim lineSize As SizeF = g.MeasureString(strLine, italicFont)
                Dim lineRect As New Rectangle(Resolution.LRMargin, nextTop, screenWidth - Resolution.LRMargin * 2, CInt(lineSize.Height))
                nextTop = CInt(nextTop + lineSize.Height * 3)
                Using textBrush As Brush = New SolidBrush(Color.White)
                    Using textFormat As New StringFormat()
                        textFormat.Alignment = StringAlignment.Center
                        textFormat.FormatFlags = StringFormatFlags.NoWrap
                        g.DrawString(strLine, italicFont, textBrush, lineRect, textFormat)
                    End Using
                End Using
            End Using

            ' credits
            Using creditsFont As New Font("Helvetica Neue OTS", CType(screenHeight / 132, Single), FontStyle.Regular)
                Dim strCredits As String = FormMainPanel.SelectedLanguageText(58) & ":" & vbCrLf & "IslamicFinder.org " & FormMainPanel.SelectedLanguageText(59) & vbCrLf & "devhelper(xda) " & FormMainPanel.SelectedLanguageText(60) & vbCrLf & "Chris " & FormMainPanel.SelectedLanguageText(61) & vbCrLf & "Dana Lee " & FormMainPanel.SelectedLanguageText(62) & vbCrLf & "Tester " & FormMainPanel.SelectedLanguageText(63)
                Dim creditsSize As SizeF = g.MeasureString(strCredits, creditsFont)
                ' The left edge is the screen centre minus the full author width. For example, 240
                ' wide with an author width of 80 gives 120 - 80 = 40; the credits are then
                ' left-aligned from there.
                Dim creditsRect As New Rectangle(CInt(screenWidth / 2 - halfAuthorWidth * 2), nextTop, screenWidth - Resolution.LRMargin * 2, CInt(creditsSize.Height))
                nextTop = CInt(nextTop + creditsSize.Height)
                Using textBrush As Brush = New SolidBrush(Color.White)
                    Using textFormat As New StringFormat()
                        textFormat.Alignment = StringAlignment.Near
                        textFormat.FormatFlags = StringFormatFlags.NoWrap
                        g.DrawString(strCredits, creditsFont, textBrush, creditsRect, textFormat)
                    End Using
                End Using
            End Using

            Using noteFont As New Font("Helvetica Neue OTS", CType(screenHeight / 132, Single), FontStyle.Regular)
                Dim strNote As String = FormMainPanel.SelectedLanguageText(64)
                Dim noteSize As SizeF = g.MeasureString(strNote, noteFont)
                ' Estimates the wrapped line count. For example, a note 500 pixels wide in 220
                ' usable pixels gives ceil(501 / 220) = 3.
                Dim lineCount As Integer = CInt(Math.Ceiling((noteSize.Width + 1) / (screenWidth - Resolution.LRMargin * 2)))
                ' Half of the lower half's free height left after the note lines. For example, a
                ' 320-pixel screen with 3 lines of 10 pixels gives (160 - 30) / 2 = 65.
                Dim noteMargin As Integer = CInt((screenHeight / 2 - lineCount * noteSize.Height) / 2)
                ' With those numbers the top is CInt(160 + 65 + 32.5) = 258, since 257.5 rounds to
                ' the even value, and the height is CInt(160 - 1 - 130 + 32.5) = 62.
                Dim noteRect As New Rectangle(Resolution.LRMargin, CInt(screenHeight / 2 + noteMargin + noteMargin / 2), screenWidth - Resolution.LRMargin * 2 - 1, CInt(screenHeight / 2 - 1 - 2 * noteMargin + noteMargin / 2))
                Using textBrush As Brush = New SolidBrush(Color.White)
                    Using textFormat As New StringFormat()
                        textFormat.Alignment = StringAlignment.Center
                        g.DrawString(strNote, noteFont, textBrush, noteRect, textFormat)
                    End Using
                End Using
            End Using
        End Sub
    End Class
End Class
