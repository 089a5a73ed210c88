' Builds and removes the location and calculation-method rows of the settings list in
' senseListCtrl. Each row is keyed by a fixed item name, so a repeated call reuses the existing
' row rather than adding a duplicate. The add routines either create a row labelled from
' SelectedLanguageText or just show the existing one. The two routines taking intOnOff add their
' rows when it is 1 and remove them for any other value. When the calculation-method combo
' changes, its handler sets up the angle rows, refreshes the interval and daylight rows, and
' stores the chosen entry's value in sPTCM.
Imports StedySoft.SenseSDK

Partial Public Class SettingsForm
    Inherits System.Windows.Forms.Form

    '################################
    '#                              #
    '# Settings - Place and Method  #
    '#                              #
    '################################
   
    Private Sub sEnableZipCode(Optional ByVal booVisible As Boolean = True)
        Try
            ' An existing row only gets booVisible applied; its label and text are left as they
            ' are.
            If senseListCtrl.ItemExists("sTextZipCode") = True Then
                Dim ITZipCode As SensePanelTextboxItem = senseListCtrl("sTextZipCode")
                ITZipCode.Visible = booVisible
            Else
                Dim ITZipCode As New SensePanelTextboxItem("sTextZipCode")
                ITZipCode.LayoutSytle = 0
                ITZipCode.LabelText = SelectedLanguageText(114) & ":"
                ITZipCode.ShowSeparator = False
                ITZipCode.Text = ""
                senseListCtrl.AddItem(ITZipCode)
                ' Visibility is set after adding, so passing False still creates the row, just
                ' hidden.
                ITZipCode.Visible = booVisible
            End If
        Catch ex As Exception
            ' The error code and the message appear in two separate boxes, and the sub then
            ' returns normally, so the caller carries on.
            MsgBox("ErrCode: ADD02")
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the zip code routine, this one has no visibility parameter and only ever shows the
    ''' rows.
    ''' </summary>
    Private Sub sEnableCityState()
        Try
            ' State and City are checked independently, so if only one of them exists, the other
            ' is still created.
            If senseListCtrl.ItemExists("sTextState") = True Then
                Dim ITState As SensePanelTextboxItem = senseListCtrl("sTextState")
                ITState.Visible = True
            Else
                Dim ITState As New SensePanelTextboxItem("sTextState")
                ITState.LayoutSytle = 0
                ITState.LabelText = SelectedLanguageText(115) & ":"
                ITState.ShowSeparator = False
                ITState.Text = ""
                ' Newly created rows are added without setting Visible, so they keep the control's
                ' default visibility.
                senseListCtrl.AddItem(ITState)
            End If

            If senseListCtrl.ItemExists("sTextCity") = True Then
                Dim ITCity As SensePanelTextboxItem = senseListCtrl("sTextCity")
                ITCity.Visible = True
            Else
                Dim ITCity As New SensePanelTextboxItem("sTextCity")
                ITCity.LayoutSytle = 0
                ITCity.LabelText = SelectedLanguageText(116) & ":"
                ITCity.ShowSeparator = False
                ITCity.Text = ""
                senseListCtrl.AddItem(ITCity)
            End If

        Catch ex As Exception
            MsgBox("ErrCode: ADD03")
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub JuristicMethods(ByVal intOnOff As Integer)
        Try
            ' Any value other than 1 takes the removal branch.
            If intOnOff = 1 Then
                If senseListCtrl.ItemExists("JuristicMethodsDevider") = False Then
                    senseListCtrl.AddItem(New SensePanelDividerItem("JuristicMethodsDevider", SelectedLanguageText(117)))
                End If

                Dim ITHanafi As SensePanelRadioItem
                ' The fetched reference to an existing row is not used further; only a newly
                ' created row gets its settings and handler.
                If senseListCtrl.ItemExists("HanafiRadioItem") = True Then
                    ITHanafi = senseListCtrl("HanafiRadioItem")
                Else
                    ITHanafi = New SensePanelRadioItem("HanafiRadioItem")
                    ITHanafi.PrimaryText = String.Format(SelectedLanguageText(118), ITHanafi.Name)
                    ITHanafi.GroupName = "RadioGroupJuristicMethods"
                    ' Both radios share one group name, and a newly built pair starts with the
                    ' second item On and Hanafi Off.
                    ITHanafi.Status = ItemStatus.Off
                    ITHanafi.ShowSeparator = False
                    AddHandler ITHanafi.OnStatusChanged, AddressOf OnRadioStatusChanged
                    senseListCtrl.AddItem(ITHanafi)
                End If

                If senseListCtrl.ItemExists("IHMRadioItem") = False Then
                    Dim ITShafi As New SensePanelRadioItem("IHMRadioItem")
                    ITShafi.PrimaryText = String.Format(SelectedLanguageText(119), ITShafi.Name)
                    ITShafi.GroupName = "RadioGroupJuristicMethods"
                    ITShafi.Status = ItemStatus.On
                    ITShafi.ShowSeparator = False
                    ' Both radios report changes to the same OnRadioStatusChanged handler.
                    AddHandler ITShafi.OnStatusChanged, AddressOf OnRadioStatusChanged
                    senseListCtrl.AddItem(ITShafi)
                End If

            Else
                ' These removals are not preceded by an ItemExists check, whereas the method below
                ' checks before each removal.
                senseListCtrl.RemoveItem("JuristicMethodsDevider")
                senseListCtrl.RemoveItem("HanafiRadioItem")
                senseListCtrl.RemoveItem("IHMRadioItem")
            End If
        Catch ex As Exception
            MsgBox("ErrCode: ADD04")
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub PrayerTimesCalculationMethods(ByVal intOnOff As Integer)
        Try
            If intOnOff = 1 Then
                '## Add Divider
                If senseListCtrl.ItemExists("PTCMDevider") = False Then
                    senseListCtrl.AddItem(New SensePanelDividerItem("PTCMDevider", SelectedLanguageText(120)))
                End If

                '## Add combo
                Dim ITPTCMDComboItem As SensePanelComboItem
                ' An existing combo is kept as it is, with its current selection; only a new one
                ' gets entries and the default.
                If senseListCtrl.ItemExists("PTCMDComboItem") = True Then
                    ITPTCMDComboItem = senseListCtrl.Item("PTCMDComboItem")
                Else
                    ITPTCMDComboItem = New SensePanelComboItem("PTCMDComboItem")
                    AddHandler ITPTCMDComboItem.OnSelectedValueChanged, AddressOf OnPTCMDComboItemIndexChanged
                    ITPTCMDComboItem.ShowSeparator = False
                    ITPTCMDComboItem.LabelText = ""
                    ' Each entry pairs display text with a value string, and the values are not in
                    ' list order: the second entry carries "4" and the fifth carries "1". The
                    ' value, not the position, is what ends up in sPTCM.
                    ITPTCMDComboItem.Items.Add(New SensePanelComboItem.Item(SelectedLanguageText(121), "0"))
                    ITPTCMDComboItem.Items.Add(New SensePanelComboItem.Item(SelectedLanguageText(122), "4"))
                    ITPTCMDComboItem.Items.Add(New SensePanelComboItem.Item(SelectedLanguageText(123), "5"))
                    ITPTCMDComboItem.Items.Add(New SensePanelComboItem.Item(SelectedLanguageText(124), "3"))
                    ITPTCMDComboItem.Items.Add(New SensePanelComboItem.Item(SelectedLanguageText(125), "1"))
                    ITPTCMDComboItem.Items.Add(New SensePanelComboItem.Item(SelectedLanguageText(126), "2"))
                    ITPTCMDComboItem.Items.Add(New SensePanelComboItem.Item(SelectedLanguageText(127), "6"))
                    ' This text is built from texts 127, 62 and 128, and the change handler must
                    ' rebuild exactly the same string to recognise the entry.
                    ITPTCMDComboItem.Items.Add(New SensePanelComboItem.Item(SelectedLanguageText(127) & " " & SelectedLanguageText(62) & " " & SelectedLanguageText(128), "7"))

                    ' Set the default selection by using the SelectedText
                    ITPTCMDComboItem.SelectedText = SelectedLanguageText(121)

                    senseListCtrl.AddItem(ITPTCMDComboItem)
                End If

            Else
                '## Remove default
                If senseListCtrl.ItemExists("PTCMDevider") = True Then
                    senseListCtrl.RemoveItem("PTCMDevider")
                End If

                If senseListCtrl.ItemExists("PTCMDComboItem") = True Then
                    senseListCtrl.RemoveItem("PTCMDComboItem")
                End If

            End If
        Catch ex As Exception
            MsgBox("ErrCode: PTCM01")
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub OnPTCMDComboItemIndexChanged(ByVal Sender As Object, ByVal Index As Integer)
        Try
            Dim Item As SensePanelComboItem = Sender
            ' The choice is matched by display text rather than by value, so the cases follow
            ' whatever strings SelectedLanguageText holds.
            Select Case Item.SelectedText
                Case SelectedLanguageText(127)
                    ' Only the entries with values "6" and "7" reach FajrAndIshaAngles; the second
                    ' argument tells them apart.
                    FajrAndIshaAngles(1, False)
                Case SelectedLanguageText(127) & " " & SelectedLanguageText(62) & " " & SelectedLanguageText(128)
                    FajrAndIshaAngles(1, True)
                Case Else
                    ' Every other method hides both angle combos. If either row cannot be found,
                    ' the resulting exception goes to the outer Catch (PTCM02), which skips the
                    ' refreshes and the sPTCM update.
                    Dim angleCombo As SensePanelComboItem = senseListCtrl.Item("FAIA1ComboItem")
                    angleCombo.Visible = False
                    angleCombo = senseListCtrl.Item("FAIA2ComboItem")
                    angleCombo.Visible = False
            End Select

            ' These run for every selection, after the angle rows have been set.
            sEnableDhuhrInterval()
            sEnableMagribInterval()
            sEnableDaylight()


            ' The inner Try reports a failure to read the selected value as PTCM03 without passing
            ' it to the outer handler. For example, picking the second entry stores "4".
            Try
                sPTCM = Item.SelectedItem.Value.ToString
            Catch ex As Exception
                MsgBox("ErrCode: PTCM03")
                MsgBox(ex.Message)
            End Try

        Catch ex As Exception
            MsgBox("ErrCode: PTCM02")
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
