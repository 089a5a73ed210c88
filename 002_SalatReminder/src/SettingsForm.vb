' Settings screen of a Windows CE prayer-time reminder, built on a SenseSDK list control. It takes
' its interface text from a language file whose path is kept in the registry. It fills the list
' from Settings.ini, and on OK it validates the place and method choices and asks a web service
' for a timetable link. It then writes Settings.ini, downloads the timetable to iNet.txt, turns it
' into a yearly calendar file and reloads the list. The strText fields carry values from list
' items to the query and the file, while UpdateLink.Text carries the fetched link between the two
' ReceiveDataFile calls, so the "0" call must come first. Cancel either leaves a child panel or
' starts the main program and exits.
Imports System.IO
Imports StedySoft.SenseSDK
Imports StedySoft.SenseSDK.DrawingCE
Imports StedySoft.SenseSDK.DrawingCE.SenseAPIs
Imports Microsoft.Win32


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SettingsForm
    Inherits System.Windows.Forms.Form
    Implements IPaintControl

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.MenuItem_Cancel = New System.Windows.Forms.MenuItem
        Me.MenuItem_OK = New System.Windows.Forms.MenuItem
        Me.sip = New Microsoft.WindowsCE.Forms.InputPanel(Me.components)
        Me.UpdateLink = New System.Windows.Forms.LinkLabel
        Me.senseSettingsHeader = New StedySoft.SenseSDK.SenseHeaderControl
        Me.senseListCtrl = New StedySoft.SenseSDK.SenseListControl
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.MenuItem_Cancel)
        Me.mnuMain.MenuItems.Add(Me.MenuItem_OK)
        '
        'UpdateLink
        '
        Me.UpdateLink.Enabled = False
        Me.UpdateLink.Location = New System.Drawing.Point(0, 0)
        Me.UpdateLink.Name = "UpdateLink"
        Me.UpdateLink.Size = New System.Drawing.Size(43, 11)
        Me.UpdateLink.TabIndex = 27
        Me.UpdateLink.TabStop = False
        Me.UpdateLink.Visible = False
        '
        'senseSettingsHeader
        '
        Me.senseSettingsHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.senseSettingsHeader.ForeColor = System.Drawing.Color.DarkGray
        Me.senseSettingsHeader.Location = New System.Drawing.Point(0, 0)
        Me.senseSettingsHeader.Name = "senseSettingsHeader"
        Me.senseSettingsHeader.Size = New System.Drawing.Size(240, 41)
        Me.senseSettingsHeader.TabIndex = 1
        '
        'senseListCtrl
        '
        Me.senseListCtrl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.senseListCtrl.IsSecondaryScrollType = False
        Me.senseListCtrl.Location = New System.Drawing.Point(0, 41)
        Me.senseListCtrl.MinimumMovement = 15
        Me.senseListCtrl.Name = "senseListCtrl"
        Me.senseListCtrl.ShowScrollIndicator = True
        Me.senseListCtrl.Size = New System.Drawing.Size(240, 227)
        Me.senseListCtrl.Springback = 0.35!
        Me.senseListCtrl.TabIndex = 2
        Me.senseListCtrl.ThreadSleep = 100
        Me.senseListCtrl.TopIndex = 0
        Me.senseListCtrl.Velocity = 2.0!
        '
        'SettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.Controls.Add(Me.senseListCtrl)
        Me.Controls.Add(Me.senseSettingsHeader)
        Me.KeyPreview = True
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Name = "SettingsForm"
        Me.ResumeLayout(False)

    End Sub
    Private mnuMain As System.Windows.Forms.MainMenu
    Private WithEvents MenuItem_Cancel As System.Windows.Forms.MenuItem
    Private WithEvents sip As Microsoft.WindowsCE.Forms.InputPanel
    Private WithEvents MenuItem_OK As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Hidden, disabled label used only as storage: its Text holds the timetable link, read from
    ''' the first line of Settings.ini by LoadSettings and set by ReceiveDataFile.
    ''' </summary>
    Private WithEvents UpdateLink As System.Windows.Forms.LinkLabel
    Private WithEvents senseSettingsHeader As StedySoft.SenseSDK.SenseHeaderControl
    Private WithEvents senseListCtrl As StedySoft.SenseSDK.SenseListControl

