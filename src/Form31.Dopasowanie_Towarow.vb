' Matches the items of an imported document to products in the Optima product tables, and prepares
' the option controls of the form. Dekodowanie_Dokumentu loads the product list once into a
' DataView. For each item it builds a row filter from match rules kept in the registry, then
' writes the found product ID and base unit back into the item. Oddaj_Numer_Formatu turns a format
' name into an index. Ustaw_Dane_Opcji_Dzialan fills the VAT, supplier, group, unit and GTU
' controls, and the three combo handlers save a changed choice unless _load is set.
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4
Partial Public Class Form31
    Inherits JK_Bibliotekax_4.Form_Pusta

    ''' <summary>
    ''' Items with no match keep their TowarID and JM unchanged. Items with several matches get the
    ''' first row of the view, after a warning. The status label is updated as it goes, and the
    ''' message loop is pumped so the form stays responsive.
    ''' </summary>
    Public Sub Dekodowanie_Dokumentu(ByVal _pTowary As JK_Bibliotekax_4.JK_Struktury.Towary_Class, ByVal _Wybrany_Format As Integer, ByVal DGV_Pozycje_Visible As Boolean)

        TSL_Status.Text = "Mapowanie towarów..."
        TS_ProgressBar.Visible = True
        Application.DoEvents()


        Dim Pola_Do_Odszukania(-1) As String

        ' Passed as the WHERE part of the product query, limiting the joined groups to one group
        ' type.
        Dim Select_CDN_Twr As String = " (CDN.TwrGrupy.TwG_GIDTyp = - 16) "

        ' The value is a ';'-separated list of rules such as "Twr_Kod=KodTowaru", each pairing a
        ' product column with an item field. Rules are compared with spaces removed and case
        ' ignored, so " twr_ean = EAN " works like "Twr_Ean=EAN".
        Dim Pola_Do_Odszukania_Tekst As String = JK_Rejestry.Rejestr_Odczytaj("Pola do oszukania towaru w Optimie", False).ToString.Trim
        Pola_Do_Odszukania = Pola_Do_Odszukania_Tekst.Split(New Char() {";"c})


        'Twr_EAN=EAN, Twr_NumerKat=KodDostawcy,

        Dim [Select] As String = "1=0"
        Dim Pola_Info As String = ""
        Dim Towary_Takie_Same As String = ""

        'Twr_EAN=EAN, Twr_NumerKat=KodDostawcy,

        Dim Towary_Optimy As DataTable
        ' The outer joins keep every product, with one row per EAN record of the product, or one
        ' row with empty EAN columns when it has none. A product with two EANs therefore appears
        ' twice: a match on Twr_Kod alone gives Count = 2, and the warning lists the same code
        ' twice. The conversion factors are 1 when the EAN's unit is the product's base unit.
        Towary_Optimy = Module_JK_Tabele.Tabela_Select("Twr_TwrID, Twr_Flaga, Twr_Stawka, Twr_Nazwa, Twr_KodDostawcy, Twr_NumerKat, Twr_Kod, Twr_TwGGIDNumer, '[' + CDN.TwrGrupy.TwG_Kod + '] ' + CDN.TwrGrupy.TwG_Nazwa as nazwa, " & _
                                          "Twr_EAN, Twr_JM, TwE_EAN, TwE_JM, " + _
                                           "case when Twr_JM = Twe_JM then 1 else CDN.TwrJMZ.TwJZ_JMPrzelicznikL end as TwJZ_JMPrzelicznikL, " + _
                                           "case when Twr_JM = Twe_JM then 1 else CDN.TwrJMZ.TwJZ_JMPrzelicznikM end as TwJZ_JMPrzelicznikM  ", _
                                        "CDN.TwrJMZ RIGHT OUTER JOIN " & _
                                          "CDN.TwrEan ON CDN.TwrJMZ.TwJZ_JM = CDN.TwrEan.TwE_JM AND CDN.TwrJMZ.TwJZ_TwrId = CDN.TwrEan.TwE_TwrId RIGHT OUTER JOIN " & _
                                          "CDN.Towary INNER JOIN CDN.TwrGrupy ON CDN.Towary.Twr_TwGGIDNumer = CDN.TwrGrupy.TwG_GIDNumer ON " & _
                                          "CDN.TwrEan.TwE_TwrId = CDN.Towary.Twr_TwrId", _
                                        Select_CDN_Twr, "", False, 0)


        ' One view serves all items and only its RowFilter changes, so the database is queried
        ' once per call.
        Dim Towary_Optimy_View As New DataView(Towary_Optimy)

        For f As Integer = 0 To _pTowary.Towary.Length - 1

            TSL_Status.Text = "Mapowanie towarów (" & (f + 1) & " z " & _pTowary.Towary.Length & ")..."
            ' Pumps messages every tenth item. f / 10 is floating division and f \ 10 is integer
            ' division, so they are equal only for multiples of 10 (f = 20 gives 2 = 2; f = 25
            ' gives 2.5 vs 2).
            If f / 10 = f \ 10 Then Application.DoEvents()

            ' Both strings are rebuilt per item. Each rule appends " or (column = 'value' ) " only
            ' when the item field is non-blank, but always adds a line to Pola_Info for the
            ' warning text.
            [Select] = ""
            Pola_Info = ""
            For j As Integer = 0 To Pola_Do_Odszukania.Length - 1

                Dim pom As String = Pola_Do_Odszukania(j)

                Select Case pom.Replace(" ", "").Trim.ToUpper
                    Case "Twr_Kod=KodTowaru".ToUpper

                        ' Appending "" turns a Nothing field into an empty string before Trim.
                        ' Single quotes are doubled so the value stays one literal inside the
                        ' RowFilter expression.
                        If (_pTowary.Towary(f).KodTowaru & "").Trim <> "" Then
                            [Select] += " or " & _
                                          "(Twr_Kod = '" & (_pTowary.Towary(f).KodTowaru & "").Trim.Replace("'", "''") & "' ) "
                        End If

                        Pola_Info += vbNewLine & "Twr_Kod = KodTowaru (" & (_pTowary.Towary(f).KodTowaru & "").Trim & ")"


                    Case "Twr_Kod=NrKatalogowy".ToUpper

                        If (_pTowary.Towary(f).NrKatalogowy & "").Trim <> "" Then
                            [Select] += " or " & _
                                          "(Twr_Kod = '" & (_pTowary.Towary(f).NrKatalogowy & "").Trim.Replace("'", "''") & "' ) "
                        End If

                        Pola_Info += vbNewLine & "Twr_Kod = NrKatalogowy (" & (_pTowary.Towary(f).NrKatalogowy & "").Trim & ")"


                    Case "Twr_NumerKat=NrKatalogowy".ToUpper

                        If (_pTowary.Towary(f).NrKatalogowy & "").Trim <> "" Then
                            [Select] += " or " & _
                                          "(Twr_NumerKat = '" & (_pTowary.Towary(f).NrKatalogowy & "").Trim.Replace("'", "''") & "' ) "
                        End If

                        Pola_Info += vbNewLine & "Twr_NumerKat = NrKatalogowy (" & (_pTowary.Towary(f).NrKatalogowy & "").Trim & ")"


                    Case "Twr_Ean=EAN".ToUpper

                        If (_pTowary.Towary(f).EAN & "").Trim <> "" Then
                            [Select] += " or " & _
                                          "(Twr_Ean = '" & (_pTowary.Towary(f).EAN & "").Trim.Replace("'", "''") & "' ) "
                        End If

                        Pola_Info += vbNewLine & "Twr_Ean = EAN (" & (_pTowary.Towary(f).EAN & "").Trim & ")"

                    ' Twe_Ean comes from the EAN records, so this rule finds a product by any of
                    ' its additional EANs, not only the main one.
                    Case "Twe_Ean=EAN".ToUpper

                        If (_pTowary.Towary(f).EAN & "").Trim <> "" Then
                            [Select] += " or " & _
                                          "(Twe_Ean = '" & (_pTowary.Towary(f).EAN & "").Trim.Replace("'", "''") & "' ) "
                        End If

                        Pola_Info += vbNewLine & "Twe_Ean = EAN (" & (_pTowary.Towary(f).EAN & "").Trim & ")"

                    Case "Twr_Kod=EAN".ToUpper

                        If (_pTowary.Towary(f).EAN & "").Trim <> "" Then
                            [Select] += " or " & _
                                          "(Twr_Kod = '" & (_pTowary.Towary(f).EAN & "").Trim.Replace("'", "''") & "' ) "
                        End If

                        Pola_Info += vbNewLine & "Twr_Kod = EAN (" & (_pTowary.Towary(f).EAN & "").Trim & ")"
                    Case "Twr_KodDostawcy=KodDostawcy".ToUpper

                        If (_pTowary.Towary(f).KodDostawcy & "").Trim <> "" Then
                            [Select] += " or " & _
                                          "(Twr_KodDostawcy = '" & (_pTowary.Towary(f).KodDostawcy & "").Trim.Replace("'", "''") & "' ) "
                        End If

                        Pola_Info += vbNewLine & "Twr_KodDostawcy = KodDostawcy (" & (_pTowary.Towary(f).KodDostawcy & "").Trim & ")"

                    Case "Twr_Kod=KodDostawcy".ToUpper

                        If (_pTowary.Towary(f).KodDostawcy & "").Trim <> "" Then
                            [Select] += " or " & _
                                          "(Twr_Kod = '" & (_pTowary.Towary(f).KodDostawcy & "").Trim.Replace("'", "''") & "' ) "
                        End If

                        Pola_Info += vbNewLine & "Twr_Kod = KodDostawcy (" & (_pTowary.Towary(f).KodDostawcy & "").Trim & ")"

                    Case "Twr_NumerKat=KodDostawcy".ToUpper

                        If (_pTowary.Towary(f).KodDostawcy & "").Trim <> "" Then
                            [Select] += " or " & _
                                          "(Twr_NumerKat = '" & (_pTowary.Towary(f).KodDostawcy & "").Trim.Replace("'", "''") & "' ) "
                        End If

                        Pola_Info += vbNewLine & "Twr_NumerKat = KodDostawcy (" & (_pTowary.Towary(f).KodDostawcy & "").Trim & ")"

                    Case "Twr_KodDostawcy=KodTowaru".ToUpper

                        If (_pTowary.Towary(f).KodTowaru & "").Trim <> "" Then
                            [Select] += " or " & _
                                          "(Twr_KodDostawcy = '" & (_pTowary.Towary(f).KodTowaru & "").Trim.Replace("'", "''") & "' ) "
                        End If

                        Pola_Info += vbNewLine & "Twr_KodDostawcy = KodTowaru (" & (_pTowary.Towary(f).KodTowaru & "").Trim & ")"

                    Case "Twr_Nazwa=Nazwa".ToUpper

                        If (_pTowary.Towary(f).Nazwa & "").Trim <> "" Then
                            [Select] += " or " & _
                                          "(Twr_Nazwa = '" & (_pTowary.Towary(f).Nazwa & "").Trim.Replace("'", "''") & "' ) "
                        End If

                        Pola_Info += vbNewLine & "Twr_Nazwa = Nazwa (" & (_pTowary.Towary(f).Nazwa & "").Trim.Replace("'", "''") & ")"

                    Case Else

                        ' Reached by any rule not listed above, including the empty entry left by
                        ' a trailing ';'.
                        Module_JK_Funkcje.oo()

                End Select

            Next

            ' Drops the leading " or" of the first clause: " or (Twr_Kod = 'A' )  or (Twr_Ean =
            ' '5' ) " becomes " (Twr_Kod = 'A' )  or (Twr_Ean = '5' ) ".
            If Mid([Select], 1, 3) = " or" Then [Select] = Mid([Select], 4)
            ' No clause (all the item's fields blank) must match no product, not every product.
            If [Select] = "" Then [Select] = "1=0"


            Form_Status_Dodaj_Opis_Debug("filtr odszukiwania towarów: " & [Select], False, "", False)


            Towary_Optimy_View.RowFilter = [Select]

            ' No match leaves the item untouched, so its TowarID keeps whatever value it had
            ' before this call.
            If Towary_Optimy_View.Count = 0 Then

            Else

                If Towary_Optimy_View.Count > 1 Then

                    Towary_Takie_Same = ""

                    ' Collects the Twr_Kod of every matched row, each followed by ", ", for the
                    ' warning.
                    For Each TwV As DataRowView In Towary_Optimy_View
                        Towary_Takie_Same &= TwV("Twr_Kod") & ", "
                    Next

                    ' The message shows the rules and values used (Pola_Info) and the duplicated
                    ' codes. Processing then continues with the first row of the view.
                    JK_Komunikat(_Tlo.Zolte, _Ikona.Ostrzezenie, "", _
                                "||Znalazłem więcej niż jeden pasujący towar!|Użyję towaru odszukanego jako pierwszy!|Sprawdź poprawność odszukania towaru!||" & _
                                Pola_Info & _
                                "||Zdublowane dane znalezione w kartotekach (kod towaru):|" & Towary_Takie_Same, "", _
                                _Button_Ikona.OK, "", _
                                _Button_Ikona.Blank, True, -1, _
                                Windows.Forms.DialogResult.OK, _
                                -1, "", _Button_Ikona.Blank, Nothing)

                    ' The item is copied into the shared holder, its TowarID is set from the first
                    ' matched row, and the holder is written back into the array slot. The
                    ' single-match branch does the same.
                    JK_Module_Towary.___Towar_Class = _pTowary.Towary(f)
                    JK_Module_Towary.___Towar_Class.TowarID = CType(Towary_Optimy_View(0)("Twr_TwrID") & "", Integer)
                    _pTowary.Towary(f) = JK_Module_Towary.___Towar_Class

                Else

                    JK_Module_Towary.___Towar_Class = _pTowary.Towary(f)
                    JK_Module_Towary.___Towar_Class.TowarID = CType(Towary_Optimy_View(0)("Twr_TwrID") & "", Integer)
                    _pTowary.Towary(f) = JK_Module_Towary.___Towar_Class

                End If

                ' The item's unit becomes the product's base unit (Twr_JM), not the unit of the
                ' matched EAN row.
                _pTowary.Towary(f).JM = Towary_Optimy_View(0)("Twr_JM") & ""

            End If

            If f / 10 = f \ 10 Then My.Application.DoEvents()

        Next

        JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
        Application.DoEvents()

        ' This status text stays visible after the method returns.
        TSL_Status.Text = "Podstawienie wartości razem z pliku..."
        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Matching is exact and case-sensitive. The first name gives 0 and the second gives 1; any
    ''' other name falls through and returns the 0 assigned at the start.
    ''' </summary>
    Public Function Oddaj_Numer_Formatu(ByVal pom As String) As Integer
        Oddaj_Numer_Formatu = 0
        Select Case pom
            Case "PROCERA_XML"
                Return 0
            Case "Silva_XLS"
                Return 1
            Case Else
        End Select

    End Function
    ''' <summary>
    ''' While _load is True, changes are ignored, including ones made from code. Otherwise the new
    ''' choice is persisted through Dzialania_Opcje_Zapisz. The two handlers below follow the same
    ''' rule.
    ''' </summary>
    Private Sub ComboBox_Towar_Uslug_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox_Towar_Uslug.SelectedIndexChanged
        If _load Then Exit Sub
        Dzialania_Opcje_Zapisz(ComboBox_Towar_Uslug)
    End Sub
    Private Sub ComboBox_StawkaVAT_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox_StawkaVAT.SelectedIndexChanged
        If _load Then Exit Sub
        Dzialania_Opcje_Zapisz(ComboBox_StawkaVAT)
    End Sub
    Private Sub ComboBox_GTU_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox_GTU.SelectedIndexChanged
        If _load Then Exit Sub
        Dzialania_Opcje_Zapisz(ComboBox_GTU)
    End Sub
    ''' <summary>
    ''' Fills the option controls from the database and the registry, pumping messages between the
    ''' queries so the form repaints.
    ''' </summary>
    Private Sub Ustaw_Dane_Opcji_Dzialan()

        Wypelnij_StawkiVAT()
        ComboBox_StawkaVAT.Text = Stawka_VAT

        Application.DoEvents()


        ' Only active contractors are loaded, sorted by their "[code] name" label. The combo shows
        ' that label and returns knt_kntid, and its text is then cleared.
        pT_KNT_Dostawca = Tabela_Select("" + _
                        "'[' + Knt_Kod +'] ' + Knt_nazwa1 as nazwa, knt_kntid, knt_nip", "cdn.kontrahenci", "Knt_Nieaktywny = 0", "'[' + Knt_Kod +'] ' + Knt_nazwa1", False, 0)

        ComboBox_KNT_Dostawca.DataSource = pT_KNT_Dostawca
        ComboBox_KNT_Dostawca.DisplayMember = "nazwa"
        ComboBox_KNT_Dostawca.ValueMember = "knt_kntid"
        ComboBox_KNT_Dostawca.Text = ""

        Application.DoEvents()

        Wypelnij_TreeView_Grupy()

        Dim foundNodes() As TreeNode

        ' Nodes.Find compares node keys (Name) with GrupaID and searches the whole tree.
        foundNodes = TreeView_Grupy.Nodes.Find(CStr(GrupaID), True)

        If foundNodes.Length > 0 Then
            ' The found node is selected only when some node is already selected. With no
            ' selection, SelectedNode is Nothing and the TypeOf test fails, so the group stays
            ' unselected.
            If TypeOf TreeView_Grupy.SelectedNode Is TreeNode Then
                TreeView_Grupy.SelectedNode = foundNodes(0)
                ' When the tree is disabled, the standard highlight is hidden and the selected
                ' node gets an orange-red background instead.
                If TreeView_Grupy.Enabled = False Then
                    TreeView_Grupy.HideSelection = True
                    TreeView_Grupy.SelectedNode.BackColor = Color.OrangeRed
                End If
            End If
        End If


        Application.DoEvents()

        ' Units are the rows of CDN.Grupy with Gru_Typ = 32. The label appends " - description"
        ' only when a description exists, while the value stays the bare name.
        ComboBox_JM.DataSource = Tabela_Select("Gru_Nazwa, Gru_Nazwa + case when Gru_Opis<>'' then ' - ' + Gru_Opis else '' end as Nazwa", "CDN.Grupy", _
                                               "(Gru_Typ = 32)", "Gru_Nazwa", False, 0)
        ComboBox_JM.DisplayMember = "Nazwa"
        ComboBox_JM.ValueMember = "Gru_Nazwa"

        Application.DoEvents()


        ' A GTU already shown is kept. Otherwise the registry default is used, and a blank default
        ' selects the first list entry.
        If ComboBox_GTU.Text.Trim = "" Then
            Dim GTU As String
            GTU = CStr(JK_Rejestry.Rejestr_Odczytaj_DopiszJakNieMa("Domyślne GTU", ""))
            If GTU.Trim = "" Then
                ComboBox_GTU.SelectedIndex = 0
            Else
                ComboBox_GTU.Text = GTU
            End If
        End If
    End Sub
End Class
