' Saves the products checked in the grid into the database through CDN COM sessions, either
' updating an existing product or creating a new one, and computes the next EAN from a configured
' range. The save handler logs in, unless _Czy_Wiele_Towarow is set, and opens a session. For each
' checked row it fills a Towar object from the in-memory product, downloads and attaches any
' binary attributes, saves, writes the new ID back into the product collection and opens a fresh
' session. Registry settings decide how binary data is stored and whether the purchase price is
' updated. GenerujEAN combines the highest EAN in the database with those held in memory.
Imports JK_Bibliotekax_4
Imports CDNBase
Imports CDNTwrb1
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.JK_Komunikacja
Imports JK_Bibliotekax_4.JK_Struktury.Atrybuty_Class
Imports JK_Bibliotekax_4.JK_Module_Optima
Imports JK_Bibliotekax_4.JK_Funkcje_Pliki
Imports JK_Bibliotekax_4.JK_Funkcje_Type
Imports JK_Bibliotekax_4.JK_Funkcje_Sys
Imports JK_Bibliotekax_4.JK_Funkcje

Partial Public Class Form31
    Inherits JK_Bibliotekax_4.Form_Pusta

    Private Sub Button_Zapisz_Click(sender As System.Object, e As System.EventArgs) Handles Button_Zapisz.Click
        ' The error flag is reset at the start so that only failures from this run are reported.
        Form_Status_Status_Blad = False

        If _Czy_Wersja_Ograniczona(False) = True Then
            Dim wCzyZatwierdzono As Boolean
            If _Czy_Wiele_Towarow = True Then
                wCzyZatwierdzono = True
            Else
                ' When _Czy_Wiele_Towarow is set, no login prompt is shown and the existing
                ' JK_OPT_Login is used. Otherwise the result of the login decides whether anything
                ' is saved.
                wCzyZatwierdzono = JK_CDN_Logowanie_OPT("KB;HA", TSCB_Wielofirmowosc, New CDNBase.ApplicationClass, JK_OPT_Login, False, Nothing, False)
            End If

            'Jeżeli jest zatwierdzone to działam na bazie Optimy
            If wCzyZatwierdzono = True Then
                'Tworzymy sesję
                JK_OPT_Sesja = JK_OPT_Login.CreateSession()
                Dim wTabela As DataTable
                'Atrybut
                If Rejestr_Odczytaj("Zapisuj dane binarne jako", False).ToString.Trim.ToUpper = "Atrybut".ToUpper Then
                    ' This branch runs only when the registry option equals "Atrybut", compared
                    ' case-insensitively after trimming.
                    Dim wKodAtrybutu = Rejestr_Odczytaj("Kod atrybutu zdjęć", False).ToString.Trim

                    ' The query keeps only binary (format 5), type 1, non-dependent attribute
                    ' definitions whose code matches the registry value. Quotes are doubled so the
                    ' code stays inside the SQL literal.
                    wTabela = Tabela_Select("DeA_DeAId, DeA_Kod", "CDN.DefAtrybuty", "(DeA_Format = 5) AND (DeA_Typ = 1) AND (DeA_Zalezny = 0) and DeA_Kod = '" & wKodAtrybutu.Replace("'", "''") & "' ", "DeA_Kod", False, 0)

                    If wTabela.Rows.Count > 0 Then
                        _ATR_Zdjecie = JK_OPT_Sesja.CreateObject("CDN.DefAtrybuty", "DeA_Typ = 1 and DeA_DeaID = " & wTabela.Rows(0).Item("DeA_DeAId") & " ")
                    Else
                        'Komunikat
                        JK_Komunikat(_Tlo_Blad, _Ikona_Blad, "Błąd", "|Brak zdefiniowanego atrybutu [" & wKodAtrybutu & "] binarnego w Optimie!||Przerywam pracę!")
                        ' Without the photo attribute definition nothing is saved. The handler
                        ' logs out here because the Exit Sub skips the logout at the end.
                        Wylogowanie(Nothing, False)
                        Exit Sub
                    End If
                End If

                ' The match is exact and case-sensitive after trimming, so only "Tak" turns on the
                ' purchase-price update.
                Dim wCzyAktulaizowacCeneZakupu As Boolean = Rejestr_Odczytaj("Czy aktualizować cenę zakupu", False).ToString.Trim = "Tak"

                ' The keys of this dictionary are used later as indexes into
                ' ___Towary_Class.Towary when the saved product is written back.
                Dim wCheckedWiersze As Dictionary(Of Integer, JKDGV_Class.JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class) = JKDGV_Towary.GetChecked_Dictionary
                Dim wIle_Dopisano As Integer = 0
                For Each wPair In wCheckedWiersze
                    ' Once the limit check reports that the allowed number of items is exceeded,
                    ' the remaining checked rows are skipped. Items saved before this point stay
                    ' saved.
                    If JK_Komunikacja._Czy_Wersja_Ograniczona_Przekroczona(True) = True Then Exit For

                    ___Towar_Class = ___Towary_Class.OddajTowar_GUID(wPair.Value.Column_Guid_Value)

                    Try
                        Dim mTowary As Towary = JK_OPT_Sesja.CreateObject("CDN.Towary")
                        Dim mTowar As Towar
                        Try
                            ' The lookup goes by ID when the product already has one from an
                            ' earlier save, and by code otherwise. Any exception from Item is
                            ' treated as "not found", and a new product is added in that case.
                            If ___Towar_Class.TowarID > 0 Then
                                mTowar = mTowary.Item(" Twr_TwrID = " & CStr(___Towar_Class.TowarID) & " ")
                            Else
                                mTowar = mTowary.Item(" Twr_Kod = '" & (___Towar_Class.KodTowaru & "").Replace("'", "''") & "' ")
                            End If
                            Form_Status_Dodaj_Opis("Aktualizuję towar: [" & ___Towar_Class.KodTowaru & "] " & ___Towar_Class.Nazwa, False, "", False, False)
                        Catch ex As Exception
                            mTowar = mTowary.AddNew()
                            Form_Status_Dodaj_Opis("Zakładam towar: [" & ___Towar_Class.KodTowaru & "] " & ___Towar_Class.Nazwa, False, "", False, False)
                        End Try

                        ' The code falls back in this order: product code, EAN, catalogue number,
                        ' supplier code, and finally the current tick count. A tick count such as
                        ' 638400000000000000 makes a unique numeric code.
                        If IsNothing(___Towar_Class.KodTowaru) = False AndAlso (___Towar_Class.KodTowaru.Trim <> "") Then
                            mTowar.Kod = ___Towar_Class.KodTowaru
                        ElseIf IsNothing(___Towar_Class.EAN) = False AndAlso (___Towar_Class.EAN.Trim <> "") Then
                            mTowar.Kod = ___Towar_Class.EAN
                            Form_Status_Dodaj_Opis("#P    Brak kodu towaru, kodem będzie EAN: " & mTowar.Kod, False, "", False, False)
                        ElseIf IsNothing(___Towar_Class.NrKatalogowy) = False AndAlso (___Towar_Class.NrKatalogowy.Trim <> "") Then
                            mTowar.Kod = ___Towar_Class.NrKatalogowy
                            Form_Status_Dodaj_Opis("#P    Brak kodu towaru, kodem będzie Nr Katalogowy: " & mTowar.Kod, False, "", False, False)
                        ElseIf IsNothing(___Towar_Class.KodDostawcy) = False AndAlso (___Towar_Class.KodDostawcy.Trim <> "") Then
                            mTowar.Kod = ___Towar_Class.KodDostawcy
                            Form_Status_Dodaj_Opis("#P    Brak kodu towaru, kodem będzie Kod Dostawcy: " & mTowar.Kod, False, "", False, False)
                        Else
                            mTowar.Kod = Now.Ticks
                            Form_Status_Dodaj_Opis("#P    Brak kodu towaru, kodem będzie: " & mTowar.Kod, False, "", False, False)
                        End If

                        '------------------------------------------------------------------------------
                        mTowar.EAN = ___Towar_Class.EAN
                        mTowar.Nazwa = ___Towar_Class.Nazwa
                        mTowar.Opis = ___Towar_Class.Opis & ""
                        mTowar.Produkt = ___Towar_Class.TwrProdukt
                        mTowar.Typ = ___Towar_Class.TwrTyp
                        mTowar.EdycjaOpisu = 1
                        mTowar.EdycjaNazwy = 1
                        mTowar.KodDostawcy = ___Towar_Class.KodDostawcy
                        mTowar.NumerKat = ___Towar_Class.NrKatalogowy
                        ' A blank or missing unit is replaced by Domyslna_JM. String.Concat with
                        ' "" turns Nothing into an empty string before Trim.
                        mTowar.JM = IIf(String.Concat(___Towar_Class.JM, "").Trim = "", Domyslna_JM, String.Concat(___Towar_Class.JM, ""))
                        ' The same VAT rate and flag are used for both sales and purchases.
                        mTowar.Stawka = ___Towar_Class.StawkaVAT
                        mTowar.StawkaZak = ___Towar_Class.StawkaVAT
                        mTowar.Flaga = ___Towar_Class.StawkaVAT_FLAGA
                        mTowar.FlagaZak = ___Towar_Class.StawkaVAT_FLAGA

                        If IsNothing(___Towar_Class.GTU) = False AndAlso (___Towar_Class.GTU.Trim <> "") Then
                            'Czytam ID kodu GTU
                            Dim wTabelaKV7 As DataTable = Tabela_Select("KV7_KV7ID", "CDN.KodyJPKV7", "KV7_Kod = '" & ___Towar_Class.GTU.Trim.Replace("'", "''") & "'", "", False, 0)
                            ' The GTU code is stored as the ID of the matching row in
                            ' CDN.KodyJPKV7, not as text. When GTU is blank, the current KV7ID is
                            ' left unchanged.
                            mTowar.KV7ID = wTabelaKV7.Rows(0).Item("KV7_KV7ID")
                        End If

                        mTowar.JMCalkowite = ___Towar_Class.FormatCalkowity
                        mTowar.SplitPay = ___Towar_Class.SplitPay

                        If PrzeliczCene.Checked = True Then
                            oo()
                        End If

                        '------------------------------------------------------------------------------
                        If ___Towar_Class.DostawcaID > 0 Then
                            ' The supplier is set only for a positive ID, so an existing supplier
                            ' on an updated product is kept.
                            mTowar.DostawcaID = ___Towar_Class.DostawcaID
                        End If
                        '------------------------------------------------------------------------------
                        mTowar.TwGGIDNumer = ___Towar_Class.GrupaTowarowa

                        '------------------------------------------------------------------------------
                        If wCzyAktulaizowacCeneZakupu = True Then
                            ' Only price number 1 is changed, and only when the registry option is
                            ' on and the price is non-zero. A zero price leaves the stored price
                            ' as it is.
                            If ___Towar_Class.Cena <> 0 Then
                                Dim wCeny = mTowar.Ceny
                                Dim wCena As CenaClass = wCeny.Item(" TwC_TwCNumer = 1 ")
                                wCena.Wartosc = ___Towar_Class.Cena
                            End If
                        End If

                        For wIndex As Integer = 0 To ___Towar_Class.Atrybuty.Length - 1
                            Dim DefAtrybut As DefAtrybut
                            Dim wATR As CDNTwrb1.TwrAtrybutClass
                            ' A new CDN.DefAtrybuty collection is created for each attribute and
                            ' looked up by code. Format 5 marks a binary definition, the same as
                            ' in the photo-attribute query above.
                            DefAtrybut = JK_OPT_Sesja.CreateObject("CDN.DefAtrybuty").Item(" DeA_Kod = '" & (___Towar_Class.Atrybuty(wIndex).Kod & "").Replace("'", "''") & "' ")
                            If DefAtrybut.Format <> 5 Then
                                'Atrybut zwykły
                                Form_Status_Dodaj_Opis("#SDodaję atrybut: " & ___Towar_Class.Atrybuty(wIndex).Kod & " : " & ___Towar_Class.Atrybuty(wIndex).Wartosc, False, "", False, False)
                                ' Each plain attribute is added as a new attribute row on the
                                ' product, holding the definition ID and the value.
                                wATR = mTowar.Atrybuty.AddNew
                                wATR.DeAID = DefAtrybut.ID
                                wATR.Wartosc = ___Towar_Class.Atrybuty(wIndex).Wartosc
                            Else
                                '===========================================================
                                'Atrybut binarny
                                '===========================================================
                                Dim Czesci_Linku() As String
                                Select Case Zapisuj_Dane_Binarne_Jako
                                    Case "Atrybut"
                                        Form_Status_Dodaj_Opis("#SDodaję atrybut: " & ___Towar_Class.Atrybuty(wIndex).Kod, False, "", False, False)
                                    Case "Link na dysku"
                                        Form_Status_Dodaj_Opis("#SDodaję link na dysku: " & ___Towar_Class.Atrybuty(wIndex).Wartosc, False, "", False, False)
                                    Case "Załącznik w bazie"
                                        Form_Status_Dodaj_Opis("#SDodaję załącznik w bazie: " & ___Towar_Class.Atrybuty(wIndex).Wartosc, False, "", False, False)
                                End Select


                                ' The value is treated as a download address, and its last "/"
                                ' segment becomes the file name. For a value ending in "/a.jpg"
                                ' with product code "T1", the file is downloaded as "T1_a.jpg",
                                ' and the handlers below receive "T1_A.JPG".
                                Czesci_Linku = ___Towar_Class.Atrybuty(wIndex).Wartosc.Split("/")
                                Dim _Nazwa_Pliku_Z_Linku As String = Czesci_Linku(Czesci_Linku.Length - 1).Trim.ToUpper

                                '++++++++++++++++++++++++++++++++++++++++++++++
                                '++++++++++++++++++++++++++++++++++++++++++++++
                                System.Net.ServicePointManager.Expect100Continue = True
                                ' This setting replaces the protocol list for every later request
                                ' in the process.
                                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                                'Pobieram załącznik
                                Dim wNazwaPliku As String = ___Towar_Class.KodTowaru & "_" & Czesci_Linku(Czesci_Linku.Length - 1)
                                ' GetInvalidFileNameChars includes the path separators, so the
                                ' name must be a single file name inside _sciezka_do_foto. The
                                ' exception is caught by the item's Catch, which reports this
                                ' product and moves on.
                                If Czy_Poprawna_Nazwa_Pliku(wNazwaPliku) = False Then
                                    Throw New ArgumentException("Niepoprawna nazwa pliku: " & wNazwaPliku)
                                End If
                                Using _WebClient As New System.Net.WebClient
                                    ' The target path is a plain concatenation, so
                                    ' _sciezka_do_foto must end with a separator.
                                    _WebClient.DownloadFile(___Towar_Class.Atrybuty(wIndex).Wartosc, _sciezka_do_foto & wNazwaPliku)
                                End Using
                                '++++++++++++++++++++++++++++++++++++++++++++++
                                '++++++++++++++++++++++++++++++++++++++++++++++

                                Select Case Zapisuj_Dane_Binarne_Jako
                                    Case "Atrybut"
                                        ' The photo attribute definition is loaded again from the
                                        ' same table row found at the start. The object then
                                        ' passes to Dodaj_Atrybut_Binarny through the shared
                                        ' _ATR_Zdjecie.
                                        _ATR_Zdjecie = JK_OPT_Sesja.CreateObject("CDN.DefAtrybuty", "DeA_Typ = 1 and DeA_DeaID = " & wTabela.Rows(0).Item("DeA_DeAId") & " ")

                                        Dodaj_Atrybut_Binarny(mTowar, _sciezka_do_foto, Przedrostek_Nazwy_Pliku, ___Towar_Class.KodTowaru & "_" & _Nazwa_Pliku_Z_Linku, _czy_to_PDF)

                                    Case "Link na dysku"
                                        Dim _Obslugiwane_Rozszerzenia As String = ""
                                        Dim _Sciezka_Roboczy_Plik_ZIP As String = ""
                                        Dim wCzySciezkaWzgledna As Integer = 0
                                        Dim wOpis_Zalacznika As String = ""
                                        ' These locals start empty or zero and are passed in for
                                        ' the link handler's extra parameters.
                                        Dodaj_Link_Binarny(mTowar, _sciezka_do_foto, Przedrostek_Nazwy_Pliku, ___Towar_Class.KodTowaru & "_" & _Nazwa_Pliku_Z_Linku.Trim, _Obslugiwane_Rozszerzenia, _Sciezka_Roboczy_Plik_ZIP, wCzySciezkaWzgledna, wOpis_Zalacznika, _czy_to_PDF)

                                    Case "Załącznik w bazie"
                                        Dodaj_Zalacznik_Binarny(mTowar, _sciezka_do_foto, Przedrostek_Nazwy_Pliku, ___Towar_Class.KodTowaru & "_" & _Nazwa_Pliku_Z_Linku, _czy_to_PDF)

                                End Select

                                oo()
                            End If
                        Next

                        ' Each item is saved in its own session. A new session is opened after
                        ' each save, and after each failed item.
                        JK_OPT_Sesja.Save()
                        ' Both counters grow only after a successful Save. A failed item therefore
                        ' counts toward neither.
                        wIle_Dopisano += 1
                        _Licencja_Ile_Pozycji_DEMO += 1

                        'Zapamiętanie ID towaru
                        ___Towar_Class.TowarID = mTowar.ID

                        'Zapisanie
                        ___Towary_Class.Towary(wPair.Key) = ___Towar_Class

                        'Tworzymy sesję
                        JK_OPT_Sesja = JK_OPT_Login.CreateSession()
                        ' This line runs after the new session is opened for the next item.
                        JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
                    Catch ex As Exception
                        ' A failure is reported for this item only, and the loop moves on to the
                        ' next checked row. A new session drops what the failed item left in the
                        ' old one, so the next item's Save does not store it.
                        _Bledy_Obsluga_Komunikatow_Catch("#CBłąd zakładania towaru", ex, _Tlo_Blad, _Ikona_Blad)
                        ' The loop continues with the next checked row after a failure. No counter
                        ' changes, and the item's ID is not written back.
                        JK_OPT_Sesja = JK_OPT_Login.CreateSession()
                    End Try
                Next
                If wIle_Dopisano > 0 Then
                    ' The number of products actually saved is reported once, after the loop.
                    JK_Komunikacja_Zapisz_Zmiany_Licencja_Ile_Pozycji_DEMO(1, wIle_Dopisano)
                End If
                If IsNothing(JKDGV_Towary) = False Then
                    ' The grid is rebuilt from the collection so the IDs written back after each
                    ' save are shown.
                    JKDGV_Towary.Odswiez_DGV(___Towary_Class.Towary, False)
                End If
            End If
            If wCzyZatwierdzono = True Then
                ' This logout runs for both login paths, including when _Czy_Wiele_Towarow skipped
                ' the prompt.
                Wylogowanie(Nothing, False)
            End If
        End If

    End Sub

    Private Shared Function Czy_Poprawna_Nazwa_Pliku(pNazwa As String) As Boolean
        ' Returns False for Nothing, for an empty string, or for any character the file system
        ' does not allow in a file name.
        Return Not String.IsNullOrEmpty(pNazwa) AndAlso pNazwa.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) < 0
    End Function

    ''' <summary>
    ''' Returns one more than the highest 13-digit EAN within the registry range, taken from both
    ''' the database and the in-memory products, after passing it through JK_Generuj_EAN. When no
    ''' EAN in the range is used yet, it returns the range's start value.
    ''' </summary>
    Private Function GenerujEAN(pTowary_Class As JK_Struktury.Towary_Class) As String
        Dim wEAN As Int64 = 2000000000008
        Dim wMaxNrEAN As Int64
        Dim wPierwszy As Int64
        Dim wOstatni As Int64
        ' The registry bounds are read as text and converted to Int64. A non-numeric value raises
        ' an exception here.
        wPierwszy = Rejestr_Odczytaj("Generator EAN - wartość początkowa", False).ToString.Trim
        wOstatni = Rejestr_Odczytaj("Generator EAN - wartość końcowa", False).ToString.Trim
        ' The bounds are inclusive and compared as strings. This matches numeric order only
        ' because the length is fixed at 13.
        Dim wTabela As DataTable = Tabela_Select("max(TwE_EAN) as EAN", "cdn.TwrEan", "TwE_EAN>= '" & wPierwszy & "' and TwE_EAN<= '" & wOstatni & "' and LEN(TwE_EAN)=13", "", False, 0)

        wMaxNrEAN = 0
        For Each wTowar In pTowary_Class.Towary
            ' This assignment changes the products in the collection: each blank EAN is stored as
            ' "0".
            If IsNothing(wTowar.EAN) OrElse wTowar.EAN.Trim = "" Then wTowar.EAN = "0"

            ' Blank EANs count as 0; non-numeric EANs and EANs outside the range are ignored.
            If IsNothing(wTowar.EAN) = False AndAlso IsNumeric(wTowar.EAN) = True AndAlso CType(wTowar.EAN, Int64) >= wPierwszy AndAlso CType(wTowar.EAN, Int64) <= wOstatni AndAlso wMaxNrEAN < CType(wTowar.EAN, Int64) Then wMaxNrEAN = wTowar.EAN
        Next
        ' A NULL maximum, meaning no database EAN falls in the range, leaves the in-memory maximum
        ' unchanged.
        If wTabela.Rows.Count > 0 AndAlso Not IsDBNull(wTabela.Rows(0).Item("EAN")) AndAlso CLng(wTabela.Rows(0).Item("EAN")) > wMaxNrEAN Then
            wMaxNrEAN = wTabela.Rows(0).Item("EAN")
        End If
        If wMaxNrEAN = 0 Then
            ' No EAN of the range is used yet: the range starts with its first value.
            wEAN = wPierwszy
        Else
            ' The first 12 digits are kept and increased by one before the call to JK_Generuj_EAN.
            ' For a maximum of 2000000000015, 200000000001 becomes 200000000002.
            wEAN = CType(Mid(wMaxNrEAN.ToString, 1, 12), Int64) + 1
            wEAN = JK_Generuj_EAN(wEAN)
        End If
        ' The Int64 value is converted to String on return.
        Return wEAN
    End Function

End Class
