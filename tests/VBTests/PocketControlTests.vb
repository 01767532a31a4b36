Imports PocketControl

' Les contrôles sont posés sur une fenêtre affichée (xvfb-run).
Public Class PocketControlTests

    ''' <summary>
    ''' Shows the control on its own visible form and pumps messages, so layout and visibility are
    ''' settled before any assert. The caller disposes the form through Using.
    ''' </summary>
    Private Shared Function Afficher(ByVal c As Control) As Form
        Dim f As New Form()
        f.Controls.Add(c)
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ' un appui sur une image du contrôle
    Private Shared Sub Taper(ByVal c As Control)
        ' OnClick is protected, so it is called through reflection to raise Click as a tap would.
        ' DoEvents then runs whatever the handler posted.
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, New Object() {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub PictureComboBoxOpensAndPicksAnImage()
        Dim cb As New CTRLPictureComboBox()
        Using f As Form = Afficher(cb)
            ' Find searches child controls recursively. Indexing (0) throws if the arrow control
            ' is not there.
            Dim arrow As Control = cb.Controls.Find("Pic_Fleche", True)(0)
            Assert.True(cb.Add(New Bitmap(8, 8), "A"))
            ' With one image the arrow stays hidden. It becomes visible once a second image is
            ' added.
            Assert.False(arrow.Visible)
            Assert.True(cb.Add(New Bitmap(8, 8), "B"))
            Assert.True(arrow.Visible)
            ' A Nothing image is refused with False, and the count stays at two.
            Assert.False(cb.Add(CType(Nothing, Image), "C"))
            Taper(arrow)
            ' Tapping the arrow opens the list, and the control grows to its gW by gH size.
            Assert.Equal(New Size(cb.gW, cb.gH), cb.Size)
            ' The lowercase "b" still selects the item added as "B" at index 1, and SelectedValue
            ' then returns the stored "B".
            cb.SelectedValue = "b"
            Application.DoEvents()
            Assert.Equal(1, cb.SelectedIndex)
            Assert.Equal("B", cb.SelectedValue)
            Assert.NotNull(cb.PIC_Selected.Image)
            ' Once an image is picked, the control is back to its closed 38 by 38 size.
            Assert.Equal(New Size(38, 38), cb.Size)
            cb.Clear()
            Assert.Equal(0, cb.GetNBElement())
            ' After Clear there are no elements and no selection, shown by index -1.
            Assert.Equal(-1, cb.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub MsgBoxHidesAndRaisesTheButtonEvent()
        Dim m As New CtrlMsgBox("Code ?", "RFID")
        Using f As Form = Afficher(m)
            Dim ok As Integer = 0, cancel As Integer = 0
            AddHandler m.OK_Click, Sub() ok += 1
            AddHandler m.CANCEL_Click, Sub() cancel += 1
            m.valeur = "C1"
            ' PerformClick on OK raises OK_Click once and hides the box, while valeur keeps the
            ' value set before.
            CType(m.Controls.Find("PCB_OK", True)(0), Button).PerformClick()
            Assert.Equal(1, ok)
            Assert.False(m.Visible)
            Assert.Equal("C1", m.valeur)
            ' The box is made visible again so that the Cancel button is shown before it is
            ' clicked.
            m.Visible = True
            CType(m.Controls.Find("PCB_Cancel", True)(0), Button).PerformClick()
            Assert.Equal(1, cancel)
            ' Cancel raises only CANCEL_Click, so the OK count stays at 1.
            Assert.Equal(1, ok)
            Assert.False(m.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub CheckBoxListAddsTogglesAndScrolls()
        Dim l As New CtrlCheckBoxList()
        Using f As Form = Afficher(l)
            Dim changes As Integer = 0
            AddHandler l.CheckStateChanged, Sub(s, e)
                                                ' The event is raised with the list itself as
                                                ' sender, not the inner CheckBox.
                                                Assert.Same(l, s)
                                                changes += 1
                                            End Sub
            Assert.Equal(0, l.Add("op0", "V0"))
            ' Add returns the new item's index. The True argument makes op1 start checked, which
            ' the two taps below turn around: op0 ends up checked and op1 unchecked.
            Assert.Equal(1, l.Add("op1", "V1", True))
            ' Two rows fit without scrolling, so the scrollbar stays hidden.
            Assert.False(l.VSB.Visible)
            Taper(l.PNL.Controls(0))
            Taper(l.PNL.Controls(1))
            Assert.Equal(2, changes)
            Assert.True(CType(l.PNL.Controls(0), CheckBox).Checked)
            Assert.False(CType(l.PNL.Controls(1), CheckBox).Checked)
            l.checkUncheckItem(0)
            ' Index 5 does not exist; the call is expected to do nothing rather than throw.
            l.checkUncheckItem(5)
            Assert.False(CType(l.PNL.Controls(0), CheckBox).Checked)
            ' The value given to Add is kept in the CheckBox's Tag.
            Assert.Equal("V1", l.PNL.Controls(1).Tag)
            For i As Integer = 2 To 9
                l.Add("op" & i)
            Next
            Assert.True(l.VSB.Visible)
            ' With ten rows on a 24 px pitch, Maximum is 24 × 11 = 264, and row 2 sits at 2 × 24 =
            ' 48.
            Assert.Equal(24 * 11, l.VSB.Maximum)
            Assert.Equal(48, l.PNL.Controls(2).Top)
            ' An index past the end is refused with False.
            Assert.False(l.Delete(20))
            Assert.True(l.Delete(0))
            Assert.Equal(9, l.PNL.Controls.Count)
            ' After row 0 is removed, the remaining rows are moved up, so the new row 2 (formerly
            ' row 3) is again at 48.
            Assert.Equal(48, l.PNL.Controls(2).Top)
            l.Width += 10
            l.Add("op10")
            ' After the list is widened by 10 px and one row is added, rows 8 and 9 are expected
            ' at 168 and 189, a 21 px step instead of 24.
            Assert.Equal(21 * 8, l.PNL.Controls(8).Top)
            Assert.Equal(21 * 9, l.PNL.Controls(9).Top)
        End Using
    End Sub

    ' un code lu (numéro puis suffixe) coche la ligne sans ouvrir de fenêtre
    <Fact>
    Public Sub CheckBoxListTogglesTheScannedItemWithoutADialog()
        Dim l As New CtrlCheckBoxList()
        Using f As Form = Afficher(l)
            For i As Integer = 0 To 3
                l.Add("op" & i)
            Next
            Dim fenetres As Integer = 0
            ' This is a WinForms Timer, which ticks only while a message loop runs, as inside a
            ' modal dialog. Each tick closes and counts any form other than f, so a dialog cannot
            ' block the test and is still detected.
            Dim t As New Timer() With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   ' The loop walks backwards because closing a form removes it
                                   ' from OpenForms.
                                   For i As Integer = Application.OpenForms.Count - 1 To 0 Step -1
                                       If Application.OpenForms(i) IsNot f Then fenetres += 1 : Application.OpenForms(i).Close()
                                   Next
                               End Sub
            t.Start()
            ' The key presses go, through the protected OnKeyPress, to row 0: the number 3, then
            ' the "@€@" suffix. They must toggle row 3, not row 0.
            For Each k As Char In "3@€@"
                GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l.PNL.Controls(0), New Object() {New KeyPressEventArgs(k)})
            Next
            t.Dispose()
            Assert.Equal(0, fenetres)
            Assert.True(CType(l.PNL.Controls(3), CheckBox).Checked)
        End Using
    End Sub

    <Fact>
    Public Sub CaractShowsTheControlOfItsTypeAndChecksIt()
        Dim c As New CTRLcaract()
        Using f As Form = Afficher(c)
            Dim msg As String = ""
            ' Type "L" shows the combo box. The required flag adds " *" to the label, and ToString
            ' joins the last argument with the value: "3=moyen".
            c.Initialise("Etat", "L", "bon:moyen:usé", True, "moyen", 3)
            Assert.True(c.CBX.Visible)
            Assert.Equal("Etat *", c.Nom.Text)
            Assert.Equal("3=moyen", c.ToString())
            c.SetValue("usé")
            Assert.Equal("usé", c.getValue())
            c.Initialise("Nb", "E", "0:10", False, "5", 1)
            Assert.True(c.NUD.Visible)
            Assert.Equal("5", c.getValue())
            c.SetValue("x")
            ' Type "E" uses a numeric box with range 0:10. The invalid "x" falls back to the lower
            ' bound, 0. With range 5:10 below, it falls back to 5.
            Assert.Equal("0", c.getValue())
            c.Initialise("Nb", "E", "5:10", False, "", 1)
            c.SetValue("x")
            Assert.Equal("5", c.getValue())
            c.Initialise("Niveau", "N", "0:100", False, "40", 2)
            ' For type "N", the TKBValeur label shows the track bar value and follows each
            ' SetValue.
            Assert.Equal("40", c.TKBValeur.Text)
            c.SetValue("70")
            Assert.Equal("70", c.getValue())
            Assert.Equal("70", c.TKBValeur.Text)
            c.Initialise("Date", "D", "", False, "", 4)
            c.SetValue("05/12/24")
            Assert.Equal("05/12/24", c.getValue())
            ' The input "12/05/24" read as MM/DD/YY is month 12, day 05. It comes back as
            ' "05/12/24", the day-first form that plain SetValue keeps.
            c.SetValue("12/05/24", "MM/DD/YY")
            Assert.Equal("05/12/24", c.getValue())
            c.Initialise("Poids", "I", "", True, "", 5)
            ' An empty required "I" field fails with this message. "3.5" is then rejected and "3"
            ' accepted.
            Assert.False(c.isOK(msg))
            Assert.Equal("le champs Poids est obligatoire", msg)
            c.SetValue("3.5")
            Assert.False(c.isOK(msg))
            c.SetValue("3")
            Assert.True(c.isOK(msg))
        End Using
    End Sub

End Class
