' The main window's own jobs — actions on checked goods, remembered options, the filter of
' goods in the ERP, companies, picture compression — and the rules they rest on.
Public Class Testy_Dzialania

    ''' <summary>
    ''' Gives the file built by Plik from three goods, A1 to A3, that several tests load through
    ''' Wczytaj. Only A1 carries an EAN, so in the EAN test A1 keeps its own number while the other
    ''' two can receive generated ones.
    ''' </summary>
    Private Shared Function Trzy_Towary() As String
        Return Plik("trzy.xml", "<Towary>" & Towar_XML("A1", "Pierwszy", "<EAN>5901234123457</EAN>") & Towar_XML("A2", "Drugi") & Towar_XML("A3", "Trzeci") & "</Towary>")
    End Function

    <Fact>
    Public Sub Dzialania_zmieniaja_tylko_zaznaczone_towary()
        UI(Sub()
               Wyczysc_Stan()
               ' The supplier's new ID is read back through SCOPE_IDENTITY. The same number is
               ' then used to pick the supplier in the combo box and is expected in each changed
               ' item's DostawcaID.
               Dim knt = CInt(Wartosc("INSERT INTO CDN.Kontrahenci (Knt_Kod, Knt_Nazwa1, Knt_Nip, Knt_Nieaktywny) VALUES ('DOST', 'Dostawca', '', 0); SELECT CAST(SCOPE_IDENTITY() AS int)"))
               SQL("INSERT INTO CDN.TwrGrupy (TwG_GIDTyp, TwG_GIDNumer, TwG_GrOTyp, TwG_GrONumer, TwG_Kod, TwG_Nazwa) VALUES (-16, 5, -16, 0, 'NARZ', 'Narzędzia'); SELECT 1")
               Z_Form31(Sub(f)
                   Wczytaj(f, "PROCERA_XML", Trzy_Towary())
                   ' Every action check box is ticked before its value is chosen, and the asserts
                   ' below expect each of these actions to change A1 and A2.
                   For Each pole In {"TowraUsluga", "Kopiuj_Kod_KDostawcy", "Kopiuj_Kod_NrKatalogowy", "UstawVAT", "UstawJM", "UstawGTU", "UstawDostawce", "Ustaw_GrTow", "FormatCalkowity", "UstawMPP"}
                       Kliknij(f, pole)
                   Next
                   ' Choosing the value 2 in this box is what the asserts expect to give TwrTyp
                   ' Usługa.
                   Kontrolka(Of ComboBox)(f, "ComboBox_Towar_Uslug").SelectedValue = 2
                   Dim vat = Kontrolka(Of ComboBox)(f, "ComboBox_StawkaVAT")
                   ' The rate is picked by its exact text, not by its position, so the order of
                   ' the VAT list does not matter.
                   vat.SelectedIndex = vat.FindStringExact("8")
                   ' The first unit in the list is expected to be "szt", as the asserts show.
                   Kontrolka(Of ComboBox)(f, "ComboBox_JM").SelectedIndex = 0
                   Kontrolka(Of ComboBox)(f, "ComboBox_GTU").Text = "GTU_06"
                   Kontrolka(Of ComboBox)(f, "ComboBox_KNT_Dostawca").SelectedValue = knt
                   Dim grupy = Kontrolka(Of TreeView)(f, "TreeView_Grupy")
                   grupy.SelectedNode = grupy.Nodes("0").Nodes("5")
                   ' Only A1 and A2 are checked. A3 stays unchecked to show that the actions touch
                   ' checked rows alone.
                   Zaznacz(f, "A1", "A2")
                   Kontrolka(Of Button)(f, "Button_WykonajDzialania").PerformClick()
                   ' Gives the window time to finish the work started by the button before the
                   ' goods are read back.
                   Czekaj()
                   For Each kod In {"A1", "A2"}
                       Dim t = Towar(kod)
                       ' Both copy actions put the item's own code into the supplier code and the
                       ' catalogue number, so A1 expects {"A1", "A1"}.
                       Assert.Equal({kod, kod}, {t.KodDostawcy, t.NrKatalogowy})
                       Assert.Equal(JK_Bibliotekax_4.JK_Struktury.Towary_Class.Towar_TwrTyp.Usługa, t.TwrTyp)
                       Assert.Equal(8D, t.StawkaVAT)
                       Assert.Equal(JK_Bibliotekax_4.JK_Struktury.StawkaVAT_Flaga_Enum.Stawka, t.StawkaVAT_FLAGA)
                       Assert.Equal({"szt", "GTU_06", "NARZ"}, {t.JM, t.GTU, t.GrupaTowarowa_Kod})
                       Assert.Equal({knt, 5}, {t.DostawcaID, t.GrupaTowarowa})
                       Assert.Equal({JK_Bibliotekax_4.JK_Struktury._Tak_Nie.Tak, JK_Bibliotekax_4.JK_Struktury._Tak_Nie.Tak}, {t.FormatCalkowity, t.SplitPay})
                   Next
                   Dim a3 = Towar("A3")
                   ' A3 keeps its original data: no supplier code, and 0 for both the supplier and
                   ' the group.
                   Assert.Null(a3.KodDostawcy)
                   Assert.Equal({0, 0}, {a3.DostawcaID, a3.GrupaTowarowa})
                   ' The copied value must also show in the grid's cell, not only in the data
                   ' behind the grid.
                   Assert.Equal("A1", Kontrolka(Of DataGridView)(f, "DGV_Towary").Rows(0).Cells("KodDostawcy").Value)
                   ' "wyczyść działania" empties the action boxes.
                   Kontrolka(Of Button)(f, "Button_Clear_Dzialania").PerformClick()
                   ' The assert fails if either box is still ticked after clearing.
                   Assert.False(Zaznaczone(f, "UstawVAT") OrElse Zaznaczone(f, "Kopiuj_Kod_KDostawcy"))
                        End Sub)
           End Sub)
    End Sub

    <Fact>
    Public Sub Generuj_EAN_daje_kolejne_numery_zakresu_po_najwyzszym_z_bazy_i_listy()
        UI(Sub()
               Wyczysc_Stan()
               Z_Form31(Sub(f)
                   ' Generuj_EAN is ticked before the file is loaded, and it still takes effect on
                   ' the checked rows when the actions run.
                   Kliknij(f, "Generuj_EAN")
                   Wczytaj(f, "PROCERA_XML", Trzy_Towary())
                   Zaznacz(f, "A2", "A3")
                   Kontrolka(Of Button)(f, "Button_WykonajDzialania").PerformClick()
                   ' A1 keeps its EAN. A2 and A3 get consecutive numbers, each with an EAN-13
                   ' check digit. For example, body 200000000000 has a weighted digit sum of 2, so
                   ' its check digit is 8. Body 200000000001 sums to 2+3·1=5, so its check digit
                   ' is 5.
                   Assert.Equal({"5901234123457", "2000000000008", "2000000000015"}, Towary.Select(Function(t) t.EAN).ToArray)
                   ' With an EAN of the range in the ERP the next one follows it; the real EAN of A1
                   ' lies outside the range and does not count.
                   SQL("INSERT INTO CDN.TwrEan (TwE_TwrId, TwE_EAN, TwE_JM) VALUES (1, '2000000000053', 'szt'); SELECT 1")
                   ' Loading the file again gives A2 and A3 back the file's values, so this second
                   ' run starts fresh.
                   Wczytaj(f, "PROCERA_XML", Trzy_Towary())
                   Zaznacz(f, "A2", "A3")
                   Kontrolka(Of Button)(f, "Button_WykonajDzialania").PerformClick()
                   ' The highest number in the range is now 2000000000053 (body …5), so the next
                   ' bodies are …6 and …7. Their digit sums are 2+18=20, giving check digit 0, and
                   ' 2+21=23, giving check digit 7: 2000000000060 and 2000000000077.
                   Assert.Equal({"5901234123457", "2000000000060", "2000000000077"}, Towary.Select(Function(t) t.EAN).ToArray)
                        End Sub)
           End Sub)
    End Sub

    <Fact>
    Public Sub Opcje_dzialan_wracaja_po_zmianie_formatu_i_po_ponownym_uruchomieniu()
        UI(Sub()
               Wyczysc_Stan()
               ' Group 7 is added so that a group selection can be checked after the options are
               ' restored.
               SQL("INSERT INTO CDN.TwrGrupy (TwG_GIDTyp, TwG_GIDNumer, TwG_GrOTyp, TwG_GrONumer, TwG_Kod, TwG_Nazwa) VALUES (-16, 7, -16, 0, 'CHEM', 'Chemia'); SELECT 1")
               Z_Form31(Sub(f)
                   Dim formaty = Kontrolka(Of ComboBox)(f, "ComboBox_TypPliku")
                   ' On a cleared state the format list is expected to start at PROCERA_XML.
                   Assert.Equal("PROCERA_XML", formaty.Text)
                   For Each pole In {"Kopiuj_EAN_Kod", "Generuj_EAN", "UstawVAT", "JK_CheckBox_Pomijaj_W_Optimie"}
                       Kliknij(f, pole)
                   Next
                   Dim vat = Kontrolka(Of ComboBox)(f, "ComboBox_StawkaVAT")
                   vat.SelectedIndex = vat.FindStringExact("5")
                   Dim grupy = Kontrolka(Of TreeView)(f, "TreeView_Grupy")
                   grupy.SelectedNode = grupy.Nodes("0").Nodes("7")
                   ' The other format shows its own options, so these two boxes read as unticked
                   ' there.
                   formaty.SelectedItem = "Silva_XLS"
                   Assert.False(Zaznaczone(f, "Kopiuj_EAN_Kod") OrElse Zaznaczone(f, "JK_CheckBox_Pomijaj_W_Optimie"))
                   ' Switching back must bring back everything that was set before the switch, as
                   ' Sprawdz_Opcje checks.
                   formaty.SelectedItem = "PROCERA_XML"
                   Sprawdz_Opcje(f)
                        End Sub)
               ' A second Form31, opened after the first one has closed, must come up with the
               ' same format and options.
               Z_Form31(Sub(f)
                   Assert.Equal("PROCERA_XML", Kontrolka(Of ComboBox)(f, "ComboBox_TypPliku").Text)
                   Sprawdz_Opcje(f)
                        End Sub)
           End Sub)
    End Sub

    ''' <summary>
    ''' This one check is shared by the format switch and the restart. Each box's name is passed as
    ''' the assert's message, so a failure names the box. Kopiuj_Kod_NrKatalogowy was never ticked
    ''' and must stay unticked. The group is checked by its node name, which is the GIDNumer "7".
    ''' </summary>
    Private Shared Sub Sprawdz_Opcje(f As Form)
        For Each pole In {"Kopiuj_EAN_Kod", "Generuj_EAN", "UstawVAT", "JK_CheckBox_Pomijaj_W_Optimie"}
            Assert.True(Zaznaczone(f, pole), pole)
        Next
        Assert.False(Zaznaczone(f, "Kopiuj_Kod_NrKatalogowy"))
        Assert.Equal("5", Kontrolka(Of ComboBox)(f, "ComboBox_StawkaVAT").Text)
        Assert.Equal("7", Kontrolka(Of TreeView)(f, "TreeView_Grupy").SelectedNode.Name)
    End Sub

    <Fact>
    Public Sub Pomijaj_towary_istniejace_w_Optimie_ukrywa_towary_z_ID()
        UI(Sub()
               Wyczysc_Stan()
               ' A2 is created in the ERP first, so loading the file matches A2 and gives it an
               ' ID. A1 and A3 keep ID 0.
               Towar_ERP("A2", "Już w ERP", "szt")
               Z_Form31(Sub(f)
                   Wczytaj(f, "PROCERA_XML", Trzy_Towary())
                   Dim dgv = Kontrolka(Of DataGridView)(f, "DGV_Towary")
                   ' Ticking the box hides rows by their Visible flag rather than removing them,
                   ' which is why the second click can show all three rows again.
                   Kliknij(f, "JK_CheckBox_Pomijaj_W_Optimie")
                   Assert.Equal({"A1", "A3"}, dgv.Rows.Cast(Of DataGridViewRow).Where(Function(w) w.Visible).Select(Function(w) w.Cells("KodTowaru").Value.ToString).ToArray)
                   Kliknij(f, "JK_CheckBox_Pomijaj_W_Optimie")
                   Assert.Equal(3, dgv.Rows.Cast(Of DataGridViewRow).Count(Function(w) w.Visible))
                        End Sub)
           End Sub)
    End Sub

    <Fact>
    Public Sub Inna_firma_w_gornym_pasku_pokazuje_swoje_listy_a_grupy_raz()
        UI(Sub()
               Wyczysc_Stan()
               Const Druga = "CDN_Firma_Druga"
               ' The second company's database is emptied of suppliers and of every group except
               ' GIDNumer 0, so its lists hold only what this test adds.
               SQL("DELETE FROM CDN.Kontrahenci; DELETE FROM CDN.TwrGrupy WHERE TwG_GIDNumer <> 0; SELECT 1", Druga)
               SQL("INSERT INTO CDN.Kontrahenci (Knt_Kod, Knt_Nazwa1, Knt_Nip, Knt_Nieaktywny) VALUES ('D2', 'Dostawca drugiej', '', 0); SELECT 1", Druga)
               SQL("INSERT INTO CDN.TwrGrupy (TwG_GIDTyp, TwG_GIDNumer, TwG_GrOTyp, TwG_GrONumer, TwG_Kod, TwG_Nazwa) VALUES (-16, 9, -16, 0, 'DRU', 'Grupa drugiej'); SELECT 1", Druga)
               ' Without a database argument, this group goes to the company the form opens with.
               SQL("INSERT INTO CDN.TwrGrupy (TwG_GIDTyp, TwG_GIDNumer, TwG_GrOTyp, TwG_GrONumer, TwG_Kod, TwG_Nazwa) VALUES (-16, 5, -16, 0, 'NARZ', 'Narzędzia'); SELECT 1")
               Z_Form31(Sub(f)
                   Dim grupy = Kontrolka(Of TreeView)(f, "TreeView_Grupy")
                   ' Before the switch the tree has one root node with one group under it.
                   Assert.Equal({1, 1}, {grupy.Nodes.Count, grupy.Nodes(0).Nodes.Count})
                   ' The company is chosen by the name shown in the top bar. Czekaj then gives the
                   ' switch time to reload the lists.
                   f.TSCB_Wielofirmowosc.SelectedIndex = f.TSCB_Wielofirmowosc.FindStringExact("Firma Druga")
                   Czekaj()
                   ' The supplier list now holds only the second company's supplier, shown as
                   ' "[code] name".
                   Assert.Equal({"[D2] Dostawca drugiej"}, CType(Kontrolka(Of ComboBox)(f, "ComboBox_KNT_Dostawca").DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) r("nazwa").ToString).ToArray)
                   ' The tree is rebuilt rather than added to: it still has one root and one
                   ' group, and that group now belongs to the second company.
                   Assert.Equal({1, 1}, {grupy.Nodes.Count, grupy.Nodes(0).Nodes.Count})
                   Assert.Equal("[DRU] Grupa drugiej", grupy.Nodes(0).Nodes(0).Text)
                   ' The format list is left alone by the switch: it still has two items, and
                   ' PROCERA_XML is still selected.
                   Assert.Equal(2, Kontrolka(Of ComboBox)(f, "ComboBox_TypPliku").Items.Count)
                   Assert.Equal("PROCERA_XML", Kontrolka(Of ComboBox)(f, "ComboBox_TypPliku").Text)
                        End Sub)
           End Sub)
    End Sub

    <Fact>
    Public Sub Konfiguracja_kompresji_zdjec_wymaga_wersji_PLUS()
        UI(Sub()
               Wyczysc_Stan()
               Z_Form31(Sub(f)
                   ' Without the PLUS version the button gives exactly one message instead of
                   ' opening the settings.
                   Kontrolka(Of Button)(f, "Button_KNF_Kompresja_Zdjec").PerformClick()
                   Czekaj()
                   Assert.Contains("dostępna od wersji PLUS", Assert.Single(Komunikaty))
                        End Sub)
           End Sub)
    End Sub

End Class
