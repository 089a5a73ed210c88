<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMainPanel
    Inherits System.Windows.Forms.Form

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
    Private mainMenu1 As System.Windows.Forms.MainMenu

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.itmHeader = New StedySoft.SenseSDK.SenseHeaderControl
        Me.sMainPanelListControl = New StedySoft.SenseSDK.SenseListControl
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem_Exit = New System.Windows.Forms.MenuItem
        Me.MenuItem_Menu = New System.Windows.Forms.MenuItem
        Me.MenuItem_About = New System.Windows.Forms.MenuItem
        Me.MenuItemUpdateCheck = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem_SMSTest = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuItemAzan = New System.Windows.Forms.MenuItem
        Me.MenuItemSMSDisabled = New System.Windows.Forms.MenuItem
        Me.MenuApp = New System.Windows.Forms.MenuItem
        Me.MenuItemRTime = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem_Setings = New System.Windows.Forms.MenuItem
        Me.MenuItemUpdateIcon = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItemLanguageSelection = New System.Windows.Forms.MenuItem
        Me.MainPanel = New System.Windows.Forms.Panel
        Me.LabelIshaTime = New System.Windows.Forms.Label
        Me.LabelMagribTime = New System.Windows.Forms.Label
        Me.LabelAsarTime = New System.Windows.Forms.Label
        Me.LabelZoharTime = New System.Windows.Forms.Label
        Me.LabelSunrizeTime = New System.Windows.Forms.Label
        Me.LabelFajarTime = New System.Windows.Forms.Label
        Me.LabelSunrize = New System.Windows.Forms.Label
        Me.LabelIsha = New System.Windows.Forms.Label
        Me.LabelAsar = New System.Windows.Forms.Label
        Me.LabelMagrib = New System.Windows.Forms.Label
        Me.LabelZohar = New System.Windows.Forms.Label
        Me.LabelFajar = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.sip = New Microsoft.WindowsCE.Forms.InputPanel(Me.components)
        Me.MainPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'itmHeader
        '
        Me.itmHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.itmHeader.ForeColor = System.Drawing.Color.Gray
        Me.itmHeader.Location = New System.Drawing.Point(0, 0)
        Me.itmHeader.Name = "itmHeader"
        Me.itmHeader.Size = New System.Drawing.Size(240, 36)
        Me.itmHeader.TabIndex = 1
        '
        'sMainPanelListControl
        '
        Me.sMainPanelListControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sMainPanelListControl.FocusedItem = Nothing
        Me.sMainPanelListControl.IsMenuScrollType = False
        Me.sMainPanelListControl.IsSecondaryScrollType = False
        Me.sMainPanelListControl.Location = New System.Drawing.Point(0, 36)
        Me.sMainPanelListControl.MinimumMovement = 30
        Me.sMainPanelListControl.Name = "sMainPanelListControl"
        Me.sMainPanelListControl.ShowScrollIndicator = True
        Me.sMainPanelListControl.Size = New System.Drawing.Size(240, 232)
        Me.sMainPanelListControl.Springback = 0.1!
        Me.sMainPanelListControl.TabIndex = 2
        Me.sMainPanelListControl.ThreadSleep = 100
        Me.sMainPanelListControl.TopIndex = 0
        Me.sMainPanelListControl.Velocity = 0.9!
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.MenuItem_Exit)
        Me.mainMenu1.MenuItems.Add(Me.MenuItem_Menu)
        '
        'MenuItem_Exit
        '
        Me.MenuItem_Exit.Text = "Exit"
        '
        'MenuItem_Menu
        '
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItem_About)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItemUpdateCheck)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItem5)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItem_SMSTest)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItem8)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItemAzan)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItemSMSDisabled)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuApp)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItemRTime)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItem2)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItem_Setings)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItemUpdateIcon)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItem1)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItemLanguageSelection)
        Me.MenuItem_Menu.Text = "Options"
        '
        'MenuItem_About
        '
        Me.MenuItem_About.Text = "About"
        '
        'MenuItemUpdateCheck
        '
        Me.MenuItemUpdateCheck.Text = "Check for Updates"
        '
        'MenuItem5
        '
        Me.MenuItem5.Text = "-"
        '
        'MenuItem_SMSTest
        '
        Me.MenuItem_SMSTest.Text = "Test SMS"
        '
        'MenuItem8
        '
        Me.MenuItem8.Text = "-"
        '
        'MenuItemAzan
        '
        Me.MenuItemAzan.Text = "Azan"
        '
        'MenuItemSMSDisabled
        '
        Me.MenuItemSMSDisabled.Text = "Disable SMS"
        '
        'MenuApp
        '
        Me.MenuApp.Text = "Set as Appointment"
        '
        'MenuItemRTime
        '
        Me.MenuItemRTime.Text = "Set Reminder Time"
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "-"
        '
        'MenuItem_Setings
        '
        Me.MenuItem_Setings.Text = "Calendar Settings"
        '
        'MenuItemUpdateIcon
        '
        Me.MenuItemUpdateIcon.Text = "Update Start Menu Icon"
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "-"
        '
        'MenuItemLanguageSelection
        '
        Me.MenuItemLanguageSelection.Text = "Select Language"
        '
        'MainPanel
        '
        Me.MainPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.MainPanel.Controls.Add(Me.LabelIshaTime)
        Me.MainPanel.Controls.Add(Me.LabelMagribTime)
        Me.MainPanel.Controls.Add(Me.LabelAsarTime)
        Me.MainPanel.Controls.Add(Me.LabelZoharTime)
        Me.MainPanel.Controls.Add(Me.LabelSunrizeTime)
        Me.MainPanel.Controls.Add(Me.LabelFajarTime)
        Me.MainPanel.Controls.Add(Me.LabelSunrize)
        Me.MainPanel.Controls.Add(Me.LabelIsha)
        Me.MainPanel.Controls.Add(Me.LabelAsar)
        Me.MainPanel.Controls.Add(Me.LabelMagrib)
        Me.MainPanel.Controls.Add(Me.LabelZohar)
        Me.MainPanel.Controls.Add(Me.LabelFajar)
        Me.MainPanel.Location = New System.Drawing.Point(0, 0)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(237, 137)
        Me.MainPanel.Visible = False
        '
        'LabelIshaTime
        '
        Me.LabelIshaTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelIshaTime.Location = New System.Drawing.Point(122, 111)
        Me.LabelIshaTime.Name = "LabelIshaTime"
        Me.LabelIshaTime.Size = New System.Drawing.Size(57, 18)
        Me.LabelIshaTime.Text = "00:00"
        '
        'LabelMagribTime
        '
        Me.LabelMagribTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelMagribTime.Location = New System.Drawing.Point(123, 93)
        Me.LabelMagribTime.Name = "LabelMagribTime"
        Me.LabelMagribTime.Size = New System.Drawing.Size(57, 18)
        Me.LabelMagribTime.Text = "00:00"
        '
        'LabelAsarTime
        '
        Me.LabelAsarTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelAsarTime.Location = New System.Drawing.Point(123, 75)
        Me.LabelAsarTime.Name = "LabelAsarTime"
        Me.LabelAsarTime.Size = New System.Drawing.Size(57, 18)
        Me.LabelAsarTime.Text = "00:00"
        '
        'LabelZoharTime
        '
        Me.LabelZoharTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelZoharTime.Location = New System.Drawing.Point(122, 57)
        Me.LabelZoharTime.Name = "LabelZoharTime"
        Me.LabelZoharTime.Size = New System.Drawing.Size(57, 18)
        Me.LabelZoharTime.Text = "00:00"
        '
        'LabelSunrizeTime
        '
        Me.LabelSunrizeTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelSunrizeTime.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Italic)
        Me.LabelSunrizeTime.Location = New System.Drawing.Point(122, 39)
        Me.LabelSunrizeTime.Name = "LabelSunrizeTime"
        Me.LabelSunrizeTime.Size = New System.Drawing.Size(57, 18)
        Me.LabelSunrizeTime.Text = "00:00"
        '
        'LabelFajarTime
        '
        Me.LabelFajarTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelFajarTime.Location = New System.Drawing.Point(123, 21)
        Me.LabelFajarTime.Name = "LabelFajarTime"
        Me.LabelFajarTime.Size = New System.Drawing.Size(57, 18)
        Me.LabelFajarTime.Text = "00:00"
        '
        'LabelSunrize
        '
        Me.LabelSunrize.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelSunrize.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Italic)
        Me.LabelSunrize.Location = New System.Drawing.Point(59, 39)
        Me.LabelSunrize.Name = "LabelSunrize"
        Me.LabelSunrize.Size = New System.Drawing.Size(55, 18)
        Me.LabelSunrize.Text = "Shorook"
        '
        'LabelIsha
        '
        Me.LabelIsha.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelIsha.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LabelIsha.Location = New System.Drawing.Point(59, 111)
        Me.LabelIsha.Name = "LabelIsha"
        Me.LabelIsha.Size = New System.Drawing.Size(55, 18)
        Me.LabelIsha.Text = "Isha"
        '
        'LabelAsar
        '
        Me.LabelAsar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelAsar.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LabelAsar.Location = New System.Drawing.Point(59, 75)
        Me.LabelAsar.Name = "LabelAsar"
        Me.LabelAsar.Size = New System.Drawing.Size(55, 18)
        Me.LabelAsar.Text = "Asar"
        '
        'LabelMagrib
        '
        Me.LabelMagrib.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelMagrib.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LabelMagrib.Location = New System.Drawing.Point(59, 93)
        Me.LabelMagrib.Name = "LabelMagrib"
        Me.LabelMagrib.Size = New System.Drawing.Size(55, 18)
        Me.LabelMagrib.Text = "Magrib"
        '
        'LabelZohar
        '
        Me.LabelZohar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelZohar.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LabelZohar.Location = New System.Drawing.Point(59, 57)
        Me.LabelZohar.Name = "LabelZohar"
        Me.LabelZohar.Size = New System.Drawing.Size(55, 18)
        Me.LabelZohar.Text = "Zohar"
        '
        'LabelFajar
        '
        Me.LabelFajar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelFajar.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LabelFajar.Location = New System.Drawing.Point(59, 21)
        Me.LabelFajar.Name = "LabelFajar"
        Me.LabelFajar.Size = New System.Drawing.Size(55, 18)
        Me.LabelFajar.Text = "Fajar"
        '
        'Timer1
        '
        Me.Timer1.Interval = 1400
        '
        'FormMainPanel
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.sMainPanelListControl)
        Me.Controls.Add(Me.itmHeader)
        Me.Controls.Add(Me.MainPanel)
        Me.KeyPreview = True
        Me.Menu = Me.mainMenu1
        Me.MinimizeBox = False
        Me.Name = "FormMainPanel"
        Me.Text = "Salat Reminder"
        Me.MainPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents AzanNotification As Microsoft.WindowsCE.Forms.Notification
    Friend WithEvents MenuItem_Exit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem_Menu As System.Windows.Forms.MenuItem
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents MenuItem_About As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem_SMSTest As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem_Setings As System.Windows.Forms.MenuItem
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents itmHeader As StedySoft.SenseSDK.SenseHeaderControl
    Public WithEvents sMainPanelListControl As StedySoft.SenseSDK.SenseListControl
    Friend WithEvents MenuApp As System.Windows.Forms.MenuItem
    Friend WithEvents LabelIshaTime As System.Windows.Forms.Label
    Friend WithEvents LabelMagribTime As System.Windows.Forms.Label
    Friend WithEvents LabelZoharTime As System.Windows.Forms.Label
    Friend WithEvents LabelSunrizeTime As System.Windows.Forms.Label
    Friend WithEvents LabelFajarTime As System.Windows.Forms.Label
    Friend WithEvents LabelSunrize As System.Windows.Forms.Label
    Friend WithEvents LabelIsha As System.Windows.Forms.Label
    Friend WithEvents LabelAsar As System.Windows.Forms.Label
    Friend WithEvents LabelMagrib As System.Windows.Forms.Label
    Friend WithEvents LabelZohar As System.Windows.Forms.Label
    Friend WithEvents LabelFajar As System.Windows.Forms.Label
    Friend WithEvents LabelAsarTime As System.Windows.Forms.Label
    Friend WithEvents MenuItemUpdateIcon As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemSMSDisabled As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemUpdateCheck As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemLanguageSelection As System.Windows.Forms.MenuItem

    Friend WithEvents MenuItemRTime As System.Windows.Forms.MenuItem
    Private WithEvents sip As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents MenuItemAzan As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
End Class