#Region "Declarations"
    ''' <summary>
    ''' Folder of the running assembly. Settings.ini, iNet.txt, the calendar file, the Languages
    ''' folder and the main program are all resolved from it.
    ''' </summary>
    Public strAppFolder As String = IO.Path.GetDirectoryName( _
        System.Reflection.Assembly.GetExecutingAssembly().Location)

    Declare Function CeRunAppAtTime Lib "coredll" (ByVal AppName As String, ByRef ExecTime As Date) As Boolean

    ''' <summary>
    ''' The four place fields are filled from the list items in the OK handler, or from Settings.ini
    ''' in LoadSettings, and are cleared again at the end of the OK handler.
    ''' </summary>
    Private strTextZip As String = ""
    Private strTextCity As String = ""
    Private strTextState As String = ""
    Private strTextCountry As String = ""
    ''' <summary>
    ''' "0" means no calculation method has been chosen, and the OK handler refuses to continue with
    ''' message 89 while it stays "0". Otherwise it is sent as the method parameter of the query.
    ''' </summary>
    Private sPTCM As String = "0"
    Private sTimeZone As String = ""
    Private prayerCustomize As String = ""
    ''' <summary>
    ''' These interval and twilight values go into the query unchanged. Nothing in this form changes
    ''' them from these defaults.
    ''' </summary>
    Private daylight As String = "1"
    Private fajrTwilight As String = ""
    Private ishaTwilight As String = ""
    Private ishaInterval As String = "0"
    Private dhuhrInterval As String = "1"
    Private maghribInterval As String = "1"
    ''' <summary>
    ''' Juristic choice: 0 none, 1 IHMRadioItem, 2 HanafiRadioItem. OK refuses to continue on 0, so
    ''' only 1 or 2 reach Settings.ini.
    ''' </summary>
    Private intRadioButton As Integer = 0

#End Region

    Public Shared Sub Main()
        ' Passes the form's type name, which Visual Basic resolves to the form's default instance.
        Application.Run(SettingsForm)
    End Sub

#Region "Vars"
    Private _sipOffset As Integer = 0

    Private _processEntireButton As Boolean = False
    Private _buttonAnimation As Boolean = True

    Private _itmCounter As Integer = -1
    Private _childLevel As Integer = -1

    ''' <summary>
    ''' 138 slots, indices 0 to 137, one for each line of the language file. Slot 137 also serves as
    ''' the "invalid language file" message.
    ''' </summary>
    Public Shared SelectedLanguageText(137) As String

