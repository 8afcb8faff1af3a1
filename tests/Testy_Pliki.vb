' Loading goods from files (PROCERA_XML, Silva_XLS, Fensavan_XLS) and Form4's list of formats and file test.
Public Class Testy_Pliki

    <Fact>
    Public Sub PROCERA_XML_wypelnia_liste_i_dopasowuje_towary_ERP_po_kodzie_EAN_i_numerze_katalogowym()
        UI(Sub()
               Wyczysc_Stan()
               ' Four ERP goods are set up: KOD-1 to match by code, ERP-2 to match by the EAN
               ' added to TwrEan, ERP-3 to match by the catalogue number given as the fifth
               ' argument, and ERP-4, which matches nothing.
               Dim id1 = Towar_ERP("KOD-1", "Po kodzie", "kg")
               Dim id2 = Towar_ERP("ERP-2", "Po EAN", "op")
               SQL("INSERT INTO CDN.TwrEan (TwE_TwrId, TwE_EAN, TwE_JM) VALUES (" & id2 & ", '5900000000017', 'op'); SELECT 1")
               Dim id3 = Towar_ERP("ERP-3", "Po numerze", "m", "", "NK-3")
               Towar_ERP("ERP-4", "Nie ten", "szt")
               ' Five items: one for each way of matching, one new code, and one with no code, EAN
               ' or catalogue number.
               Dim xml = "<Towary>" &
                   Towar_XML("KOD-1", "Pierwszy", "<StawkaVAT>23</StawkaVAT><Cena>12.50</Cena>") &
                   Towar_XML("", "Drugi", "<EAN>5900000000017</EAN><StawkaVAT>zw</StawkaVAT>") &
                   Towar_XML("", "Trzeci", "<NrKatalogowy>NK-3</NrKatalogowy><Atrybut Kod=""KOLOR"">czerwony</Atrybut>") &
                   Towar_XML("NOWY-4", "Czwarty", "<JM>szt</JM><StawkaVAT>np</StawkaVAT>") &
                   Towar_XML("", "", "<Opis>bez pól do szukania</Opis>") & "</Towary>"
               Z_Form31(Sub(f)
                   Wczytaj(f, "PROCERA_XML", Plik("towary.xml", xml))
                   Assert.Empty(Komunikaty)
                   Dim t = Towary()
                   ' All five items load; none is dropped for having no fields to search by.
                   Assert.Equal(5, t.Length)
                   Assert.Equal(5, Kontrolka(Of DataGridView)(f, "DGV_Towary").Rows.Count)
                   ' IDs follow the file's order, and the two unmatched items get 0.
                   Assert.Equal({id1, id2, id3, 0, 0}, t.Select(Function(w) w.TowarID).ToArray)
                   ' The first three items give no unit in the file, so theirs comes from the
                   ' matched ERP goods. NOWY-4 keeps its own "szt", and the last item has none.
                   Assert.Equal({"kg", "op", "m", "szt", Nothing}, t.Select(Function(w) w.JM).ToArray)
                   Assert.Equal(12.5D, t(0).Cena)
                   ' The VAT texts "zw" and "np" become the flags ZW and NP.
                   Assert.Equal(JK_Bibliotekax_4.JK_Struktury.StawkaVAT_Flaga_Enum.ZW, t(1).StawkaVAT_FLAGA)
                   Assert.Equal(JK_Bibliotekax_4.JK_Struktury.StawkaVAT_Flaga_Enum.NP, t(3).StawkaVAT_FLAGA)
                   Assert.Equal("czerwony", t(2).Atrybuty.Single(Function(a) a.Kod = "KOLOR").Wartosc)
                   ' Each item gets its own GUID, even the two that have no code.
                   Assert.Equal(5, t.Select(Function(w) w.GUID).Distinct.Count)
                        End Sub)
           End Sub)
    End Sub

    <Fact>
    Public Sub Silva_XLS_wypelnia_liste_z_arkusza()
        UI(Sub()
               Wyczysc_Stan()
               Z_Form31(Sub(f)
                   ' The workbook's path is made absolute from the current directory.
                   Wczytaj(f, "Silva_XLS", IO.Path.GetFullPath("dane/silva.xlsx"))
                   Assert.Empty(Komunikaty)
                   Dim t = Towary()
                   Assert.Equal({"SIL-001", "SIL-002"}, t.Select(Function(w) w.KodTowaru).ToArray)
                   Assert.Equal("Nakrętka M6 Silva", t(1).Nazwa)
                   Assert.Equal("5901234123457", t(0).EAN)
                   ' The prices and rates are read as decimals in row order.
                   Assert.Equal({1.25D, 0.4D}, t.Select(Function(w) w.Cena).ToArray)
                   Assert.Equal({23D, 8D}, t.Select(Function(w) w.StawkaVAT).ToArray)
                   Assert.Equal(2, Kontrolka(Of DataGridView)(f, "DGV_Towary").Rows.Count)
                        End Sub)
           End Sub)
    End Sub

    <Fact>
    Public Sub Fensavan_XLS_czyta_arkusz_Wydania3_z_grupa_i_atrybutem()
        UI(Sub()
               Wyczysc_Stan()
               SQL("INSERT INTO CDN.TwrGrupy (TwG_GIDTyp, TwG_GIDNumer, TwG_GrOTyp, TwG_GrONumer, TwG_Kod, TwG_Nazwa) VALUES (-16, 5, -16, 0, 'NARZ', 'Narzędzia'); SELECT 1")
               Z_Form31(Sub(f)
                   ' The workbook's first sheet is another one; "Wydania3" is the second.
                   JK_Import_Towarow.JK_Module_Towary.pOpenFileDialog.FileName = IO.Path.GetFullPath("dane/fensavan.xlsx")
                   Assert.True(JK_Import_Towarow.JK_Module_Towary.Fensavan_XLS(""))
                   Dim t = Towary()
                   Assert.Equal({"FEN-1", "FEN-2"}, t.Select(Function(w) w.KodTowaru).ToArray)
                   Assert.Equal({"Wkręt 4x40", "Klej 250 ml"}, t.Select(Function(w) w.Nazwa).ToArray)
                   Assert.Equal({"stal", "butelka"}, t.Select(Function(w) w.Opis).ToArray)
                   Assert.Equal({"PN-1", "PN-2"}, t.Select(Function(w) w.KodDostawcy).ToArray)
                   Assert.Equal({"szt", "op"}, t.Select(Function(w) w.JM).ToArray)
                   ' FEN-1 gets group 5, the NARZ group added above, while FEN-2 gets 0.
                   Assert.Equal({5, 0}, t.Select(Function(w) w.GrupaTowarowa).ToArray)
                   ' Each item is expected to have exactly one attribute, as code=value.
                   Assert.Equal({"Spinacz=SP-1", "Spinacz=SP-2"}, t.Select(Function(w) w.Atrybuty.Single.Kod & "=" & w.Atrybuty.Single.Wartosc).ToArray)

                   ' A workbook without the sheet "Wydania3".
                   JK_Import_Towarow.JK_Module_Towary.pOpenFileDialog.FileName = IO.Path.GetFullPath("dane/silva.xlsx")
                   ' Because the sheet is missing, the call returns False.
                   Assert.False(JK_Import_Towarow.JK_Module_Towary.Fensavan_XLS("", True))
                        End Sub)
           End Sub)
    End Sub

    <Fact>
    Public Sub Dwa_towary_ERP_pasujace_do_jednej_pozycji_daja_ostrzezenie_z_oboma_kodami()
        UI(Sub()
               Wyczysc_Stan()
               Towar_ERP("DUB-A", "Pierwszy dubel", "szt")
               ' DUB-A matches by its code and DUB-B by the EAN, so the one item in the file
               ' matches both.
               Towar_ERP("DUB-B", "Drugi dubel", "szt", "5900000000024")
               Z_Form31(Sub(f)
                   Wczytaj(f, "PROCERA_XML", Plik("dubel.xml", "<Towary>" & Towar_XML("DUB-A", "Z pliku", "<EAN>5900000000024</EAN>") & "</Towary>"))
                   ' A single message must name both codes.
                   Dim k = Assert.Single(Komunikaty)
                   Assert.Contains("więcej niż jeden", k)
                   Assert.Contains("DUB-A", k)
                   Assert.Contains("DUB-B", k)
                        End Sub)
           End Sub)
    End Sub

    <Fact>
    Public Sub Plik_innego_formatu_daje_komunikat_o_zlym_typie_pliku()
        UI(Sub()
               Wyczysc_Stan()
               Z_Form31(Sub(f)
                   ' This is well-formed XML but with another root element.
                   Wczytaj(f, "PROCERA_XML", Plik("inny.xml", "<Faktura><Pozycja/></Faktura>"))
                   Assert.Contains("zły typ pliku", Assert.Single(Komunikaty))
                   Wczytaj(f, "PROCERA_XML", Plik("nie_xml.txt", "KOD;NAZWA"))
                   ' The text file adds a second message, one for each failed load.
                   Assert.Equal(2, Komunikaty.Count)
                   ' Neither load puts a row in the grid.
                   Assert.Equal(0, Kontrolka(Of DataGridView)(f, "DGV_Towary").Rows.Count)
                        End Sub)
           End Sub)
    End Sub

    <Fact>
    Public Sub Lista_formatow_zapisuje_wybor_a_test_pliku_rozpoznaje_PROCERA_XML()
        UI(Sub()
               Wyczysc_Stan()
               Z_Form31(Sub(f)
                   ' Form4 as the status-bar icon opens it: untick all, tick Silva_XLS, save.
                   Okno = Sub(form4)
                              Dim dgv = Kontrolka(Of DataGridView)(form4, "DGV")
                              Kontrolka(Of Button)(form4, "Button_UnCheckAll").PerformClick()
                              ' A click on Silva_XLS's check box, then on Zapisz: each control's own mouse down and up.
                              Dim r = dgv.GetCellDisplayRectangle(0, 1, False)
                              Klik(dgv, New Drawing.Point(r.X + r.Width \ 2, r.Y + r.Height \ 2))
                              Klik(Kontrolka(Of Button)(form4, "Button_Zapisz"), New Drawing.Point(5, 5))
                          End Sub
                   ' The last item of the bottom status strip opens Form4.
                   f.SS_Dolny.Items.Cast(Of ToolStripItem).Last.PerformClick()
                   ' After saving, the format list holds only Silva_XLS.
                   Assert.Equal({"Silva_XLS"}, Kontrolka(Of ComboBox)(f, "ComboBox_TypPliku").Items.Cast(Of Object).Select(Function(o) o.ToString).ToArray)
                        End Sub)

               Dim dobryPlik = Plik("dobry.xml", "<Towary>" & Towar_XML("T1", "Test") & "</Towary>")
               For Each plikTestu In {dobryPlik, Plik("zly.xml", "<Inne/>")}
                   ' Form4 is opened directly with the company and Czy_Testowanie = True.
                   Dim f4 As New JK_Import_Towarow.Form4 With {._Baza = Firma, .Czy_Testowanie = True}
                   f4.Show()
                   Try
                       Czekaj(200)
                       ' The path is queued before the click, for the file test to use.
                       Pliki.Enqueue(plikTestu)
                       Kontrolka(Of Button)(f4, "Button_Testuj_Plik").PerformClick()
                       Czekaj(200)
                       Dim dgv = Kontrolka(Of DataGridView)(f4, "DGV")
                       ' Row 0's test column reads "OK" for the good file and "Błąd struktury!"
                       ' for the file with the <Inne/> root.
                       Assert.Equal(If(plikTestu = dobryPlik, "OK", "Błąd struktury!"), dgv.Rows(0).Cells("DGV_Formaty_Test").Value)
                   Finally
                       ' The form is closed even when an assert fails, so each loop starts with a
                       ' new Form4.
                       f4.Close()
                   End Try
               Next
           End Sub)
    End Sub

    ''' <summary>A left click as the window system gives it: mouse down and up at the point.</summary>
    Private Sub Klik(kontrolka As Control, punkt As Drawing.Point)
        ' WndProc is protected, so it is reached by reflection, and the message is handled at once
        ' instead of being posted.
        Dim wndProc = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' &H201 and &H202 are the window messages for left button down and left button up.
        For Each komunikat In {&H201, &H202}
            ' wParam 1 marks the left button as held. lParam packs Y into the high word and X into
            ' the low word, so the point (30, 12) gives 12<<16 | 30 = 786462. Reading Handle
            ' creates the control's handle if it has none yet.
            wndProc.Invoke(kontrolka, {Message.Create(kontrolka.Handle, komunikat, New IntPtr(1), New IntPtr(punkt.Y << 16 Or punkt.X))})
        Next
    End Sub

End Class
