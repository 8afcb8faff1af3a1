' Stores and restores, per file type, which import actions and options are chosen on the form, and
' computes EAN-13 check digits. Each check-box toggle calls Dzialania_Zapisz, which adds or
' removes the control's name in a caret-separated list saved under "Ustawienia działań_" plus the
' file-type index, in the company picked in TSCB_Wielofirmowosc. Combo box and tree view
' selections go through Dzialania_Opcje_Zapisz, which keeps name#value pairs under the same key
' with "_Opcje" appended. Changing the file type saves the chosen index, clears the controls in
' Panel1, reapplies the stored settings and clears the goods table. The shared _load flag is
' raised around every programmatic selection change so that the selection handlers return early
' instead of writing back while settings are being restored.
Partial Public Class Form31 : Inherits JK_Bibliotekax_4.Form_Pusta


    ''' <summary>
    ''' Weights the first 12 characters by position, counted from 1 at the left: odd positions count
    ''' once and even positions three times. The check digit is whatever brings the sum up to the
    ''' next multiple of 10. Any character that is not a digit makes CInt throw. Characters after
    ''' the twelfth are not summed but stay in the returned text.
    ''' </summary>
    Private Function JK_Generuj_EAN(ByVal _12_cyfr_EAN As String) As String
        '%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
        '%
        '% Funkcja wylicza 13 cyfr kodu EAN
        '%
        '% Parametry:
        '%   _12_cyfr_EAN : 12 pierwszych cyfr kodu EAN
        '% Zwracane wartości :
        '%   Kod EAN z cyfrą kontrolną
        '%
        '%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%

        Dim nn As Integer
        Dim t As Integer
        'Zmienne lokalne
        Dim suma As Integer = 0
        ' Example: for 590123412345 the odd positions give 5+0+2+4+2+4 = 17 and the even positions
        ' give (9+1+3+1+3+5)*3 = 66. The sum is 83, 83 Mod 10 = 3, so the check digit is 7 and the
        ' result is 5901234123457.
        For i As Integer = 12 To 1 Step -1
            t = CInt(Mid(_12_cyfr_EAN, i, 1))
            If (i And 1) = 1 Then
                suma = suma + t
            Else
                suma = suma + (t * 3)
            End If
        Next
        'Wylicza cyfrę kontrolną
        nn = suma Mod 10
        ' A remainder of 0 must give 0, not 10, so that the check digit stays a single character.
        Return _12_cyfr_EAN + If(nn = 0, 0, (10 - nn)).ToString
    End Function

