' The import into the ERP ("Rozpocznij import": Form31.Import, .Zdjecia, .Zalacznik_w_Bazie) through
' the ERP stand-in.
Public Class Testy_Import

    ''' <summary>The ERP with the attributes KOLOR and FOTO (a picture), the photo parameters; gives the pictures' folder.</summary>
    Private Shared Function Przygotuj(tryb As String) As String
        ' Every import test starts here. The pictures' folder is set as a parameter, so the test
        ' knows where downloaded pictures land.
        Wyczysc_Stan()
        Dim folder = Katalog_Testu()
        Parametr("Folder tymczasowy pobranych zdjęć z linków", folder)
        ' "Link na dysku" is left to the parameter's default, as on a fresh install.
        If tryb <> "Link na dysku" Then Parametr("Zapisuj dane binarne jako", tryb)
        ' The FOTO and KOLOR attributes must exist in the ERP. Brak_atrybutu_zdjec_przerywa_import
        ' deletes FOTO again to test the case where it is missing.
        SQL("INSERT INTO CDN.DefAtrybuty (DeA_Kod, DeA_Nazwa, DeA_Format, DeA_Typ, DeA_Zalezny) VALUES ('FOTO', 'Zdjęcie', 5, 1, 0), ('KOLOR', 'Kolor', 1, 1, 0); SELECT 1")
        ' The folder is returned so that Pozycja_bledna_po_zdjeciu_zwalnia_plik_zdjecia can open
        ' the saved picture file.
        Return folder
    End Function

    ''' <summary>Loads the goods of the XML and checks them all.</summary>
    Private Shared Sub Wczytaj_i_zaznacz(f As JK_Import_Towarow.Form31, xml As String)
        Wczytaj(f, "PROCERA_XML", Plik("import.xml", "<Towary>" & xml & "</Towary>"))
        ' Appending "" turns a code of Nothing into "", so goods without a code are checked as
        ' well; every loaded row gets checked.
        Zaznacz(f, Towary().Select(Function(t) t.KodTowaru & "").ToArray)
    End Sub

    <Theory>
    <InlineData("Atrybut")>
    <InlineData("Link na dysku")>
    <InlineData("Załącznik w bazie")>
    Public Sub Import_zaklada_nowe_aktualizuje_istniejacy_i_dodaje_zdjecie(tryb As String)
        UI(Sub()
               Przygotuj(tryb)
               ' IMP-1 already exists with another name and the unit kg, so the import has to
               ' update it rather than create a new item.
               Dim id1 = Towar_ERP("IMP-1", "Stara nazwa", "kg")
               Z_Form31(Sub(f)
                   Wczytaj_i_zaznacz(f,
                       Towar_XML("IMP-1", "Nowa nazwa", "<EAN>5900000000031</EAN>") &
                       Towar_XML("IMP-2", "Z ceną i zdjęciem", "<EAN>5900000000048</EAN><JM>szt</JM><StawkaVAT>8</StawkaVAT><Cena>12.50</Cena><GTU>GTU_02</GTU>" &
                                 "<Atrybut Kod=""KOLOR"">zielony</Atrybut><Atrybut Kod=""FOTO"">" & Adres_Zdjecia("FOTO.PNG") & "</Atrybut>") &
                       Towar_XML("IMP-3", "Bez jednostki", "<StawkaVAT>zw</StawkaVAT>"))
                   Importuj(f)
                   ' The test expects no message boxes and no error status. If it fails, the
                   ' status lines are shown as the assert's message.
                   Assert.Empty(Komunikaty)
                   Assert.False(JK_Bibliotekax_4.Module_Form_Status.Form_Status_Status_Blad, String.Join(vbLf, Statusy))
                   ' Sorting by Twr_Kod makes rows 0, 1 and 2 IMP-1, IMP-2 and IMP-3.
                   Dim erp = SQL("SELECT Twr_TwrId, Twr_Kod, Twr_Nazwa, Twr_EAN, Twr_JM, Twr_Stawka, Twr_Flaga, Twr_KV7ID FROM CDN.Towary ORDER BY Twr_Kod")
                   Assert.Equal({"IMP-1", "IMP-2", "IMP-3"}, erp.Rows.Cast(Of DataRow).Select(Function(r) r("Twr_Kod").ToString).ToArray)
                   ' An unchanged ID shows that the existing record was updated in place.
                   Assert.Equal(id1, CInt(erp.Rows(0)("Twr_TwrId")))
                   Assert.Equal("Nowa nazwa", erp.Rows(0)("Twr_Nazwa"))
                   ' IMP-3 gives no unit and is expected to get SZT.
                   Assert.Equal("SZT", erp.Rows(2)("Twr_JM"))
                   ' IMP-2's rate 8 is expected as Twr_Stawka 8, and IMP-3's "zw" as Twr_Flaga 1.
                   Assert.Equal({8D, 1D}, {CDec(erp.Rows(1)("Twr_Stawka")), CDec(erp.Rows(2)("Twr_Flaga"))})
                   Dim id2 = CInt(erp.Rows(1)("Twr_TwrId"))
                   ' The GTU text must be turned into the ID of its row in KodyJPKV7.
                   Assert.Equal(Wartosc("SELECT KV7_KV7ID FROM CDN.KodyJPKV7 WHERE KV7_Kod = 'GTU_02'"), erp.Rows(1)("Twr_KV7ID"))
                   Assert.Equal(2, CInt(Wartosc("SELECT COUNT(*) FROM CDN.TwrEan WHERE TwE_EAN IN ('5900000000031', '5900000000048')")))
                   ' The price 12.50 is expected in price number 1 of IMP-2.
                   Assert.Equal(12.5D, CDec(Wartosc("SELECT TwC_Wartosc FROM CDN.TwrCeny WHERE TwC_TwCNumer = 1 AND TwC_TwrID = " & id2)))
                   Assert.Equal("zielony", Wartosc("SELECT TwA_WartoscTxt FROM CDN.TwrAtrybuty a JOIN CDN.DefAtrybuty d ON d.DeA_DeAId = a.TwA_DeAId WHERE DeA_Kod = 'KOLOR' AND TwA_TwrId = " & id2))
                   ' The picture: its binary record, and its link to the goods as the mode stores it.
                   Dim dab = CInt(Wartosc("SELECT DAB_DABID FROM CDN.DaneBinarne WHERE DAB_NazwaPliku = 'IMP-2_FOTO.PNG'"))
                   ' The picture's record must be linked to IMP-2. Its stored name is the item's
                   ' code, "_", and the picture's file name.
                   Dim link = SQL("SELECT DBL_WBazie, DBL_FileMode FROM CDN.DaneBinarneLinki WHERE DBL_DABID = " & dab & " AND DBL_TwrID = " & id2)
                   ' "Link na dysku" expects {0, 0} in the link row, and both modes that store the
                   ' picture expect {1, 2}.
                   Assert.Equal(If(tryb = "Link na dysku", {0, 0}, {1, 2}), {CInt(link.Rows(0)(0)), CInt(link.Rows(0)(1))})
                   ' Only the Atrybut mode points at the binary record from an attribute row.
                   Assert.Equal(If(tryb = "Atrybut", 1, 0), CInt(Wartosc("SELECT COUNT(*) FROM CDN.TwrAtrybuty WHERE TwA_DABID = " & dab)))
                   ' The grid keeps the new IDs: a second run updates and adds the picture no more.
                   Assert.DoesNotContain(0, Towary().Select(Function(t) t.TowarID))
                   ' Checking the same three goods again runs the import a second time on items
                   ' that now carry ERP IDs.
                   Zaznacz(f, "IMP-1", "IMP-2", "IMP-3")
                   Importuj(f)
                   Assert.Equal(3, CInt(Wartosc("SELECT COUNT(*) FROM CDN.Towary")))
                   ' Still three goods and one link: the second run matched the items by their
                   ' kept IDs and did not add the picture again.
                   Assert.Equal(1, CInt(Wartosc("SELECT COUNT(*) FROM CDN.DaneBinarneLinki")))
                        End Sub)
           End Sub)
    End Sub

    <Theory>
    <InlineData("Atrybut")>
    <InlineData("Link na dysku")>
    <InlineData("Załącznik w bazie")>
    Public Sub Pozycja_bledna_po_zdjeciu_zwalnia_plik_zdjecia(tryb As String)
        UI(Sub()
               Dim folder = Przygotuj(tryb)
               Z_Form31(Sub(f)
                   ' The FOTO attribute comes before the unknown attribute BRAK, so the item fails
                   ' only after its picture has been downloaded.
                   Wczytaj_i_zaznacz(f, Towar_XML("ZLY-ATR", "Zdjęcie i nieznany atrybut", "<Atrybut Kod=""FOTO"">" & Adres_Zdjecia("FOTO.PNG") & "</Atrybut><Atrybut Kod=""BRAK"">x</Atrybut>"))
                   Importuj(f)
                   Assert.Contains(Statusy, Function(s) s.Contains("Błąd zakładania towaru"))
                   ' Opening the file with FileShare.None succeeds only if no other handle to it
                   ' is still open. If the import still held the file, an IOException would fail
                   ' the test in every mode.
                   Using New IO.FileStream(IO.Path.Combine(folder, "ZLY-ATR_FOTO.PNG"), IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
                   End Using
                        End Sub)
           End Sub)
    End Sub

    <Fact>
    Public Sub Przedrostek_nazwy_zdjecia_nie_dubluje_zdjecia_przy_ponownym_imporcie()
        UI(Sub()
               Przygotuj("Atrybut")
               ' Picture settings saved in a PLUS time; on STANDARD only their file name prefix takes effect.
               JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Zapisz_Wartosc("JK_Form_KomprsjaZdjec_", "1", Firma)
               JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Zapisz_Wartosc("JK_Form_KomprsjaZdjec_Przedrostek_Nazy_Pliku", "P_", Firma)
               Z_Form31(Sub(f)
                   Wczytaj_i_zaznacz(f, Towar_XML("PRZ-1", "Z przedrostkiem", "<Atrybut Kod=""FOTO"">" & Adres_Zdjecia("FOTO.PNG") & "</Atrybut>"))
                   Importuj(f)
                   Zaznacz(f, "PRZ-1")
                   ' PRZ-1 is checked again and imported a second time, which must find the
                   ' picture it already saved.
                   Importuj(f)
                   ' The name is prefix, code, "_" and the picture's name: "P_" + "PRZ-1" +
                   ' "_FOTO.PNG". With only one binary record and one link after both runs, the
                   ' prefixed name was recognised on the second run.
                   Assert.Equal("P_PRZ-1_FOTO.PNG", Wartosc("SELECT DAB_NazwaPliku FROM CDN.DaneBinarne"))
                   Assert.Equal(1, CInt(Wartosc("SELECT COUNT(*) FROM CDN.DaneBinarneLinki")))
                        End Sub)
           End Sub)
    End Sub

    <Fact>
    Public Sub Kod_z_EAN_numeru_albo_kodu_dostawcy_a_bledna_pozycja_nie_wstrzymuje_innych()
        UI(Sub()
               Przygotuj("Link na dysku")
               Z_Form31(Sub(f)
                   ' The two bad items (an unknown GTU and an unknown attribute) sit between the
                   ' three goods without a code, so the test shows that a failure does not stop
                   ' the items after it.
                   Wczytaj_i_zaznacz(f,
                       Towar_XML("ZLY-GTU", "Nieznane GTU", "<GTU>GTU_99</GTU>") &
                       Towar_XML("", "Z EAN", "<EAN>5900000000055</EAN>") &
                       Towar_XML("ZLY-ATR", "Nieznany atrybut", "<Atrybut Kod=""BRAK"">x</Atrybut>") &
                       Towar_XML("", "Z numeru", "<NrKatalogowy>NK-77</NrKatalogowy>") &
                       Towar_XML("", "Z kodu dostawcy", "<KodDostawcy>KD-88</KodDostawcy>"))
                   Importuj(f)
                   ' The item with only an EAN takes the EAN as its code, the one with a catalogue
                   ' number takes NK-77, and the one with only a supplier code takes KD-88.
                   ' Sorting by code puts the digits first.
                   Assert.Equal({"5900000000055", "KD-88", "NK-77"}, SQL("SELECT Twr_Kod FROM CDN.Towary ORDER BY Twr_Kod").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToArray)
                   ' The error flag is set even though the other items were created.
                   Assert.True(JK_Bibliotekax_4.Module_Form_Status.Form_Status_Status_Blad, String.Join(vbLf, Statusy))
                   ' Exactly the two bad items fail.
                   Assert.Equal(2, Statusy.Count(Function(s) s.Contains("Błąd zakładania towaru")))
                   Assert.Contains(Statusy, Function(s) s.Contains("kodem będzie Nr Katalogowy: NK-77"))
                        End Sub)
           End Sub)
    End Sub

    <Fact>
    Public Sub Brak_atrybutu_zdjec_przerywa_import()
        UI(Sub()
               Przygotuj("Atrybut")
               ' FOTO is removed while the mode is Atrybut, which makes the picture attribute
               ' missing.
               SQL("DELETE FROM CDN.DefAtrybuty WHERE DeA_Kod = 'FOTO'; SELECT 1")
               Z_Form31(Sub(f)
                   Wczytaj_i_zaznacz(f, Towar_XML("A-1", "Jeden"))
                   Importuj(f)
                   ' The import stops before creating any goods, with one message, even though A-1
                   ' has no picture at all.
                   Assert.Contains("Brak zdefiniowanego atrybutu [FOTO]", Assert.Single(Komunikaty))
                   Assert.Equal(0, CInt(Wartosc("SELECT COUNT(*) FROM CDN.Towary")))
                        End Sub)
           End Sub)
    End Sub

    <Fact>
    Public Sub Wersja_demo_konczy_import_po_dziesieciu_pozycjach_liczonych_miedzy_uruchomieniami()
        UI(Sub()
               Przygotuj("Link na dysku")
               ' Each start imports 4 new goods; the third start knows the 8 items used before
               ' and stops after 2 more, with the message.
               For Each i In {1, 2, 3}
                   Z_Form31(Sub(f)
                       ' The codes DEMO1-1 to DEMO3-4 are unique across the runs, so every run
                       ' offers four new goods.
                       Wczytaj_i_zaznacz(f, String.Concat(Enumerable.Range(1, 4).Select(Function(n) Towar_XML("DEMO" & i & "-" & n, "DEMO" & i & "-" & n))))
                       Importuj(f)
                            End Sub)
               Next
               ' Twelve goods are offered and ten are created: 4 + 4 + 2.
               Assert.Equal(10, CInt(Wartosc("SELECT COUNT(*) FROM CDN.Towary")))
               ' Only the third run, which hits the limit, adds the message.
               Assert.Single(Komunikaty)
           End Sub)
    End Sub

End Class
