' Stores picture or PDF files as binary attachments of an item, and handles two related form
' settings. The attachment path first queries CDN.DaneBinarneLinki for a link with the same
' prefixed file name. It then picks either the original file or a compressed temporary copy, saves
' a binary-data record in a new session, and adds an attachment link that carries that record's
' ID. Compression needs license version 1 or higher; otherwise it is switched off and the setting
' is saved. A button edits and reloads the compression settings, and a checkbox saves the
' skip-existing option and filters the item grid.
Imports CDNBase

Partial Public Class Form31
    Inherits JK_Bibliotekax_4.Form_Pusta


    Private Sub Dodaj_Zalacznik_Binarny(ByRef _Towar_CDNTwrb1_ITowar As CDNTwrb1.ITowar,
                                        _sciezka_do_foto As String, _prefiks_nazwy_foto As String, _nazwa_foto As String,
                                        _czy_to_PDF As Boolean)
        Dim Dt As DataTable

        Dim _ID_DB As Integer
        Dim _Rozmiar As Integer

        Try

            ' Duplicate check by item ID plus prefix and name. Single quotes are doubled so a name
            ' such as O'Neil.jpg stays a valid SQL literal.
            Dt = Tabela_Select("DBL_DBLID", "CDN.DaneBinarneLinki", "DBL_TwrID = " & _Towar_CDNTwrb1_ITowar.ID & " and (DBL_NazwaPliku = '" & (_prefiks_nazwy_foto & _nazwa_foto).Replace("'", "''") & "' )")

            ' jeżeli jest
            If Dt.Rows.Count > 0 Then
                ' A matching link means nothing is stored or linked for this file; only a skip
                ' message is logged.
                Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia " & _sciezka_do_foto & _prefiks_nazwy_foto & _nazwa_foto & " ; plik już dodany.")

            Else

                _Rozmiar = 0
                _ID_DB = 0

                Try
                    Try
                        Dim Asm As System.IO.FileStream = Nothing

                        If _czy_to_PDF = False Then

                            'Tu kompresja jeżeli jest
                            If KompresujZdjecia = True And _Licencja_WersjaNr < 1 Then
                                ' Without the license, compression is turned off both in memory
                                ' and in the saved configuration, so later files take the
                                ' uncompressed branch without repeating this message.
                                Form_Status_Dodaj_Opis("#C      Kompresja zdjęć jest dostępna od wersji PLUS 1. Ty posiadasz wersję STANDARD." & vbNewLine & "Wyłączam kompresję zdjęć!")
                                JK_CFG_Parametr_Zapisz_Wartosc("JK_Form_KomprsjaZdjec_", "0")
                                KompresujZdjecia = False
                                Asm = New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open) ' Bez kompresji

                            ElseIf KompresujZdjecia = True And _Licencja_WersjaNr >= 1 Then
                                If Kompresja_Wymiary = True Then
                                    ' The bitmap is loaded only to read its size, and it is
                                    ' disposed on both branches before the file is reopened as a
                                    ' stream.
                                    Dim _FotoWejsciowe1 As System.Drawing.Image = New System.Drawing.Bitmap(_sciezka_do_foto & _nazwa_foto)
                                    Dim _Rozszerzenie_U As String
                                    ' The extension is taken from the last dot and upper-cased. A
                                    ' name without a dot gives a start of 0, Mid raises an
                                    ' exception, and the inner handler logs it.
                                    _Rozszerzenie_U = Mid(_nazwa_foto, InStrRev(_nazwa_foto, ".")).ToUpper

                                    ' VB gives And precedence over Or. With limits of 800x600, a
                                    ' 1000x500 image qualifies only when the one-dimension mode is
                                    ' on, because its height does not exceed 600. A 1000x700 image
                                    ' also qualifies in both-dimensions mode. Only JPG, PNG and
                                    ' BMP are resized.
                                    If ((_FotoWejsciowe1.Width > Kompresja_Szerokosc And _FotoWejsciowe1.Height > Kompresja_Wysokosc And Kompresja_ObaWymiary) Or
                                    (_FotoWejsciowe1.Width > Kompresja_Szerokosc Or _FotoWejsciowe1.Height > Kompresja_Wysokosc) And Kompresja_JedenWymiar = True) And
                                       (_Rozszerzenie_U = ".JPG" Or _Rozszerzenie_U = ".PNG" Or _Rozszerzenie_U = ".BMP") Then

                                        _FotoWejsciowe1.Dispose()
                                        ' The helper writes the resized copy into the temporary
                                        ' folder under the original name prefixed with "_", which
                                        ' is the path opened next.
                                        JK_Kompresuj_Zdjecie_Do_Wymiarow(_sciezka_do_foto, _nazwa_foto, _Folder_tymczasowy_foto, 0,
                                                                         Kompresja_Szerokosc, Kompresja_Wysokosc, Kompresja_ObaWymiaryDocelowe, Kompresja_Postep)
                                        Asm = New System.IO.FileStream(_Folder_tymczasowy_foto & "_" & _nazwa_foto, System.IO.FileMode.Open) ' Z kompresją teporalną
                                        JK_Redukuj_Pamiec()
                                    Else
                                        Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia " & _sciezka_do_foto & _nazwa_foto & " wielkość pliku:" & _FotoWejsciowe1.Width & " na " & _FotoWejsciowe1.Height)
                                        _FotoWejsciowe1.Dispose()
                                        Asm = New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open)
                                    End If

                                End If
                                If Kompresja_Waga = True Then
                                    ' The size is read from the original file, even if a resized
                                    ' copy was produced above.
                                    Dim File_test As New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open)
                                    Dim _Wielkosc_Zdjecia As Integer
                                    _Wielkosc_Zdjecia = File_test.Length
                                    File_test.Close()
                                    File_test.Dispose()
                                    Dim _Rozszerzenie_U As String
                                    _Rozszerzenie_U = Mid(_nazwa_foto, InStrRev(_nazwa_foto, ".")).ToUpper

                                    ' The limit gets a tolerance of Kompresja_Postep percent. With
                                    ' 200000 bytes and 10, the limit is 220000, so a 250000-byte
                                    ' JPG is compressed and a 210000-byte one is stored as it is.
                                    If _Wielkosc_Zdjecia > CInt(Kompresja_WielkoscwBajtach * (1 + Kompresja_Postep / 100)) And
                                (_Rozszerzenie_U = ".JPG" Or _Rozszerzenie_U = ".PNG" Or _Rozszerzenie_U = ".BMP") Then
                                        ' The current size and the target size are passed so that
                                        ' the helper can write a reduced copy to the same
                                        ' "_"-prefixed temporary path.
                                        JK_Kompresuj_Zdjecie(_sciezka_do_foto, _nazwa_foto, _Folder_tymczasowy_foto, _Wielkosc_Zdjecia,
                                                             Kompresja_WielkoscwBajtach, Kompresja_Postep)
                                        Asm = New System.IO.FileStream(_Folder_tymczasowy_foto & "_" & _nazwa_foto, System.IO.FileMode.Open) ' Z kompresją teporalną
                                        JK_Redukuj_Pamiec()
                                    Else
                                        Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia " & _sciezka_do_foto & _nazwa_foto & " wielkość pliku:" & _Wielkosc_Zdjecia)
                                        Asm = New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open)
                                    End If

                                End If

                            Else
                                Asm = New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open) ' Bez kompresji
                            End If

                        Else
                            ' PDFs are never compressed and are always read from the original
                            ' path.
                            Asm = New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open)
                        End If

                        ' **************************************************
                        ' załącznik do Towaru
                        '*************************************************
                        ' Asm names the file to store, the compressed copy or the original (no
                        ' stream: the original); it is closed so that the file is not held.
                        Asm?.Close()
                        ' Each attachment gets its own session, so the save below commits only
                        ' this binary record.
                        Dim Session_Foto As Object = JK_OPT_Login.CreateSession
                        Dim DanaBinarna1 As CDNTwrb1.DanaBinarna = Session_Foto.CreateObject("CDN.DaneBinarne").Addnew

                        'W pliku powinna być ścieżka do pliku z danymi binarnymi
                        DanaBinarna1.DodajPlik2(If(Asm?.Name, _sciezka_do_foto & _nazwa_foto), CDNTwrb1.KompresjaPlikuEnum.KompresjaPliku_Brak)

                        DanaBinarna1.MagazynDanych = 1 'Optima.Login.MagazynDanychType.MagazynDanych_Optima
                        DanaBinarna1.Nazwa = _nazwa_foto
                        DanaBinarna1.NazwaPliku = _nazwa_foto
                        DanaBinarna1.Sciezka = _sciezka_do_foto & _nazwa_foto

                        ' The size is read before saving and later decides the ESklep flag.
                        _Rozmiar = DanaBinarna1.Rozmiar

                        ' The save must come before reading ID, since the link below needs the
                        ' stored record's ID in DABID.
                        Session_Foto.save()
                        _ID_DB = DanaBinarna1.ID

                        oo()

                        ' **************************************************
                        ' załącznik do Towaru
                        '*************************************************

                        Dim Towar_Zalacznik As CDNTwrb1.DaneBinarneLinkClass = _Towar_CDNTwrb1_ITowar.Zalaczniki.AddNew()

                        ' The link is added to the item's Zalaczniki collection and is marked as
                        ' held in the database (WBazie = 1). Its name and path use the prefixed
                        ' file name, which is what the duplicate check at the top searches for.
                        Towar_Zalacznik.FileMode = CDNTwrb1.TCdnPlikMode.cPlikMode_Binary
                        Towar_Zalacznik.TwrID = _Towar_CDNTwrb1_ITowar.ID
                        Towar_Zalacznik.NazwaPliku = _prefiks_nazwy_foto & _nazwa_foto
                        Towar_Zalacznik.LocalFileName = _prefiks_nazwy_foto & _nazwa_foto
                        Towar_Zalacznik.Sciezka = _sciezka_do_foto & _prefiks_nazwy_foto & _nazwa_foto
                        Towar_Zalacznik.Typ = CDNTwrb1.TTwrZalacznikTyp.cTwrZalacznikTypInfo
                        Towar_Zalacznik.WBazie = 1
                        Towar_Zalacznik.DABID = _ID_DB
                        ' Files over 500000 bytes get ESklep 0; for example, 600000 bytes gives 0
                        ' and 300000 gives 1.
                        Towar_Zalacznik.ESklep = IIf(_Rozmiar > 500000, 0, 1)

                        Form_Status_Dodaj_Opis("     Dodano zdjęcie: " & _sciezka_do_foto & _nazwa_foto)

                    Catch ExK As Exception
                        ' File, compression and session errors are caught here with the item code
                        ' and catalogue number, so one bad file only logs a message.
                        Form_Status_Dodaj_Opis("#C     Towar: " & _Towar_CDNTwrb1_ITowar.Kod & " (nr.kat => " & _Towar_CDNTwrb1_ITowar.NumerKat & ") - Błąd pobierania zdjęcia! " & _sciezka_do_foto & _nazwa_foto &
                               vbNewLine & vbNewLine & ExK.Message)
                    End Try

                Catch Ex2 As Exception
                    Form_Status_Dodaj_Opis("#C     Błąd dodawania danej binarnej atrybutu ! " & vbNewLine & vbNewLine & Ex2.Message)
                End Try

            End If

        Catch Ex1 As Exception
            ' This outer handler mainly catches a failure of the duplicate-check query.
            Form_Status_Dodaj_Opis("#C     Błąd dodawania atrybutu ! " & vbNewLine & vbNewLine & Ex1.Message)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' The dialog is offered only from license version 1. After it closes,
    ''' Odczytaj_Ustawienia_Zdjec reloads the settings so that the next attachment uses the new
    ''' compression values.
    ''' </summary>
    Private Sub Button_KNF_Kompresja_Zdjec_Click(sender As Object, e As EventArgs) Handles Button_KNF_Kompresja_Zdjec.Click

        If _Licencja_WersjaNr >= 1 Then
            Dim Form_Konfiguracja_Komresji_Zdjec1 = New JK_Bibliotekax_4.JK_Form_KomprsjaZdjec
            Form_Konfiguracja_Komresji_Zdjec1.TSSL_Label_Tytul.Text = "Konfiguracja kompresji zdjęć"
            Form_Konfiguracja_Komresji_Zdjec1.ShowDialog(Me)
            Form_Konfiguracja_Komresji_Zdjec1.Dispose()
            Odczytaj_Ustawienia_Zdjec()
        Else
            JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo._Kolor_Niebieski, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Ikona_Uwaga,
                         "", "||Kompresja zdjęć jest dostępna od wersji PLUS 1||Ty posiadasz wersję STANDARD.")
        End If

    End Sub
#Region "Ustawienia - Związane z checkboxami lub z wyborem formatu"

#End Region
#Region "Pomijaj pliki istniejące w Optimie"
    Private Sub JK_CheckBox_Pomijaj_W_Optimie_Checked_Event(e As EventArgs) Handles JK_CheckBox_Pomijaj_W_Optimie.Checked_Event


        ' While the form is loading, checking the box programmatically must not overwrite the
        ' saved value or refresh the grid, so nothing happens.
        If _load = True Then

        Else
            ' The setting is stored per file type index, for example "Pomijaj istniejące w
            ' Optimie_0", and per company selected in the multi-company list.
            JK_CFG_Parametr_Zapisz_Wartosc("Pomijaj istniejące w Optimie_" & ComboBox_TypPliku.SelectedIndex, IIf(JK_CheckBox_Pomijaj_W_Optimie.Checked = True, "1", "0"), TSCB_Wielofirmowosc.SelectedItem.value)

            ' The grid may not exist yet, in which case only the setting is saved.
            If IsNothing(JKDGV_Towary) = False Then
                If JK_CheckBox_Pomijaj_W_Optimie.Checked = True Then
                    ' When the box is checked, only rows with TowarID zero or negative are kept;
                    ' clearing it removes the filter.
                    JKDGV_Towary.DataSource_Where = " TowarID <= 0 "
                Else
                    JKDGV_Towary.DataSource_Where = ""
                End If

                ' Reloads the grid from ___Towary_Class.Towary so that the new DataSource_Where
                ' takes effect at once.
                JKDGV_Towary.Odswiez_DGV(___Towary_Class.Towary)
            End If

        End If

    End Sub

#End Region

End Class