#Region "Form Load"

    ''' <summary>
    ''' Saves the unit selection unless settings are being restored. With PrzeliczCene checked it
    ''' takes the text between the first "(" and the next ")", so "Sztuka (szt)" yields "szt".
    ''' </summary>
    Private Sub ComboBox_JM_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox_JM.SelectedIndexChanged
        Dim wyb As String
        If _load Then Exit Sub
        Call Dzialania_Opcje_Zapisz(ComboBox_JM)
        If PrzeliczCene.Checked Then
            wyb = Mid(ComboBox_JM.Text, InStr(ComboBox_JM.Text, "(") + 1)
            wyb = Mid(wyb, 1, InStr(wyb, ")") - 1)
        End If
    End Sub

    Private Sub ComboBox_KNT_TextChanged(sender As Object, e As EventArgs) Handles ComboBox_KNT_Dostawca.TextChanged
    End Sub
    Private Sub ComboBox_KNT_DropDown(sender As Object, e As EventArgs) Handles ComboBox_KNT_Dostawca.DropDown
    End Sub
    Private Sub ComboBox_KNT_KeyDown(sender As Object, e As KeyEventArgs) Handles ComboBox_KNT_Dostawca.KeyDown
    End Sub
    Private Sub ComboBox_KNT_KeyUp(sender As Object, e As KeyEventArgs) Handles ComboBox_KNT_Dostawca.KeyUp
    End Sub
    Private Sub ComboBox_KNT_LostFocus(sender As Object, e As EventArgs) Handles ComboBox_KNT_Dostawca.LostFocus
    End Sub
    ''' <summary>
    ''' The _load guard stops the restore in ComboBox_TypPliku_SelectedIndexChanged from saving the
    ''' values it is itself setting.
    ''' </summary>
    Private Sub ComboBox_KNT_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox_KNT_Dostawca.SelectedIndexChanged
        If _load Then Exit Sub
        Call Dzialania_Opcje_Zapisz(ComboBox_KNT_Dostawca)
    End Sub

    ''' <summary>
    ''' This handler and the other Checked_Event handlers below pass the check box itself to
    ''' Dzialania_Zapisz, so the stored token is always the control's Name.
    ''' </summary>
    Private Sub Kopiuj_Kod_KDostawcy_Checked_Event(e As EventArgs) Handles Kopiuj_Kod_KDostawcy.Checked_Event
        Call Dzialania_Zapisz(Kopiuj_Kod_KDostawcy)
    End Sub

    Private Sub Kopiuj_Kod_NrKatalogowy_Checked_Event(e As EventArgs) Handles Kopiuj_Kod_NrKatalogowy.Checked_Event
        Call Dzialania_Zapisz(Kopiuj_Kod_NrKatalogowy)
    End Sub

    Private Sub Generuj_EAN_Checked_Event(e As System.EventArgs) Handles Generuj_EAN.Checked_Event
        Call Dzialania_Zapisz(Generuj_EAN)
    End Sub


    Private Sub Kopiuj_EAN_Kod_Checked_Event(e As System.EventArgs) Handles Kopiuj_EAN_Kod.Checked_Event
        Call Dzialania_Zapisz(Kopiuj_EAN_Kod)
    End Sub

    Private Sub Kopiuj_EAN_KDostawcy_Checked_Event(e As System.EventArgs) Handles Kopiuj_EAN_KDostawcy.Checked_Event
        Call Dzialania_Zapisz(Kopiuj_EAN_KDostawcy)
    End Sub

    Private Sub Kopiuj_EAN_NrKatalogowy_Checked_Event(e As System.EventArgs) Handles Kopiuj_EAN_NrKatalogowy.Checked_Event
        Call Dzialania_Zapisz(Kopiuj_EAN_NrKatalogowy)
    End Sub

    Private Sub FormatCalkowity_Checked_Event(e As System.EventArgs) Handles FormatCalkowity.Checked_Event
        Call Dzialania_Zapisz(FormatCalkowity)
    End Sub

    Private Sub UstawMPP_Checked_Event(e As System.EventArgs) Handles UstawMPP.Checked_Event
        Call Dzialania_Zapisz(UstawMPP)
    End Sub

    Private Sub PrzeliczCene_Checked_Event(e As System.EventArgs) Handles PrzeliczCene.Checked_Event
        Call Dzialania_Zapisz(PrzeliczCene)
    End Sub
    Private Sub Ustaw_GrTow_Checked_Event(e As System.EventArgs) Handles Ustaw_GrTow.Checked_Event
        Call Dzialania_Zapisz(Ustaw_GrTow)
    End Sub

    ''' <summary>
    ''' Reads the single stored value for the current file type, default "", then edits it as a
    ''' caret-separated list of names of checked controls and writes it back under the same key.
    ''' </summary>
    Private Sub Dzialania_Zapisz(ByVal _Control As JK_Bibliotekax_4.JK_CheckBox)
        Dim tmp As String
        tmp = JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci(TSCB_Wielofirmowosc.SelectedItem.value, JK_Bibliotekax_4.JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Element_systemowy, "Ustawienia działań_" & ComboBox_TypPliku.SelectedIndex, JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum.Pojedynczy, "My.Application.Info.AssemblyName", "My.User.Name", "My.Computer.Name", "Podstawowy", "")(0)(1)
        ' Appends only when the name is absent, so checking a box twice does not create a
        ' duplicate token.
        If _Control.Checked And InStr(tmp, _Control.Name) = 0 Then
            tmp = tmp & "^" & _Control.Name
        ElseIf _Control.Checked = False And InStr(tmp, _Control.Name) > 0 Then
            ' Removing a name from the middle leaves a double caret, which is collapsed. Example:
            ' "A^B^C" without B becomes "A^^C" and then "A^C". Spaces are removed as well.
            tmp = tmp.Replace(_Control.Name, "").Replace(" ", "").Replace("^^", "^")
        End If
        tmp = tmp.Trim
        ' Appending to an empty list gives "^Name", and removing the first name leaves a leading
        ' caret. Both cases are trimmed here.
        If Mid(tmp, 1, 1) = "^" Then tmp = Mid(tmp, 2)

        JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Zapisz_Wartosc("Ustawienia działań_" & ComboBox_TypPliku.SelectedIndex, tmp, TSCB_Wielofirmowosc.SelectedItem.value, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, JK_Bibliotekax_4.JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Element_systemowy, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Keeps a caret-separated list of Name#Value pairs for combo boxes (the SelectedIndex) and
    ''' tree views (the selected node's Name). It updates the pair for _Control or appends a new
    ''' one, then rebuilds the text and saves it. Example: "ComboBox_JM#2" plus index 4 chosen in
    ''' ComboBox_KNT_Dostawca becomes "ComboBox_JM#2^ComboBox_KNT_Dostawca#4".
    ''' </summary>
    Private Sub Dzialania_Opcje_Zapisz(ByVal _Control As System.Windows.Forms.Control)
        Dim tmp As String
        Dim WZ_TMP_CLASS As ArrayList
        Dim Tmp_ID As String()
        Dim w0 As Boolean
        Dim i As Integer

        tmp = JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci(TSCB_Wielofirmowosc.SelectedItem.value, JK_Bibliotekax_4.JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Element_systemowy, "Ustawienia działań_" & ComboBox_TypPliku.SelectedIndex & "_" & "Opcje", JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum.Pojedynczy, "My.Application.Info.AssemblyName", "My.User.Name", "My.Computer.Name", "Podstawowy", "")(0)(1)
        WZ_TMP_CLASS = New ArrayList
        WZ_TMP_CLASS.AddRange(tmp.Split("^"))
        Tmp_ID = {}
        w0 = False
        For i = 0 To WZ_TMP_CLASS.Count - 1
            ' An empty stored value splits into one blank entry. It is dropped here so it is not
            ' written back as an empty pair.
            If WZ_TMP_CLASS(i).ToString.Trim = "" Then
                WZ_TMP_CLASS.RemoveAt(i)
            Else
                Tmp_ID = WZ_TMP_CLASS(i).ToString().Split("#")
                If Tmp_ID(0) = _Control.Name Then
                    If TypeOf _Control Is ComboBox Then
                        Tmp_ID(1) = CType(_Control, ComboBox).SelectedIndex
                        w0 = True
                    ElseIf TypeOf _Control Is TreeView Then
                        ' Storing the node Name rather than its text is what lets the restore find
                        ' the node again with Nodes.Find.
                        Tmp_ID(1) = CType(_Control, TreeView).SelectedNode.Name
                        w0 = True
                    Else
                        Call JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                    End If
                End If
                ' Every kept entry is replaced by its split array, so the rebuild loop can read
                ' (0) and (1) on each element, whether it was updated or not.
                WZ_TMP_CLASS(i) = Tmp_ID
            End If
        Next
        ' w0 stays False when no stored pair had this control's name, so a new pair is appended.
        If w0 = False Then
            If TypeOf _Control Is ComboBox Then
                Tmp_ID = {_Control.Name, CType(_Control, ComboBox).SelectedIndex}
            ElseIf TypeOf _Control Is TreeView Then
                Tmp_ID = {_Control.Name, CType(_Control, TreeView).SelectedNode.Name}
            Else
                Call JK_Bibliotekax_4.Module_JK_Funkcje.oo()
            End If
            WZ_TMP_CLASS.Add(Tmp_ID)
        End If
        tmp = ""
        For i = 0 To WZ_TMP_CLASS.Count - 1
            ' Each pair is written with a leading caret, and the first caret is removed two lines
            ' below.
            tmp = tmp & "^" & WZ_TMP_CLASS(i)(0) & "#" & WZ_TMP_CLASS(i)(1)
        Next
        tmp = tmp.Trim
        If Mid(tmp, 1, 1) = "^" Then tmp = Mid(tmp, 2)

        JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Zapisz_Wartosc("Ustawienia działań_" & ComboBox_TypPliku.SelectedIndex & "_" & "Opcje", tmp, TSCB_Wielofirmowosc.SelectedItem.value, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, JK_Bibliotekax_4.JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Element_systemowy, Nothing, Nothing)

    End Sub

    Private Sub UstawDostawce_Checked_Event(e As System.EventArgs) Handles UstawDostawce.Checked_Event
        Call Dzialania_Zapisz(UstawDostawce)
    End Sub

    Private Sub UstawGTU_Checked_Event(e As System.EventArgs) Handles UstawGTU.Checked_Event
        Call Dzialania_Zapisz(UstawGTU)
    End Sub

    Private Sub UstawJM_Checked_Event(e As System.EventArgs) Handles UstawJM.Checked_Event
        Call Dzialania_Zapisz(UstawJM)
    End Sub

    Private Sub UstawVAT_Checked_Event(e As System.EventArgs) Handles UstawVAT.Checked_Event
        Call Dzialania_Zapisz(UstawVAT)
    End Sub

#End Region

    ''' <summary>
    ''' Saves the chosen group and marks the node OrangeRed. HideSelection = True hides the standard
    ''' highlight when the tree loses focus, which leaves the back colour as the visible marker.
    ''' </summary>
    Private Sub TreeView_Grupy_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeView_Grupy.AfterSelect
        If _load Then Exit Sub
        Call Dzialania_Opcje_Zapisz(TreeView_Grupy)

        If TypeOf TreeView_Grupy.SelectedNode Is TreeNode Then
            TreeView_Grupy.HideSelection = True
            TreeView_Grupy.SelectedNode.BackColor = Color.OrangeRed
        End If

    End Sub

    ''' <summary>
    ''' Resets the previously selected node to white before the new one is marked, so at most one
    ''' node stays coloured.
    ''' </summary>
    Private Sub TreeView_Grupy_BeforeSelect(sender As Object, e As TreeViewCancelEventArgs) Handles TreeView_Grupy.BeforeSelect
        If Not IsNothing(TreeView_Grupy.SelectedNode) Then TreeView_Grupy.SelectedNode.BackColor = Color.White
    End Sub
    ''' <summary>
    ''' Clears earlier statuses and the previous goods before reading the file. The grid refresh
    ''' reads ___Towary_Class.Towary, so it depends on Wczytaj_PLIK having filled ___Towary_Class.
    ''' </summary>
    Private Sub Button_Wczytaj_Click(sender As System.Object, e As System.EventArgs) Handles Button_Wczytaj.Click

        Call JK_Bibliotekax_4.Module_Form_Status.Form_Status_Kasuj_Poprzedne_Statusy()
        ___Towary_Class = Nothing
        Call Wczytaj_PLIK()
        Call JK_Bibliotekax_4.JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
        If Not IsNothing(JKDGV_Towary) Then JKDGV_Towary.Odswiez_DGV(___Towary_Class.Towary, False)
    End Sub


    Private Sub ComboBox_TypPliku_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox_TypPliku.SelectedIndexChanged
        Dim _load_Wczytano_Towary As Boolean
        Dim Pomijaj_juz_istniejace_Optima As Boolean
        Dim Ustawienia_dzialan As ArrayList
        Dim Type_Wartosc As String()
        Dim Parametr As String

        ' Any file-type change resets the import button, which stays disabled until it is enabled
        ' elsewhere.
        Button_Zapisz.Text = "Rozpocznij import"
        Button_Zapisz.Enabled = False

        If Not _load Then
            ' Inside this branch _load is False, so this copy restores _load to False after each
            ' guarded change.
            _load_Wczytano_Towary = _load
            JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Zapisz_Wartosc("Wybrany typ pliku", "" & ComboBox_TypPliku.SelectedIndex, TSCB_Wielofirmowosc.SelectedItem.value, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, JK_Bibliotekax_4.JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Element_systemowy, Nothing, Nothing)
            'Czyszczenie opcji
            For Each x0 In Panel1.Controls
                If TypeOf x0 Is JK_Bibliotekax_4.JK_CheckBox Then
                    CType(x0, JK_Bibliotekax_4.JK_CheckBox).Checked = False
                ElseIf TypeOf x0 Is ComboBox Then
                    _load = True
                    ' Resetting to -1 would otherwise fire SelectedIndexChanged and save an empty
                    ' option for the newly chosen file type.
                    CType(x0, ComboBox).SelectedIndex = -1
                    _load = _load_Wczytano_Towary
                ElseIf TypeOf x0 Is TreeView Then
                    _load = True
                    CType(x0, TreeView).SelectedNode = Nothing
                    _load = _load_Wczytano_Towary
                End If
            Next
            'Ustawienia....
            '-------------------------
            'Pomijania pozycji juz istniejacych w Optimie
            _load = True
            ' The stored flag defaults to "0", and only "1" turns it on. While it is on, the grid
            ' is filtered to rows whose TowarID is zero or less.
            Pomijaj_juz_istniejace_Optima = CBool(IIf(JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci(TSCB_Wielofirmowosc.SelectedItem.value, JK_Bibliotekax_4.JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Element_systemowy, "Pomijaj istniejące w Optimie_" & ComboBox_TypPliku.SelectedIndex, JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum.Pojedynczy, "My.Application.Info.AssemblyName", "My.User.Name", "My.Computer.Name", "Podstawowy", "0")(0)(1) = "1", True, False))
            JK_CheckBox_Pomijaj_W_Optimie.Checked = Pomijaj_juz_istniejace_Optima
            If Not IsNothing(JKDGV_Towary) Then
                If JK_CheckBox_Pomijaj_W_Optimie.Checked Then
                    JKDGV_Towary.DataSource_Where = " TowarID <= 0 "
                Else
                    JKDGV_Towary.DataSource_Where = ""
                End If
            End If
            '-----------------------------------
            Ustawienia_dzialan = JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci(TSCB_Wielofirmowosc.SelectedItem.value, JK_Bibliotekax_4.JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Element_systemowy, "Ustawienia działań_" & ComboBox_TypPliku.SelectedIndex, JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum.Wiele, "My.Application.Info.AssemblyName", "My.User.Name", "My.Computer.Name", "Podstawowy", "")
            _load = _load_Wczytano_Towary
            Type_Wartosc = {}
            For i = 0 To Ustawienia_dzialan.Count - 1
                Type_Wartosc = Ustawienia_dzialan(i)(1).ToString.Split("^")
                Parametr = ""
                ' A token is either a bare control name, as Dzialania_Zapisz writes, or
                ' name#value, as Dzialania_Opcje_Zapisz writes. The part before "#" is looked up
                ' anywhere inside Panel1.
                For Each z In Type_Wartosc
                    If z.Trim <> "" Then
                        Parametr = z
                        Parametr = Parametr.Split("#")(0)
                        Dim xx = Panel1.Controls.Find(Parametr, True)
                        If TypeOf xx(0) Is JK_Bibliotekax_4.JK_CheckBox Then
                            CType(xx(0), JK_Bibliotekax_4.JK_CheckBox).Checked = True
                        ElseIf TypeOf xx(0) Is ComboBox Then
                            _load = True
                            ' The value after "#" is the saved SelectedIndex. It is set under
                            ' _load so the handler does not save it again.
                            CType(xx(0), ComboBox).SelectedIndex = z.Split("#")(1)
                            _load = _load_Wczytano_Towary
                        ElseIf TypeOf xx(0) Is TreeView Then
                            _load = True
                            ' Searches all levels of the tree for a node with the saved Name.
                            ' FirstOrDefault gives Nothing when no node matches, which leaves the
                            ' tree without a selection.
                            CType(xx(0), TreeView).SelectedNode = CType(xx(0), TreeView).Nodes.Find(z.Split("#")(1), True).FirstOrDefault
                            _load = _load_Wczytano_Towary
                        Else
                            Call JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                        End If
                    End If
                Next
            Next
        End If
        'Czyscimy tabele towary
        ___Towary_Class = Nothing
        If Not IsNothing(JKDGV_Towary) Then JKDGV_Towary.Odswiez_DGV(___Towary_Class.Towary, False)
        ' _Wybrany_Format is taken from the file type's display text through Oddaj_Numer_Formatu.
        _Wybrany_Format = Oddaj_Numer_Formatu(ComboBox_TypPliku.Text)
    End Sub

End Class