#End Region

    ''' <summary>
    ''' Reads exactly 138 lines in the form key=value and keeps the part after the first "=". A
    ''' value containing another "=" is cut off at it. A line with no "=" throws at
    ''' languageParts(1), and the Catch then reports the error and exits.
    ''' </summary>
    Private Sub readLanguage()
        Dim readLine As String
        Dim languageParts As String()
        Dim streamFile As StreamReader = Nothing

        Try
            readLine = ""
            streamFile = System.IO.File.OpenText(SetOrGetLanguagePathInReg(""))
            For lineIndex As Integer = 0 To 137
                readLine = streamFile.ReadLine()
                languageParts = Split(readLine, "=")

                SelectedLanguageText(lineIndex) = languageParts(1)
            Next
        Catch ex As Exception

            ' Nothing compares equal to "" in Visual Basic, so slot 137 being unfilled because the
            ' failure came earlier also selects the built-in English text.
            If SelectedLanguageText(137) = "" Then SelectedLanguageText(137) = "Invalid Language file. Can not load Options."
            MsgBox(SelectedLanguageText(137))
            Application.Exit()
        Finally
            If Not (streamFile Is Nothing) Then
                streamFile.Close()
            End If
            streamFile = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Called with "" it only reads the path, storing the default eng.Language path first when the
    ''' registry value is missing or empty. Called with a non-empty path it stores that path when
    ''' one is already registered. On an error it returns "", and opening "" in readLanguage then
    ''' fails into that method's own error path.
    ''' </summary>
    Private Function SetOrGetLanguagePathInReg(ByRef regValue As Object) As String
        'Returns the default Language FILE FULL PATH, or Set and Read Language path from registry

        Try
            Dim finalkey As RegistryKey

            ' CreateSubKey opens the key if it exists and creates it otherwise, so the first run
            ' needs no separate setup.
            finalkey = Registry.CurrentUser.CreateSubKey("Software\Salat Reminder - SMS")

            ' A missing value makes GetValue return Nothing, and that compares equal to "" here
            ' too, so a first run also takes this branch.
            If finalkey.GetValue("Language") = "" Then 'if registry empty then set default Language path in registry
                regValue = strAppFolder & "\Languages\eng.Language"
                If System.IO.File.Exists(regValue.ToString) = True Then
                    finalkey.SetValue("Language", regValue, RegistryValueKind.String)
                Else
                    MsgBox("Default Language file does not exist. Can not load Interface.")
                    Application.Exit()
                End If

            ElseIf regValue <> "" Then 'if regValue isn't empty then set value of Language path in registry to that of regValue
                finalkey.SetValue("Language", regValue, RegistryValueKind.String)
            End If


            SetOrGetLanguagePathInReg = finalkey.GetValue("Language") 'return Language file path

        Catch x As Exception
            SetOrGetLanguagePathInReg = ""
            MsgBox("ErrCode: SOGL01")
            MsgBox(x.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settings.ini holds, one item per line: link, zip, city, state, country, juristic choice ("2"
    ''' Hanafi, "1" the other), then a final "0" that is not read back. This matches what
    ''' MenuItem_OK_Click writes. If the folder is missing it is created and nothing is loaded.
    ''' </summary>
    Sub LoadSettings()

        Dim folderExists As Boolean = Directory.Exists(strAppFolder)
        If folderExists = True Then
            ' From here on folderExists means "Settings.ini exists".
            folderExists = System.IO.File.Exists(strAppFolder & "\Settings.ini")
        Else
            System.IO.Directory.CreateDirectory(strAppFolder)
        End If

        Dim streamSettingsFile As StreamReader = Nothing
        If folderExists = True Then
            streamSettingsFile = System.IO.File.OpenText(strAppFolder & "\Settings.ini")

            UpdateLink.Text = streamSettingsFile.ReadLine

            Dim readLine As String

            strTextZip = streamSettingsFile.ReadLine

            strTextCity = streamSettingsFile.ReadLine

            strTextState = streamSettingsFile.ReadLine

            strTextCountry = streamSettingsFile.ReadLine

            'Panel Items

            sEnableCityState()

            Dim listCountry As StedySoft.SenseSDK.SensePanelComboItem
            Dim radioButtonPanelItem As StedySoft.SenseSDK.SensePanelRadioItem
            ' The city and state items are used without a Nothing check, so they must already be
            ' in the list when this runs.
            Dim txtboxPanelItem As StedySoft.SenseSDK.SensePanelTextboxItem = senseListCtrl("sTextCity")
            txtboxPanelItem.Text = strTextCity

            txtboxPanelItem = senseListCtrl("sTextState")
            txtboxPanelItem.Text = strTextState

            listCountry = senseListCtrl("sTextCountry")
            listCountry.SelectedText = strTextCountry

            senseListCtrl.FocusedItem = listCountry

            ' The zip item is looked up only after sEnableZipCode(True) has run, and only when a
            ' zip was saved.
            If strTextZip <> "" Then
                sEnableZipCode(True)

                txtboxPanelItem = senseListCtrl("sTextZipCode")
                txtboxPanelItem.Text = strTextZip
            End If

            JuristicMethods(1)
            PrayerTimesCalculationMethods(1)

            radioButtonPanelItem = senseListCtrl("HanafiRadioItem")
            readLine = streamSettingsFile.ReadLine
            ' "2" switches Hanafi on and "1" switches IHMRadioItem on if it exists. Any other
            ' value leaves both as JuristicMethods left them.
            If readLine = "2" Then
                radioButtonPanelItem.Status = ItemStatus.On
            ElseIf readLine = "1" Then
                radioButtonPanelItem = senseListCtrl("IHMRadioItem")
                If Not (radioButtonPanelItem Is Nothing) Then
                    radioButtonPanelItem.Status = ItemStatus.On
                End If
            End If
            streamSettingsFile.Dispose()
            streamSettingsFile.Close()
        End If
    End Sub

    ''' <summary>
    ''' The Cancel item has two roles, decided by its caption. When the caption equals text 102 it
    ''' starts the main program and closes everything. Otherwise, for example after
    ''' OnBeforeShowItemChildren set it to text 101, it only returns from a child panel to the main
    ''' list.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem_Cancel.Click
        Try
            If MenuItem_Cancel.Text = SelectedLanguageText(102) Then
                Me.Enabled = False
                ExecuteSalatReminder()
                senseListCtrl.FocusedItem = senseListCtrl("sTextCountry")
                senseListCtrl.Refresh()
                senseListCtrl.Update()
                ' Together these sleeps hold the UI thread for six seconds between starting the
                ' main program and exiting this one.
                System.Threading.Thread.Sleep(1000)
                senseListCtrl.Clear()
                senseListCtrl.Dispose()
                System.Threading.Thread.Sleep(5000)
                MenuItem_Cancel.Dispose()
                Me.Finalize()
                Me.Close()
                Application.Exit()
            Else
                senseListCtrl.ShowParent()
                senseListCtrl.FocusedItem = senseListCtrl("sTextCountry")
            End If

        Catch x As Exception
            MsgBox("ErrCode: CC01")
            MsgBox(x.Message)
        End Try
    End Sub

    Private Sub ExecuteSalatReminder()
        Try

            Dim objStartInfo As ProcessStartInfo
            ' The main program is expected next to this one in strAppFolder. It is started through
            ' the shell and not waited for, and if it is absent text 82 is shown instead.
            objStartInfo = New ProcessStartInfo(Path.Combine(strAppFolder, "Salat Reminder - SMS.exe"), "")

            If System.IO.File.Exists(objStartInfo.FileName) = True Then
                objStartInfo.UseShellExecute = True

                System.Diagnostics.Process.Start(objStartInfo)
            Else
                MsgBox(SelectedLanguageText(82), MsgBoxStyle.Critical)
            End If

        Catch x As Exception
            MsgBox("ErrCode: EO01")
            MsgBox(x.Message)
        End Try
    End Sub

    ''' <summary>
    ''' IPaintControl lets the SenseSDK controls call the form's protected OnPaint and
    ''' OnPaintBackground.
    ''' </summary>
    Public Sub InvokePaint(ByVal e As PaintEventArgs) Implements IPaintControl.InvokePaint
        Me.OnPaint(e)
    End Sub

    Public Sub InvokePaintBackground(ByVal e As PaintEventArgs) Implements IPaintControl.InvokePaintBackground
        Me.OnPaintBackground(e)
    End Sub

    Private Sub MenuItem_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem_OK.Click

        Try


            ' Disabled to prevent a second click during the slow steps. Each path that stops at a
            ' validation message, or at Cancel in the confirmation box, enables it again.
            MenuItem_OK.Enabled = False

            Dim listCountry As StedySoft.SenseSDK.SensePanelComboItem

            listCountry = senseListCtrl("sTextCountry")
            If Not (listCountry Is Nothing) Then
                strTextCountry = listCountry.SelectedText
            End If

            Dim txtboxPanelItem As StedySoft.SenseSDK.SensePanelTextboxItem

            ' The zip item exists only once sEnableZipCode has added it. Without it strTextZip
            ' keeps its current value.
            txtboxPanelItem = senseListCtrl("sTextZipCode")

            If Not (txtboxPanelItem Is Nothing) Then
                strTextZip = txtboxPanelItem.Text
            End If

            txtboxPanelItem = senseListCtrl("sTextCity")

            If Not (txtboxPanelItem Is Nothing) Then
                strTextCity = txtboxPanelItem.Text
            End If

            txtboxPanelItem = senseListCtrl("sTextState")

            If Not (txtboxPanelItem Is Nothing) Then
                strTextState = txtboxPanelItem.Text
            End If

            Dim radioButtonPanelItem As StedySoft.SenseSDK.SensePanelRadioItem
            ' Hanafi on gives 2, otherwise IHMRadioItem on gives 1. If neither is on,
            ' intRadioButton keeps its earlier value, which starts at 0.
            radioButtonPanelItem = senseListCtrl("HanafiRadioItem")
            If Not (radioButtonPanelItem Is Nothing) Then
                If radioButtonPanelItem.Status = ItemStatus.On Then
                    intRadioButton = 2
                Else
                    radioButtonPanelItem = senseListCtrl("IHMRadioItem")
                    If radioButtonPanelItem.Status = ItemStatus.On Then intRadioButton = 1
                End If
            End If


            Dim TextLen As Integer
            Dim continueBool As Boolean

            ' Lets pending paint messages run before the validation message boxes appear.
            Application.DoEvents()

            TextLen = Len(strTextZip)

            '---- If zipcode field has less than 5 characters, then validate city and country.
            continueBool = True
            ' A zip of 5 or more characters is accepted on its own. A shorter one requires both
            ' country and city: one missing gives message 83, both missing message 85.
            If TextLen < 5 Then
                If strTextCountry = "" Xor strTextCity = "" Then
                    SenseMessageBox.Show(SelectedLanguageText(83), SelectedLanguageText(84))
                    continueBool = False
                    MenuItem_OK.Enabled = True
                ElseIf strTextCountry = "" And strTextCity = "" Then
                    SenseMessageBox.Show(SelectedLanguageText(85), SelectedLanguageText(86))
                    continueBool = False
                    MenuItem_OK.Enabled = True
                End If
            End If
            '----------------------------------------------------------------------------------


            If continueBool = True Then
                ' The juristic choice is checked before the method, so only the first missing
                ' choice is reported on each click.
                If intRadioButton = 0 Then
                    SenseMessageBox.Show(SelectedLanguageText(87), SelectedLanguageText(88))
                    continueBool = False
                    MenuItem_OK.Enabled = True
                ElseIf sPTCM = "0" Then
                    SenseMessageBox.Show(SelectedLanguageText(89), SelectedLanguageText(90))
                    continueBool = False
                    MenuItem_OK.Enabled = True
                ElseIf continueBool = True Then
                    'Iniating to begin proccess of fetching UpdateLink url info from internet
                    senseListCtrl.FocusedItem = senseListCtrl("sTextCountry")

                    senseListCtrl.Refresh()
                    senseListCtrl.Update()
                    Application.DoEvents()

                    Dim myMsgBox As MsgBoxResult

                    ' Only OK continues to the fetch.
                    myMsgBox = MsgBox(SelectedLanguageText(91) & vbCrLf & vbCrLf & SelectedLanguageText(92), MsgBoxStyle.OkCancel, SelectedLanguageText(93))

                    If myMsgBox = MsgBoxResult.Ok Then

                        Me.Enabled = False

                        ' A hidden parent item whose children show the progress of the fetch. Any
                        ' items left from an earlier run are removed first, so repeated runs do
                        ' not add duplicates.
                        Dim scanningPanel As New StedySoft.SenseSDK.SensePanelMoreItem("LoadingItem")
                        scanningPanel.Name = "LoadingItem"
                        scanningPanel.Visible = False

                        If senseListCtrl.ItemExists("LoadingText") Then senseListCtrl.RemoveItem("LoadingText")
                        If senseListCtrl.ItemExists("LoadingItem") Then senseListCtrl.RemoveItem("LoadingItem")


                        Dim TextboxItemCurrent As New StedySoft.SenseSDK.SensePanelTextboxItem("LoadingText")
                        TextboxItemCurrent.Text = " " & SelectedLanguageText(94) & "..."

                        TextboxItemCurrent.TextAlign = HorizontalAlignment.Left
                        TextboxItemCurrent.LabelText = ""
                        TextboxItemCurrent.Height = Me.Height / 6
                        TextboxItemCurrent.LayoutSytle = SenseTexboxLayoutStyle.vbEx2003NoLabel
                        TextboxItemCurrent.Multiline = True

                        ' The children are added directly after the parent. Because the parent
                        ' then already has children, OnBeforeShowItemChildren returns early for
                        ' it.
                        senseListCtrl.AddItem(scanningPanel)
                        scanningPanel.Children.Add(New StedySoft.SenseSDK.SensePanelDividerItem("DividerItemLoading", SelectedLanguageText(95) & ":"))
                        scanningPanel.Children.Add(TextboxItemCurrent)

                        senseListCtrl.FocusedItem = scanningPanel
                        senseListCtrl.ShowChildren()

                        Application.DoEvents()

                        ' "0" is the no-data marker. Unless ReceiveDataFile replaces it, the
                        ' settings file is neither written nor reloaded, and the list goes back.
                        Dim receivedData As String = "0"

                        ' Each stage appends one language line (texts 96 to 100) to the progress
                        ' box, and Refresh repaints it.
                        TextboxItemCurrent.Text = TextboxItemCurrent.Text & vbCrLf & " " & SelectedLanguageText(96) & "..."
                        senseListCtrl.Refresh()

                        ReceiveDataFile(receivedData)

                        If receivedData <> "0" Then
                            Dim strDataToWriteAllEntries As String
                            ' The first line is the fetched link. ReceiveDataFile also put it in
                            ' UpdateLink.Text, which the second ReceiveDataFile call receives, and
                            ' LoadSettings reads it back from here.
                            strDataToWriteAllEntries = receivedData & vbCrLf
                            strDataToWriteAllEntries = strDataToWriteAllEntries & strTextZip & vbCrLf
                            strDataToWriteAllEntries = strDataToWriteAllEntries & strTextCity & vbCrLf
                            strDataToWriteAllEntries = strDataToWriteAllEntries & strTextState & vbCrLf
                            strDataToWriteAllEntries = strDataToWriteAllEntries & strTextCountry & vbCrLf
                            ' Since 0 was refused above, intRadioButton is 1 or 2 here, and the
                            ' else branch writes 1.
                            If intRadioButton = 2 Then
                                strDataToWriteAllEntries = strDataToWriteAllEntries & 2 & vbCrLf
                            Else
                                strDataToWriteAllEntries = strDataToWriteAllEntries & 1 & vbCrLf
                            End If
                            strDataToWriteAllEntries = strDataToWriteAllEntries & "0"

                            TextboxItemCurrent.Text = TextboxItemCurrent.Text & vbCrLf & " " & SelectedLanguageText(97) & "..."
                            senseListCtrl.Refresh()

                            ' CreateText replaces any earlier Settings.ini completely.
                            Dim filewriter As StreamWriter = File.CreateText(strAppFolder & "\Settings.ini")
                            filewriter.Write(strDataToWriteAllEntries)

                            filewriter.Flush()
                            filewriter.Dispose()
                            filewriter.Close()

                            TextboxItemCurrent.Text = TextboxItemCurrent.Text & vbCrLf & " " & SelectedLanguageText(98) & "..."
                            senseListCtrl.Refresh()

                            ' UpdateLink.Text is not "0" here, so this call takes the download
                            ' branch and saves the timetable as iNet.txt.
                            ReceiveDataFile(UpdateLink.Text)

                            TextboxItemCurrent.Text = TextboxItemCurrent.Text & vbCrLf & " " & SelectedLanguageText(99) & "..."
                            senseListCtrl.Refresh()

                            ' Must run before iNet.txt is deleted below, because it reads that
                            ' file. If the download failed, the read throws inside
                            ' FormatTimmingiNet and reports FTI01 there.
                            FormatTimmingiNet()

                            TextboxItemCurrent.Text = TextboxItemCurrent.Text & vbCrLf & " " & SelectedLanguageText(100) & "..."
                            senseListCtrl.Refresh()

                            ' File.Delete does not throw when the file is absent, so a failed
                            ' download does not stop the rest of this path.
                            File.Delete(strAppFolder & "\iNet.txt")

                            CollapseItem(senseListCtrl("LoadingText"))
                            senseListCtrl.ShowParent()
                            senseListCtrl.FocusedItem = senseListCtrl("sTextCountry")
                            ' Reads back the file just written, so the list shows exactly what was
                            ' saved.
                            LoadSettings()

                            senseListCtrl.EndUpdate()
                            Me.Enabled = True
                            Me.Show()
                        Else
                            senseListCtrl.ShowParent()
                            Me.Enabled = True
                        End If
                    Else
                        MenuItem_OK.Enabled = True
                    End If
                End If
            End If

            ' Cleared on every path, including validation failures. The next OK reads them again
            ' from the list items that exist.
            strTextZip = ""
            strTextCity = ""
            strTextState = ""
            strTextCountry = ""
        Catch x As Exception
            MsgBox("ErrCode: OC01")
            MsgBox(x.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Given "0": asks the prayer-time service for the link of the place's timetable, which then
    ''' replaces "0" and goes into UpdateLink.Text; an unknown place or no answer leaves "0".
    ''' Given a link: saves the timetable there as iNet.txt.
    ''' </summary>
    Private Sub ReceiveDataFile(ByRef receivedData As String)
        ' Any network or file error is caught here. On the query path receivedData is assigned
        ' only after a usable answer arrives, so a failure leaves it at "0" and the caller skips
        ' writing and reloading.
        Try
            Dim client As New System.Net.WebClient()
            If receivedData = "0" Then
                ' The place fields are escaped before they go into the query, and the current year
                ' selects which year's timetable is requested.
                Dim answer As String = client.DownloadString("http://updates.example/PrayerTimes/place?zip=" & Uri.EscapeDataString(strTextZip) & _
                    "&city=" & Uri.EscapeDataString(strTextCity) & "&state=" & Uri.EscapeDataString(strTextState) & _
                    "&country=" & Uri.EscapeDataString(strTextCountry) & "&juristic=" & intRadioButton & "&method=" & sPTCM & _
                    "&fajrTwilight=" & fajrTwilight & "&ishaTwilight=" & ishaTwilight & "&ishaInterval=" & ishaInterval & _
                    "&dhuhrInterval=" & Uri.EscapeDataString(dhuhrInterval) & "&maghribInterval=" & Uri.EscapeDataString(maghribInterval) & _
                    "&daylight=" & daylight & "&year=" & Year(Now)).Trim()
                ' The answer has been trimmed, so a reply of "0" or only whitespace is treated as
                ' "place not found" and shows text 104.
                If answer = "0" Or answer = "" Then
                    MsgBox(SelectedLanguageText(104))
                Else
                    receivedData = answer
                    UpdateLink.Text = answer
                End If
            Else
                ' DownloadFile overwrites an existing iNet.txt.
                client.DownloadFile(receivedData, strAppFolder & "\iNet.txt")
            End If
        Catch x As Exception
            MsgBox("ErrCode: RDF01")
            MsgBox(x.Message)
        End Try
    End Sub

    ''' <summary>
    ''' iNet.txt, the timetable rows ("[dd-MM-yyyy]" and the six times), to this year's
    ''' yyyy_Calendar.txt for the main program: a line a day, yyyyMMdd and the six times (Fajr,
    ''' sunrise, Dhuhr, Asr, Maghrib, Isha as H:mm), split by spaces.
    ''' </summary>
    Private Sub FormatTimmingiNet()
        ' Example: a row "[dd-MM-yyyy] t1 t2 t3 t4 t5 t6" is split on spaces and brackets with
        ' empty parts dropped, giving 7 fields. Field 0 is parsed as the date and output as
        ' yyyyMMdd followed by the six times.
        Try
            Dim calendar As New System.Text.StringBuilder
            For Each row As String In File.ReadAllLines(strAppFolder & "\iNet.txt")
                Dim fields() As String = row.Split(New Char() {" "c, "["c, "]"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim day As Date
                ' A row with any other field count, or whose first field does not match dd-MM-yyyy
                ' exactly, is skipped silently, so header or blank lines produce no output.
                If fields.Length = 7 AndAlso Date.TryParseExact(fields(0), "dd-MM-yyyy", Nothing, Globalization.DateTimeStyles.None, day) Then
                    calendar.AppendLine(Format(day, "yyyyMMdd") & " " & String.Join(" ", fields, 1, 6))
                End If
            Next
            ' The file is named after the current year, not the years in the rows, and it replaces
            ' any earlier file of that name.
            File.WriteAllText(strAppFolder & "\" & Year(Now) & "_Calendar.txt", calendar.ToString())
        Catch x As Exception
            MsgBox("ErrCode: FTI01")
            MsgBox(x.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills a SensePanelMoreItem's children only when it has none, so reopening a panel never
    ''' duplicates them. Setting the Cancel caption to text 101 makes mnuClose_Click return to the
    ''' parent instead of exiting. Sender must be a SensePanelMoreItem, otherwise DirectCast throws
    ''' and BSIC01 is shown. Cancel is never set, so showing always goes ahead.
    ''' </summary>
    Private Sub OnBeforeShowItemChildren(ByVal Sender As StedySoft.SenseSDK.SenseListControl.ISenseListItem, _
        ByRef Cancel As Boolean)
        Try

            Dim parent As StedySoft.SenseSDK.SensePanelMoreItem = DirectCast(Sender, StedySoft.SenseSDK.SensePanelMoreItem)

            If parent.Children.Count <> 0 Then
                'Don't add the items
                Exit Sub
            End If

            MenuItem_Cancel.Text = SelectedLanguageText(101)

            ' Only "LoadingItem" has children built here. Any other parent opens with no children
            ' added.
            Select Case parent.Name
                Case "LoadingItem"
                    parent.Children.Add(New SensePanelDividerItem("DividerItemLoading", SelectedLanguageText(95) & ":"))


                    Dim textbox As New StedySoft.SenseSDK.SensePanelTextboxItem("LoadingTest")
                    textbox.Text = SelectedLanguageText(103)
                    textbox.TextAlign = HorizontalAlignment.Left
                    textbox.LabelText = SelectedLanguageText(95) & ":"
                    textbox.LayoutSytle = SenseTexboxLayoutStyle.vbEx2003NoLabel
                    textbox.Multiline = True
                    parent.Children.Add(textbox)

            End Select

        Catch x As Exception
            MsgBox("ErrCode: BSIC01")
            MsgBox(x.Message)
        End Try
    End Sub
End Class
