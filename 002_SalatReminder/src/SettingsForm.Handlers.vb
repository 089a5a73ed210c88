' Handles the settings form's events. On load it builds the scrolling settings list, and
' afterwards it copies the user's combo, text box, checkbox and radio choices into form-level
' string fields. SettingsForm_Load must run first: it reads the language table, labels the menus,
' hooks the show/hide-children handlers, adds every item between BeginUpdate and EndUpdate, then
' calls LoadSettings and enables the SIP. Two fields carry state across calls: _childLevel counts
' open child panels to decide when the menus are usable, and _sipOffset remembers how far the list
' was scrolled for the soft keyboard so that scroll can be undone.
Imports StedySoft.SenseSDK
Imports StedySoft.SenseSDK.DrawingCE

Partial Public Class SettingsForm
    Inherits System.Windows.Forms.Form
    Implements IPaintControl

    'TextBox IO
    'Preyer Times Settings DD's IO


    Private Sub FajrComboItemOnSelectedValueChanged(ByVal Sender As Object, ByVal Index As String)
        Try

            Dim item As SensePanelComboItem = Sender

            ' The value is stored only when the calculation method code is "6" or "7"; for any
            ' other code fajrTwilight keeps whatever it held before.
            Select Case sPTCM

                Case "6"

                    fajrTwilight = item.SelectedItem.Value.ToString()

                Case "7"

                    fajrTwilight = item.SelectedItem.Value.ToString()
            End Select
            ' An angle of "0" is stored as an empty string, so later code sees "no twilight angle"
            ' rather than zero degrees.
            If fajrTwilight = "0" Then fajrTwilight = ""
        Catch ex As Exception
            MsgBox("ErrCode: FAIA02")
            MsgBox(ex.Message)

        End Try
    End Sub

    ' Isha angle or delay changed
    Private Sub IshaComboItemOnSelectedValueChanged(ByVal Sender As Object, ByVal Index As String)
        Try

            Dim item As SensePanelComboItem = Sender


            ' Language text 131 marks the entries that give a delay instead of an angle. When the
            ' selected text contains it, the value goes to ishaInterval and the twilight angle is
            ' reset.
            If (InStr(item.SelectedText, SelectedLanguageText(131))) > 0 Then

                ishaInterval = item.SelectedItem.Value.ToString()
                ' In this branch the angle stays "0", not the empty string the angle branch stores
                ' for zero.
                ishaTwilight = "0"


            Else
                ishaTwilight = item.SelectedItem.Value.ToString()

                If (ishaTwilight = "0") Then ishaTwilight = ""

            End If
        Catch ex As Exception
            MsgBox("ErrCode: FAIA03")
            MsgBox(ex.Message)

        End Try
    End Sub

    'Enable Dhuhr Interval
    Private Sub sEnableDhuhrInterval()
        Try

            ' The divider is added only once; sEnableMagribInterval adds none, so the Maghrib box
            ' relies on this divider when it is added right after the Dhuhr one during load.
            If (Not senseListCtrl.ItemExists("IntervalDevider")) Then senseListCtrl.AddItem(New SensePanelDividerItem("IntervalDevider", SelectedLanguageText(132)))

            ' Calling this again on an existing item only resets its text to "1". The LostFocus
            ' handler is attached only on creation, so repeated calls never wire SetInterval
            ' twice.
            If (senseListCtrl.ItemExists("EnableDhuhrInterval")) Then

                Dim intervalItem As SensePanelTextboxItem = senseListCtrl("EnableDhuhrInterval")
                intervalItem.Text = "1"

            Else

                Dim newItem As New SensePanelTextboxItem("EnableDhuhrInterval")

                newItem.LayoutSytle = SenseTexboxLayoutStyle.StandardDocked


                newItem.LabelText = SelectedLanguageText(133) & ":"
                newItem.Text = "1"
                newItem.ShowSeparator = False


                ' The interval field is updated only when the box loses focus, so text still being
                ' typed is not yet in dhuhrInterval.
                AddHandler newItem.LostFocus, AddressOf SetInterval
                senseListCtrl.AddItem(newItem)

            End If
        Catch ex As Exception

            MsgBox("ErrCode: DI01")
            MsgBox(ex.Message)
        End Try
    End Sub


    Private Sub SetInterval(ByVal Sender As Object, ByVal e As System.EventArgs)
        Try

            Dim item As SensePanelTextboxItem = Sender
            ' The item name chooses the target field. The text is copied exactly as typed with no
            ' numeric check, so "abc" or "" is stored as it stands.
            Select Case item.Name
                Case "EnableDhuhrInterval"
                    dhuhrInterval = item.Text
                Case "EnableMagribInterval"
                    maghribInterval = item.Text

            End Select


        Catch ex As Exception
            MsgBox("ErrCode: SI01")
            MsgBox(ex.Message)

        End Try
    End Sub

    'Enable Magrib Interval
    Private Sub sEnableMagribInterval()
        Try

            ' Same create-or-reset pattern as the Dhuhr interval: an existing box is reset to "1",
            ' and a new one gets the SetInterval handler.
            If (senseListCtrl.ItemExists("EnableMagribInterval")) Then

                Dim intervalItem As SensePanelTextboxItem = senseListCtrl("EnableMagribInterval")
                intervalItem.Text = "1"

            Else

                Dim newItem As New SensePanelTextboxItem("EnableMagribInterval")

                newItem.LayoutSytle = SenseTexboxLayoutStyle.StandardDocked


                newItem.LabelText = SelectedLanguageText(134) & ":"
                newItem.Text = "1"
                newItem.ShowSeparator = False
                AddHandler newItem.LostFocus, AddressOf SetInterval
                senseListCtrl.AddItem(newItem)


            End If

        Catch ex As Exception

            MsgBox("ErrCode: MI01")
            MsgBox(ex.Message)
        End Try
    End Sub

    'Enable Daylight
    Private Sub sEnableDaylight()
        Try

            ' Created only when absent. It starts Off, and the daylight field changes only when
            ' OnDaylightCheckBoxChanged runs, not from this initial state.
            If (Not senseListCtrl.ItemExists("DaylightCheckBox")) Then

                Dim newItem As New SensePanelCheckboxItem("DaylightCheckBox")
                ' Language text 135 is used as a format string, with the item name as argument
                ' {0}.
                newItem.PrimaryText = String.Format(SelectedLanguageText(135), newItem.Name)
                newItem.Status = ItemStatus.Off
                newItem.ShowSeparator = False

                AddHandler newItem.OnStatusChanged, AddressOf OnDaylightCheckBoxChanged
                senseListCtrl.AddItem(newItem)

            End If
        Catch ex As Exception
            MsgBox("ErrCode: DL01")
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub OnDaylightCheckBoxChanged(ByVal Sender As Object, ByVal Index As Integer)
        Try

            Dim item As SensePanelCheckboxItem = Sender

            ' Any status other than On, including an indeterminate one, maps to "0".
            If CType(item.Status, ItemStatus) = ItemStatus.On Then

                daylight = "1"
            Else
                daylight = "0"

            End If

        Catch ex As Exception
            MsgBox("ErrCode: DL02")
            MsgBox(ex.Message)
        End Try
    End Sub

    ' Country, State, City Item Index Changed
    Private Sub iCountryCombo_OnSelectedValueChanged(ByVal Sender As Object, ByVal Index As Integer)
        Try

            Dim item As SensePanelComboItem = Sender

            Select Case item.Name
                Case "sTextCountry"


                    ' USA and CANADA use a zip code, so the city and state boxes are hidden and
                    ' emptied. Every other country hides the zip box and uses city and state
                    ' instead.
                    If item.SelectedText = "USA" Or item.SelectedText = "CANADA" Then
                        If Not senseListCtrl.ItemExists("sTextCity") Then

                            ' The city and state items must exist before they are looked up by
                            ' name below, so they are created first if missing.
                            sEnableCityState()

                            Dim cityItem As SensePanelTextboxItem = senseListCtrl("sTextCity")
                            cityItem.Visible = False
                            cityItem.Text = ""
                            Dim stateItem As SensePanelTextboxItem = senseListCtrl("sTextState")
                            stateItem.Visible = False
                            stateItem.Text = ""

                        Else

                            Dim cityItem As SensePanelTextboxItem = senseListCtrl("sTextCity")
                            cityItem.Visible = False
                            cityItem.Text = ""
                            Dim stateItem As SensePanelTextboxItem = senseListCtrl("sTextState")
                            stateItem.Visible = False

                        End If
                        sEnableZipCode(True)
                    Else
                        Dim zipItem As SensePanelTextboxItem
                        ' The zip item is created even for countries that hide it, so the lookup
                        ' by name that follows always finds it.
                        If Not senseListCtrl.ItemExists("sTextZipCode") Then

                            sEnableZipCode(True)

                            zipItem = senseListCtrl("sTextZipCode")
                            zipItem.Visible = False

                        Else

                            zipItem = senseListCtrl("sTextZipCode")
                            zipItem.Visible = False

                        End If
                        zipItem.Text = ""


                        sEnableCityState()


                        Dim cityItem As SensePanelTextboxItem = senseListCtrl("sTextCity")

                        cityItem.Text = ""
                        Dim stateItem As SensePanelTextboxItem = senseListCtrl("sTextState")

                        stateItem.Text = ""

                    End If
            End Select
            ' These stored address strings are cleared after every country combo change, whichever
            ' branch ran, so a new country never inherits the old location.
            strTextZip = ""
            strTextCity = ""
            strTextState = ""

        Catch ex As Exception
            MsgBox("ErrCode: CSIC01")
            MsgBox(ex.Message)
        End Try
    End Sub

    'Juristic Radio Item Status Changed
    Private Sub OnRadioStatusChanged(ByVal Sender As Object, ByVal Status As ItemStatus)
        Try

            Dim item As SensePanelRadioItem = Sender

            ' The two school radio items act as one exclusive pair: the sender is forced On and
            ' the other one Off, whichever was tapped.
            If item.Name = "HanafiRadioItem" Then

                item.Status = ItemStatus.On
                item = senseListCtrl("IHMRadioItem")
                item.Status = ItemStatus.Off

            Else

                item.Status = ItemStatus.On
                item = senseListCtrl("HanafiRadioItem")
                item.Status = ItemStatus.Off
            End If
        Catch ex As Exception
            MsgBox("ErrCode: RSC01")
            MsgBox(ex.Message)
        End Try
    End Sub


    Private Sub SettingsForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Verify and Read Language Chosen By User.
        Call readLanguage()
        ' readLanguage runs before this block because every label here indexes
        ' SelectedLanguageText.
        Try
            MenuItem_Cancel.Text = SelectedLanguageText(102)
            MenuItem_OK.Text = SelectedLanguageText(136)
            senseSettingsHeader.Text = "Salat Reminder - " + SelectedLanguageText(81)
            Me.Text = SelectedLanguageText(81)

        Catch ex As Exception
            MsgBox("ErrCode: FL01")
            MsgBox(ex.Message)
        End Try


        Try

            ' Add Event Handlers

            AddHandler senseListCtrl.OnBeforeShowItemChildren, AddressOf OnBeforeShowItemChildren
            AddHandler senseListCtrl.OnShowItemChildren, AddressOf OnShowItemChildren
            AddHandler senseListCtrl.OnHideItemChildren, AddressOf OnHideItemChildren

            ' These scrolling parameters tune the list's touch behaviour: minimum drag before
            ' scrolling, animation sleep, velocity factor and springback.
            senseListCtrl.MinimumMovement = 15
            senseListCtrl.ThreadSleep = 100
            senseListCtrl.Velocity = 0.9F
            senseListCtrl.Springback = 0.35F

            ' All items are added inside BeginUpdate/EndUpdate, so the list lays out and paints
            ' once instead of after each AddItem.
            senseListCtrl.BeginUpdate()

            Me.BackColor = SenseColors.List_Background


            LoadCountriesInCombo()
            Dim angleCombo As SensePanelComboItem
            sEnableZipCode(False)

            sEnableCityState()

            JuristicMethods(1)
            PrayerTimesCalculationMethods(1)


            ' The Fajr and Isha angle combos are built and then hidden straight away; they start
            ' out invisible until something shows them.
            FajrAndIshaAngles(1, False)
            angleCombo = senseListCtrl("FAIA1ComboItem")
            angleCombo.Visible = False
            angleCombo = senseListCtrl("FAIA2ComboItem")
            angleCombo.Visible = False

            sEnableDhuhrInterval()
            sEnableMagribInterval()
            sEnableDaylight()

            senseListCtrl.EndUpdate()

            ' LoadSettings runs after EndUpdate, once every named item it may need already exists.
            LoadSettings()

            ' The SIP is enabled only after the list is built, and sip_EnabledChanged is hooked
            ' last.
            StedySoft.SenseSDK.SIP.Enable(senseListCtrl.Handle)
            AddHandler sip.EnabledChanged, AddressOf sip_EnabledChanged
        Catch ex As Exception
            MsgBox("ErrCode: FL02")
            MsgBox(ex.Message)
        End Try
    End Sub


    Private Sub SettingsForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

    End Sub

    Private Sub SettingsForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed

    End Sub


    Private Sub sip_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs)


        ' Work is done only when the keyboard appears. The focused item's rectangle is moved into
        ' form coordinates by adding the list's top.
        If sip.Enabled = True Then
            Dim item As SenseListControl.ISenseListItem = senseListCtrl.FocusedItem
            Dim itemRect As Rectangle = item.ClientRectangle
            itemRect.Offset(0, (senseListCtrl.Bounds.Top))

            If TypeOf (item) Is SensePanelTextboxItem Then
                ' Example: if the item's bottom is at 300 and the visible desktop height is 250,
                ' _sipOffset becomes 50 and the list scrolls by -50, which lifts the box into the
                ' visible area above the keyboard.
                If itemRect.Bottom > sip.VisibleDesktop.Height Then
                    _sipOffset = Math.Abs(sip.VisibleDesktop.Height - itemRect.Bottom)
                    senseListCtrl.ScrollList(-_sipOffset)
                    senseListCtrl.Invalidate()
                End If
            Else
                ' When the focus is not a text box, an earlier offset is scrolled back and then
                ' cleared, so the list does not drift further with each keyboard toggle.
                If Not _sipOffset.Equals(0) Then
                    senseListCtrl.ScrollList(_sipOffset)
                    senseListCtrl.Invalidate()
                End If
                _sipOffset = 0
            End If
        End If
    End Sub


    ' This method will show what menus to display when showing a control's children. 
    Private Sub OnShowItemChildren(ByVal Sender As StedySoft.SenseSDK.SenseListControl.ISenseListItem)

        ' Increase the child level so we know what menus should be displayed when hiding individual controls
        _childLevel += 1

        ' Disable the menu commands
        MenuItem_Cancel.Enabled = False
        ' Both menus stay disabled while any child panel is open; OnHideItemChildren turns them
        ' back on only when the level returns to -1.
        MenuItem_OK.Enabled = False


        MenuItem_Cancel.Text = ""
        MenuItem_Cancel.Text = SelectedLanguageText(101)

        Dim loadingText As SensePanelTextboxItem

        ' The LoadingText item grows in 16-pixel steps from about Height/6.1 to just past
        ' Height/1.3. With Height 320 it starts at 52, the limit is 246, and 13 passes leave it at
        ' 260.
        Dim iHeight As Integer = CType((Height / 1.3), Integer)
        Dim iHeightCur As Integer = CType((Height / 6.1), Integer)

        While iHeightCur <= iHeight

            ' Each step is bracketed by BeginUpdate/EndUpdate and forced to repaint with Refresh,
            ' which makes the growth visible as an animation on the UI thread.
            senseListCtrl.BeginUpdate()
            iHeightCur = iHeightCur + 16
            loadingText = senseListCtrl("LoadingText")
            loadingText.Height = iHeightCur


            senseListCtrl.EndUpdate()
            senseListCtrl.Refresh()
        End While

    End Sub

    Private Sub CollapseItem(ByVal itmLoading As SensePanelTextboxItem)
        Try


            ' The reverse of the opening animation. With Height 320 it starts at 246 and the floor
            ' is 52 (51.6 rounded); 13 steps of 16 end at 38, just below the floor.
            Dim iHeight As Integer = CType((Height / 1.3), Integer)
            Dim iHeightCur As Integer = CType((Height / 6.2), Integer)

            itmLoading.Text = SelectedLanguageText(100) & "..."

            While iHeight >= iHeightCur
                senseListCtrl.BeginUpdate()
                iHeight = iHeight - 16
                ' The item is looked up again by name on each pass, so the passed-in item only
                ' receives the text change.
                itmLoading = senseListCtrl("LoadingText")
                itmLoading.Height = iHeight
                senseListCtrl.EndUpdate()
                senseListCtrl.Refresh()
            End While
        Catch ex As Exception
            MsgBox("ErrCode: CI01")
            MsgBox(ex.Message)
        End Try

    End Sub

    ' This method will show what menus to display when hiding a control's children
    Private Sub OnHideItemChildren(ByVal Sender As StedySoft.SenseSDK.SenseListControl.ISenseListItem)
        ' Deacrease the child level so we know what menus should be displayed when hiding individual controls
        _childLevel -= 1
        ' The menus come back only at -1, so every show of children must be matched by a hide or
        ' the menus stay disabled.
        If _childLevel.Equals(-1) Then
            MenuItem_OK.Enabled = True
            MenuItem_Cancel.Enabled = True
            MenuItem_Cancel.Text = SelectedLanguageText(102)
        End If

    End Sub

    Private Sub OnOnOffItemStatusChanged(ByVal Sender As Object, ByVal Status As ItemStatus)
        Dim itm As SensePanelOnOffItem = Sender
        ' The secondary text reports the item's own enabled state and on/off status, for example
        ' "Enabled and On".
        itm.SecondaryText = String.Format("{0} and {1}", IIf(itm.Enabled, "Enabled", "Disabled"), IIf(CType(itm.Status, ItemStatus).Equals(ItemStatus.On), "On", "Off"))

        'Disable/Enable the other control
        Dim othername As String = IIf(itm.Name.Equals("OnOffItem01"), "OnOffItem02", "OnOffItem01")
        ' Items 01 and 02 form a pair: whichever one changes, the other is enabled only while this
        ' one is On, and its text is refreshed to match.
        Dim otheritm As SensePanelOnOffItem = senseListCtrl(othername)
        ' The pair partner may not be in the list; when the lookup returns Nothing, the partner
        ' step is skipped.
        If Not otheritm Is Nothing Then
            otheritm.Enabled = CType(Status, ItemStatus).Equals(ItemStatus.On)
            otheritm.SecondaryText = String.Format("{0} and {1}", IIf(otheritm.Enabled, "Enabled", "Disabled"), IIf(CType(otheritm.Status, ItemStatus).Equals(ItemStatus.On), "On", "Off"))
        End If
    End Sub

    Private Sub OnCheckboxStatusChanged(ByVal Sender As Object, ByVal Status As ItemStatus)
        Dim itm As SensePanelCheckboxItem = Sender
        itm.SecondaryText = String.Format("{0} and {1}", IIf(itm.Enabled, "Enabled", "Disabled"), IIf(CType(itm.Status, ItemStatus).Equals(ItemStatus.On), "Checked", "Un-Checked"))


        ' Same pairing rule as the on/off items, using the checkbox names and Checked/Un-Checked
        ' wording.
        Dim othername As String = IIf(itm.Name.Equals("CheckItem01"), "CheckItem02", "CheckItem01")
        Dim otheritm As SensePanelCheckboxItem = senseListCtrl(othername)
        If Not otheritm Is Nothing Then
            otheritm.Enabled = CType(Status, ItemStatus).Equals(ItemStatus.On)
            otheritm.SecondaryText = String.Format("{0} and {1}", IIf(otheritm.Enabled, "Enabled", "Disabled"), IIf(CType(otheritm.Status, ItemStatus).Equals(ItemStatus.On), "Checked", "Un-Checked"))
        End If

    End Sub

    Private Sub OnCheckboxTextStatusChanged(ByVal Sender As Object, ByVal Status As ItemStatus)
        Dim itm As SensePanelCheckboxItem = Sender
        Dim currentStatus As ItemStatus = itm.Status

        ' While the checkbox is On, all four edit items switch to column layout, and back to
        ' standard layout when it is not. They switch together inside one update.
        senseListCtrl.BeginUpdate()

        Dim itm1 As SensePanelTextboxItem = senseListCtrl("TextItem01")
        itm1.LayoutSytle = CType(IIf(CType(currentStatus, ItemStatus).Equals(ItemStatus.On), SenseTexboxLayoutStyle.ColumnDocked, SenseTexboxLayoutStyle.StandardDocked), SenseTexboxLayoutStyle)

        Dim itm2 As SensePanelTextboxItem = senseListCtrl("TextItem02")
        itm2.LayoutSytle = CType(IIf(CType(currentStatus, ItemStatus).Equals(ItemStatus.On), SenseTexboxLayoutStyle.ColumnDocked, SenseTexboxLayoutStyle.StandardDocked), SenseTexboxLayoutStyle)

        Dim itm3 As SensePanelMaskedEditItem = senseListCtrl("MaskedEditItem01")
        itm3.LayoutSytle = CType(IIf(CType(currentStatus, ItemStatus).Equals(ItemStatus.On), SenseTexboxLayoutStyle.ColumnDocked, SenseTexboxLayoutStyle.StandardDocked), SenseTexboxLayoutStyle)

        Dim itm4 As SensePanelMaskedEditItem = senseListCtrl("MaskedEditItem02")
        itm4.LayoutSytle = CType(IIf(CType(currentStatus, ItemStatus).Equals(ItemStatus.On), SenseTexboxLayoutStyle.ColumnDocked, SenseTexboxLayoutStyle.StandardDocked), SenseTexboxLayoutStyle)

        senseListCtrl.EndUpdate()

    End Sub

    Private Sub OnTrackbarItemValueChanged(ByVal Sender As Object, ByVal Index As Integer)
        Dim itm As SensePanelTrackbarItem = Sender
        Dim itmCompare As SensePanelTrackbarItem = senseListCtrl("TrackItem02")
        ' TrackItem02 follows the sender's value with an animation rather than a jump.
        itmCompare.AnimateValueTo(itm.Value)
    End Sub

    Private Sub OnButtonItemClick(ByVal Sender As Object)
        ' Whichever button was clicked, ButtonItem01 is looked up by name and its visibility
        ' flipped, so each click toggles it between shown and hidden.
        Dim itm As SensePanelButtonItem = senseListCtrl("ButtonItem01")
        If Not itm Is Nothing Then
            itm.Visible = Not itm.Visible
        End If
    End Sub

End Class
