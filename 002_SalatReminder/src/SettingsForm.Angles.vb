' Shows, builds or hides the two drop-down rows that set the fajr and isha values in the settings
' list, through one method on the partial SettingsForm class. A request to show creates each row
' on first use and then finds it again by its fixed key, so repeat calls reuse the same row
' objects and do not add duplicates. The second row's choices are rebuilt on every show, either as
' the same 10° to 24.5° angle list as the first row or as a list of minute offsets from 30 to 120.
' Any other request hides both rows, which expects an earlier show call to have created them.
' Picking a value is handled by two selection handlers that are attached once, when each row is
' created.
#Region " Imports "

Imports StedySoft.SenseSDK
Imports StedySoft.SenseSDK.DrawingCE
Imports Microsoft.WindowsCE.Forms

#End Region

Partial Public Class SettingsForm
    Inherits System.Windows.Forms.Form
    Implements StedySoft.SenseSDK.DrawingCE.IPaintControl

#Region " Methods "

    ''' <summary>
    ''' Passing intOnOff = 1 shows the rows and any other value hides them. booIshaTime only matters
    ''' when showing, and it decides which list the second row gets. For example,
    ''' FajrAndIshaAngles(1, True) gives an angle list on the first row and 30 to 120 minute offsets
    ''' on the second, while FajrAndIshaAngles(0) hides both and leaves their contents alone.
    ''' </summary>
    Private Sub FajrAndIshaAngles(ByVal intOnOff As Integer, Optional ByVal booIshaTime As Boolean = False)
        ' Any exception from a lookup, cast or list change ends the method at this point and shows
        ' the two message boxes below, so a failure partway through can leave the first row
        ' updated and the second one not.
        Try
            ' Only exactly 1 counts as on, so 2 or -1 hide the rows just like 0 does.
            If intOnOff = 1 Then
                Dim objComboItem As SensePanelComboItem
                ' The row key "FAIA1ComboItem" is how later calls find the same row again, so it
                ' must match the key used when the row is created below.
                If senseListCtrl.ItemExists("FAIA1ComboItem") = True Then
                    objComboItem = CType(senseListCtrl("FAIA1ComboItem"), SensePanelComboItem)
                    objComboItem.Visible = True
                    ' An existing first row keeps its list of angles, but its selection goes back
                    ' to the no-selection text (entry value "0"). Showing the rows again therefore
                    ' drops any angle that was picked before they were hidden.
                    objComboItem.SelectedText = SelectedLanguageText(129)
                Else
                    ' This runs on the first show only, so the handler, label and angle list below
                    ' are set up once for the lifetime of the row.
                    objComboItem = New SensePanelComboItem("FAIA1ComboItem")
                    ' The handler is attached only here, when the row is created. Attaching it on
                    ' the reuse path as well would add it again on each show, and one user change
                    ' would then run the handler more than once.
                    AddHandler objComboItem.OnSelectedValueChanged, AddressOf FajrComboItemOnSelectedValueChanged
                    objComboItem.ShowSeparator = False
                    objComboItem.LabelText = SelectedLanguageText(3) & ":" ' fajr
                    ' The first entry has the value "0" and stands for no angle chosen. Its
                    ' display text comes from the language table, so it follows the current
                    ' language.
                    objComboItem.Items.Add(New SensePanelComboItem.Item(SelectedLanguageText(129), "0")) 'NoSelection
                    ' Each angle entry shows the number followed by Chr(176), the degree sign,
                    ' while its value is the bare number as a string, here "10". The list goes
                    ' from 10 to 24.5 in steps of 0.5, which makes 30 angle entries plus the "0"
                    ' entry, 31 in all.
                    objComboItem.Items.Add(New SensePanelComboItem.Item("10" & Chr(176), "10"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("10.5" & Chr(176), "10.5"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("11" & Chr(176), "11"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("11.5" & Chr(176), "11.5"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("12" & Chr(176), "12"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("12.5" & Chr(176), "12.5"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("13" & Chr(176), "13"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("13.5" & Chr(176), "13.5"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("14" & Chr(176), "14"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("14.5" & Chr(176), "14.5"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("15" & Chr(176), "15"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("15.5" & Chr(176), "15.5"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("16" & Chr(176), "16"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("16.5" & Chr(176), "16.5"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("17" & Chr(176), "17"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("17.5" & Chr(176), "17.5"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("18" & Chr(176), "18"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("18.5" & Chr(176), "18.5"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("19" & Chr(176), "19"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("19.5" & Chr(176), "19.5"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("20" & Chr(176), "20"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("20.5" & Chr(176), "20.5"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("21" & Chr(176), "21"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("21.5" & Chr(176), "21.5"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("22" & Chr(176), "22"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("22.5" & Chr(176), "22.5"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("23" & Chr(176), "23"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("23.5" & Chr(176), "23.5"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("24" & Chr(176), "24"))
                    objComboItem.Items.Add(New SensePanelComboItem.Item("24.5" & Chr(176), "24.5"))

                    ' The selection is set to the same text as the "0" entry so that a new row
                    ' starts with nothing chosen.
                    objComboItem.SelectedText = SelectedLanguageText(129)
                    ' The first row is added before the second row is created further down, so on
                    ' the first show the fajr row goes into the list ahead of the isha row.
                    senseListCtrl.AddItem(objComboItem)
                End If

                ' The second row uses its own key, "FAIA2ComboItem", and is looked up separately.
                ' Because of this, one row can exist without the other, and each branch has to
                ' handle its own row.
                If senseListCtrl.ItemExists("FAIA2ComboItem") = True Then
                    objComboItem = CType(senseListCtrl("FAIA2ComboItem"), SensePanelComboItem)
                    ' The choices are cleared before being rebuilt because booIshaTime can differ
                    ' from the last call. Without the clear, the angle list and the minute list
                    ' would be appended one after the other. The label and the handler from
                    ' creation stay as they are.
                    objComboItem.Items.Clear()
                    objComboItem.Visible = True
                    ' booIshaTime = False gives the second row the same 31-entry angle list and
                    ' no-selection entry that the first row uses.
                    If booIshaTime = False Then
                        objComboItem.Items.Add(New SensePanelComboItem.Item(SelectedLanguageText(129), "0"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("10" & Chr(176), "10"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("10.5" & Chr(176), "10.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("11" & Chr(176), "11"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("11.5" & Chr(176), "11.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("12" & Chr(176), "12"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("12.5" & Chr(176), "12.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("13" & Chr(176), "13"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("13.5" & Chr(176), "13.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("14" & Chr(176), "14"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("14.5" & Chr(176), "14.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("15" & Chr(176), "15"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("15.5" & Chr(176), "15.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("16" & Chr(176), "16"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("16.5" & Chr(176), "16.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("17" & Chr(176), "17"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("17.5" & Chr(176), "17.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("18" & Chr(176), "18"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("18.5" & Chr(176), "18.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("19" & Chr(176), "19"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("19.5" & Chr(176), "19.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("20" & Chr(176), "20"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("20.5" & Chr(176), "20.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("21" & Chr(176), "21"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("21.5" & Chr(176), "21.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("22" & Chr(176), "22"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("22.5" & Chr(176), "22.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("23" & Chr(176), "23"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("23.5" & Chr(176), "23.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("24" & Chr(176), "24"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("24.5" & Chr(176), "24.5"))
                        ' The selection is reset to the no-selection text after the rebuild, so a
                        ' value picked before the list changed is not carried over.
                        objComboItem.SelectedText = SelectedLanguageText(129)
                    Else
                        ' In minute mode the "0" entry uses a different language text (130) from
                        ' the angle lists (129), and the selection is reset to that same text a
                        ' little further down.
                        objComboItem.Items.Add(New SensePanelComboItem.Item(SelectedLanguageText(130), "0"))
                        ' Each minute entry shows the number, a space and language text 131, and
                        ' its value is the bare number, here "30". The list goes from 30 to 120 in
                        ' steps of 5, which makes 19 entries plus the "0" entry, 20 in all.
                        objComboItem.Items.Add(New SensePanelComboItem.Item("30 " & SelectedLanguageText(131), "30"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("35 " & SelectedLanguageText(131), "35"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("40 " & SelectedLanguageText(131), "40"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("45 " & SelectedLanguageText(131), "45"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("50 " & SelectedLanguageText(131), "50"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("55 " & SelectedLanguageText(131), "55"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("60 " & SelectedLanguageText(131), "60"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("65 " & SelectedLanguageText(131), "65"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("70 " & SelectedLanguageText(131), "70"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("75 " & SelectedLanguageText(131), "75"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("80 " & SelectedLanguageText(131), "80"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("85 " & SelectedLanguageText(131), "85"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("90 " & SelectedLanguageText(131), "90"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("95 " & SelectedLanguageText(131), "95"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("100 " & SelectedLanguageText(131), "100"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("105 " & SelectedLanguageText(131), "105"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("110 " & SelectedLanguageText(131), "110"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("115 " & SelectedLanguageText(131), "115"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("120 " & SelectedLanguageText(131), "120"))
                        ' This must be the same text as the first entry in minute mode (130, not
                        ' 129), so that the reset selection points at the entry whose value is
                        ' "0".
                        objComboItem.SelectedText = SelectedLanguageText(130)
                    End If
                Else
                    ' This is the first creation of the second row. It gets its choices the same
                    ' way as the reuse path above, except that no clear is needed because the row
                    ' is new.
                    objComboItem = New SensePanelComboItem("FAIA2ComboItem")
                    ' The second row is wired to its own handler, separate from the first row's,
                    ' and only once, just like the first row.
                    AddHandler objComboItem.OnSelectedValueChanged, AddressOf IshaComboItemOnSelectedValueChanged
                    objComboItem.ShowSeparator = False
                    ' The label is set only when the row is created, so a later language change
                    ' does not reach this label through this method. The choice texts, by
                    ' contrast, are rebuilt on every show.
                    objComboItem.LabelText = SelectedLanguageText(8) & ":" ' isha
                    ' The same choice between angle list and minute list as on the reuse path,
                    ' repeated here because a new row has no existing items to clear.
                    If booIshaTime = False Then
                        objComboItem.Items.Add(New SensePanelComboItem.Item(SelectedLanguageText(129), "0"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("10" & Chr(176), "10"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("10.5" & Chr(176), "10.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("11" & Chr(176), "11"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("11.5" & Chr(176), "11.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("12" & Chr(176), "12"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("12.5" & Chr(176), "12.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("13" & Chr(176), "13"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("13.5" & Chr(176), "13.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("14" & Chr(176), "14"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("14.5" & Chr(176), "14.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("15" & Chr(176), "15"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("15.5" & Chr(176), "15.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("16" & Chr(176), "16"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("16.5" & Chr(176), "16.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("17" & Chr(176), "17"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("17.5" & Chr(176), "17.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("18" & Chr(176), "18"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("18.5" & Chr(176), "18.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("19" & Chr(176), "19"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("19.5" & Chr(176), "19.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("20" & Chr(176), "20"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("20.5" & Chr(176), "20.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("21" & Chr(176), "21"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("21.5" & Chr(176), "21.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("22" & Chr(176), "22"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("22.5" & Chr(176), "22.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("23" & Chr(176), "23"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("23.5" & Chr(176), "23.5"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("24" & Chr(176), "24"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("24.5" & Chr(176), "24.5"))
                        objComboItem.SelectedText = SelectedLanguageText(129)
                    Else
                        ' This minute list must stay identical to the one built on the reuse path,
                        ' or the second row would offer different choices on its first show than
                        ' on later ones.
                        objComboItem.Items.Add(New SensePanelComboItem.Item(SelectedLanguageText(130), "0"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("30 " & SelectedLanguageText(131), "30"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("35 " & SelectedLanguageText(131), "35"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("40 " & SelectedLanguageText(131), "40"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("45 " & SelectedLanguageText(131), "45"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("50 " & SelectedLanguageText(131), "50"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("55 " & SelectedLanguageText(131), "55"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("60 " & SelectedLanguageText(131), "60"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("65 " & SelectedLanguageText(131), "65"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("70 " & SelectedLanguageText(131), "70"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("75 " & SelectedLanguageText(131), "75"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("80 " & SelectedLanguageText(131), "80"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("85 " & SelectedLanguageText(131), "85"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("90 " & SelectedLanguageText(131), "90"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("95 " & SelectedLanguageText(131), "95"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("100 " & SelectedLanguageText(131), "100"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("105 " & SelectedLanguageText(131), "105"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("110 " & SelectedLanguageText(131), "110"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("115 " & SelectedLanguageText(131), "115"))
                        objComboItem.Items.Add(New SensePanelComboItem.Item("120 " & SelectedLanguageText(131), "120"))
                        objComboItem.SelectedText = SelectedLanguageText(130)
                    End If
                    ' The row is added only after its choices and selection are set, so it enters
                    ' the list fully built.
                    senseListCtrl.AddItem(objComboItem)
                End If
            Else
                ' Hiding does not check that the rows exist, so it relies on an earlier call with
                ' intOnOff = 1 having created both. Otherwise the lookup or cast fails and the
                ' Catch below reports it.
                Dim objCombo As SensePanelComboItem

                ' Rows are only hidden, never removed. They keep their handlers and the reuse path
                ' can show them again without rebuilding the first row.
                objCombo = CType(senseListCtrl("FAIA1ComboItem"), SensePanelComboItem)
                objCombo.Visible = False

                ' The first row is hidden before the second is looked up, so if only the second
                ' row is missing, the first one still ends up hidden before the error is reported.
                objCombo = CType(senseListCtrl("FAIA2ComboItem"), SensePanelComboItem)
                objCombo.Visible = False

            End If
        Catch ex As Exception
            ' Errors are reported as two separate boxes: first the fixed code "FAIA01", which
            ' identifies this method, then the exception text.
            MsgBox("ErrCode: FAIA01")
            MsgBox(ex.Message)
        End Try
    End Sub

#End Region

End Class
