' Stores product image or PDF files as binary records through the CDNTwrb1 object model and
' attaches them to a product, either as a link attachment or as a picture attribute plus an
' attachment. Both methods choose the file to store the same way: the original, or a resized or
' size-reduced copy in _Folder_tymczasowy_foto when compression is enabled, licensed and the image
' qualifies. The binary record is created and saved in its own session from JK_OPT_Login, and its
' ID is then written into the attachment, and for attributes into the attribute, added to the
' product object passed in. Progress, skips and errors are reported through
' Form_Status_Dodaj_Opis; exceptions are caught and logged rather than thrown. The compression
' settings, the temp folder, _ATR_Zdjecie and Atrybut1 are state held outside these methods.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports JK_Bibliotekax_4.Module_Form_Status
Imports JK_Bibliotekax_4.JK_CFG
Imports JK_Bibliotekax_4.JK_Module_JSON
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.JK_RegEx
Imports System.Net.WebRequestMethods
Imports JK_Bibliotekax_4.Module_JK_Tekst
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.Module_JK_Licencja
Imports JK_Bibliotekax_4.JK_Module_Optima
Imports JK_Bibliotekax_4.JK_Form_KomprsjaZdjec_Module
Imports JK_Bibliotekax_4.JK_Reduktor_Pamieci


Partial Public Class Form31
    Inherits JK_Bibliotekax_4.Form_Pusta





    ''' <summary>
    ''' Adds the file as a link attachment of the product, reusing a stored binary record with the
    ''' same prefixed name when one exists and storing a new one otherwise. Nothing is added when an
    ''' attachment with that name is already on the product. The tag parameters are copied onto the
    ''' attachment as given, and _czy_to_PDF bypasses all compression.
    ''' </summary>
    Private Sub Dodaj_Link_Binarny(ByRef _Towar_CDNTwrb1_ITowar As CDNTwrb1.ITowar, _sciezka_do_foto As String, _prefiks_nazwy_foto As String, _nazwa_foto As String, _TagLink As String, _TagAlt As String, _TagRel As Integer, _TagTitle As String, _czy_to_PDF As Boolean)


        '***************
        'Dodawanie zdjęcia
        Try

            ' These come either from an existing binary record found by name or from the newly
            ' saved one; they feed the link's DABID and its shop-export flag.
            Dim DABID As Integer = 0
            Dim DAB_Rozmiar As Integer = 0


            ' The innermost handler catches every exception from the body below, so these two
            ' outer handlers only see one raised while that handler builds its own message, for
            ' example when reading Kod from the product.
            Try

                Try

                    ' Both flags start True and are only cleared by the lookups below: a missing
                    ' link clears the first, a missing binary record clears the second. Both False
                    ' means a new binary record is stored.
                    Dim ex_czy_dodano_link As Boolean = True
                    Dim ex_plik_dodany_y_n As Boolean = True ' True jeśli plik już został dodany
                    Dim Zalaczniki_O_Nazwie As Object
                    Dim Stream1 As System.IO.FileStream = Nothing


                    ' Quotes in the file name are doubled so the filter literal stays intact, e.g.
                    ' O'Neil.jpg becomes O''Neil.jpg.
                    Try
                        'Jeżeli załącznik o tej nazwie nie istnieje, zwracany jest błąd.

                        Zalaczniki_O_Nazwie = _Towar_CDNTwrb1_ITowar.Zalaczniki _
                                ("DBL_NazwaPliku = '" & Replace(_prefiks_nazwy_foto & _nazwa_foto, "'", "''") & "'")

                    Catch ex As Exception
                        'Błąd: w Odniesieniu do towaru do atrybutu nie jest dodane zdjęcie.
                        ex_czy_dodano_link = False

                        ' Reached only when the attachment lookup threw: a binary record already
                        ' stored under the same prefixed name is reused through its ID and
                        ' RozmiarWartosci instead of storing the file again.
                        Try
                            Dim DaneBinarne As CDNTwrb1.DanaBinarna
                            DaneBinarne = _Towar_CDNTwrb1_ITowar.Session.CreateObject("CDN.DaneBinarne").item("DAB_NazwaPliku = '" & Replace(_prefiks_nazwy_foto & _nazwa_foto, "'", "''") & "'")
                            DABID = DaneBinarne.ID
                            DAB_Rozmiar = DaneBinarne.RozmiarWartosci

                        Catch ex3 As Exception
                            'Blad: plik nie jest dodany. 
                            ex_plik_dodany_y_n = False
                        End Try
                    End Try


                    ' An existing link ends the work with only a log line; no binary record is
                    ' created or changed.
                    If ex_czy_dodano_link = True Then

                        Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia (jest już dodane): " & _sciezka_do_foto & _prefiks_nazwy_foto & _nazwa_foto, False, "", False, False)

                    Else

                        ' Skipped when an existing binary record was found; then only the link
                        ' below is created, pointing at that record.
                        If ex_plik_dodany_y_n = False Then

                            If _czy_to_PDF = False Then

                                ' Without a licence number of at least 1, compression is switched
                                ' off: the parameter is saved as 0 and the flag cleared, so later
                                ' calls take the plain branch while the flag stays False. This
                                ' call stores the original file.
                                If KompresujZdjecia = True And Module_JK_Licencja._Licencja_WersjaNr < 1 Then
                                    Form_Status_Dodaj_Opis("#C      Kompresja zdjęć jest dostępna od wersji PLUS 1. Ty posiadasz wersję STANDARD." & vbNewLine & "Wyłączam kompresję zdjęć!", False, "", False, False)
                                    JK_CFG_Parametr_Zapisz_Wartosc("JK_Form_KomprsjaZdjec_", "0", "", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Tekst, Nothing, Nothing)
                                    KompresujZdjecia = False

                                    Stream1 = New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open)

                                ElseIf KompresujZdjecia = True And Module_JK_Licencja._Licencja_WersjaNr >= 1 Then

                                    ' Resizing by dimensions: with ObaWymiary both sides must
                                    ' exceed the limits, with JedenWymiar one is enough. Example:
                                    ' limits 800 x 600 and an image of 1000 x 500 qualify only
                                    ' under JedenWymiar. The name must also end in .JPG, .PNG or
                                    ' .BMP in any letter case.
                                    If Kompresja_Wymiary = True Then
                                        'Sprawdzanie wielkości pliku.

                                        Dim _Bitmapa As Drawing.Image
                                        ' The file is decoded as an image before its extension is
                                        ' checked, so a file that is not an image fails here and
                                        ' ends in the error handler.
                                        _Bitmapa = New Bitmap(_sciezka_do_foto & _nazwa_foto)
                                        ' The extension is taken from the last dot, e.g.
                                        ' photo.final.jpg gives .JPG. A name without a dot makes
                                        ' InStrRev return 0, which Mid rejects, so such a file
                                        ' also ends in the error handler.
                                        Dim _format_pliku_foto As String = Mid(_nazwa_foto, InStrRev(_nazwa_foto, ".")).ToUpper

                                        If (((_Bitmapa.Width > Kompresja_Szerokosc And _Bitmapa.Height > Kompresja_Wysokosc) And Kompresja_ObaWymiary = True) _
                                                    Or ((_Bitmapa.Width > Kompresja_Szerokosc Or _Bitmapa.Height > Kompresja_Wysokosc) And Kompresja_JedenWymiar = True)) _
                                                And (_format_pliku_foto = ".JPG" Or _format_pliku_foto = ".PNG" Or _format_pliku_foto = ".BMP") = True Then
                                            'Pomniejszanie pliku zdjęcia o nowe wymiary jeżeli plik spełnia kryteria.

                                            _Bitmapa.Dispose()
                                            ' The bitmap is disposed first to release the source
                                            ' file; the resized copy is then opened from the temp
                                            ' folder under the name prefixed with an underscore.
                                            JK_Kompresuj_Zdjecie_Do_Wymiarow(_sciezka_do_foto, _nazwa_foto, _Folder_tymczasowy_foto, 0, Kompresja_Szerokosc, Kompresja_Wysokosc, Kompresja_ObaWymiaryDocelowe, Kompresja_Postep)
                                            Stream1 = New System.IO.FileStream(_Folder_tymczasowy_foto & "_" & _nazwa_foto, System.IO.FileMode.Open)
                                            JK_Redukuj_Pamiec()
                                        Else
                                            ' Images that do not qualify are stored unchanged, and
                                            ' the log shows their width and height.
                                            Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia " & _sciezka_do_foto & _nazwa_foto & " wielkość pliku:" & _Bitmapa.Width & " na " & _Bitmapa.Height, False, "", False, False)
                                            _Bitmapa.Dispose()
                                            Stream1 = New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open)
                                        End If

                                    End If

                                    ' Size reduction runs after the dimension step and measures
                                    ' the original file, not a resized copy. When it applies it
                                    ' replaces Stream1, so its copy is the one stored.
                                    If Kompresja_Waga = True Then
                                        'Sprawdzanie wielkości pliku.
                                        Dim _WielkoscPliku As Integer
                                        Dim _Plik As New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open)
                                        _WielkoscPliku = CInt(_Plik.Length)
                                        _Plik.Close()
                                        _Plik.Dispose()
                                        Dim _format_pliku_foto As String = Mid(_nazwa_foto, InStrRev(_nazwa_foto, ".")).ToUpper

                                        ' The file must exceed the target by more than the
                                        ' Kompresja_Postep percentage, e.g. a target of 200000
                                        ' bytes and 10 give 220000: a 250000-byte JPG is
                                        ' compressed, a 210000-byte one is kept.
                                        If _WielkoscPliku > CInt(Kompresja_WielkoscwBajtach * (1 + (Kompresja_Postep / 100))) _
                                            And (_format_pliku_foto = ".JPG" Or _format_pliku_foto = ".PNG" Or _format_pliku_foto = ".BMP") = True Then
                                            JK_Kompresuj_Zdjecie(_sciezka_do_foto, _nazwa_foto, _Folder_tymczasowy_foto, _WielkoscPliku, Kompresja_WielkoscwBajtach, Kompresja_Postep)
                                            Stream1 = New System.IO.FileStream(_Folder_tymczasowy_foto & "_" & _nazwa_foto, System.IO.FileMode.Open)
                                            JK_Redukuj_Pamiec()
                                        Else
                                            Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia " & _sciezka_do_foto & _nazwa_foto & " wielkość pliku:" & _WielkoscPliku, False, "", False, False)

                                            Stream1 = New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open)

                                        End If

                                    End If
                                Else
                                    ' Compression off: the original file is used.
                                    Stream1 = New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open)

                                End If

                            Else ' TYLKO PDF, bez kompresji

                                Stream1 = New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open)

                            End If


                            ' Stream1 names the file to store, the compressed copy or the original
                            ' (no stream: the original); it is closed so that the file is not held.
                            Stream1?.Close()

                            ' The binary record is built and saved in a separate session, and its
                            ' ID is read only after that save so the link below can carry it.
                            Dim Session1 As Object = JK_OPT_Login.CreateSession

                            Dim DaneBinarne_Z_Plikow_Stream1 As CDNTwrb1.DanaBinarna = Session1.CreateObject("CDN.DaneBinarne").Addnew
                            ' DodajPlik2 is given a path; when Stream1 was never opened, as with
                            ' compression on but neither the dimension nor the size step enabled,
                            ' the original path is used.
                            DaneBinarne_Z_Plikow_Stream1.DodajPlik2(If(Stream1?.Name, _sciezka_do_foto & _nazwa_foto), CDNTwrb1.KompresjaPlikuEnum.cKpDomyslnie)
                            DaneBinarne_Z_Plikow_Stream1.MagazynDanych = 1
                            DaneBinarne_Z_Plikow_Stream1.Nazwa = _prefiks_nazwy_foto & _nazwa_foto
                            DaneBinarne_Z_Plikow_Stream1.NazwaPliku = _prefiks_nazwy_foto & _nazwa_foto
                            ' Sciezka records the original path even when a compressed copy was
                            ' stored.
                            DaneBinarne_Z_Plikow_Stream1.Sciezka = _sciezka_do_foto & _nazwa_foto
                            DAB_Rozmiar = DaneBinarne_Z_Plikow_Stream1.Rozmiar

                            Session1.save
                            DABID = DaneBinarne_Z_Plikow_Stream1.ID

                            oo()
                        End If

                        ' The link carries only the DABID of the stored record (WBazie 0,
                        ' BinaryLink mode). It is only added to the product's collection; this
                        ' method does not save the product.
                        Dim ZalacznikTowaru As CDNTwrb1.DaneBinarneLinkClass

                        'Dodaj plik do Optimy
                        ZalacznikTowaru = _Towar_CDNTwrb1_ITowar.Zalaczniki.AddNew
                        ' The attachment path joins folder, prefix and name, whereas the binary
                        ' record stores folder and bare name.
                        ZalacznikTowaru.Sciezka = _sciezka_do_foto & _prefiks_nazwy_foto & _nazwa_foto
                        ZalacznikTowaru.LocalFileName = _prefiks_nazwy_foto & _nazwa_foto
                        ZalacznikTowaru.NazwaPliku = _prefiks_nazwy_foto & _nazwa_foto
                        ZalacznikTowaru.WBazie = 0
                        ZalacznikTowaru.FileMode = CDNTwrb1.TCdnPlikMode.cPlikMode_BinaryLink
                        ZalacznikTowaru.Typ = CDNTwrb1.TTwrZalacznikTyp.cTwrZalacznikTypInfo
                        ZalacznikTowaru.DABID = DABID
                        ZalacznikTowaru.TagLink = _TagLink
                        ZalacznikTowaru.TagAlt = _TagAlt
                        ZalacznikTowaru.TagRel = _TagRel 'Kolejność zdjęcia
                        ZalacznikTowaru.TagTitle = _TagTitle
                        ' Records over 500000 bytes are not exported to the shop, e.g. 600000
                        ' bytes give ESklep 0. The size is RozmiarWartosci for a reused record and
                        ' Rozmiar for a new one.
                        ZalacznikTowaru.ESklep = IIf(DAB_Rozmiar > 500000, 0, 1) 'Eksportuj do sklepu


                        Form_Status_Dodaj_Opis("     Dodano zdjęcie: " & _sciezka_do_foto & _nazwa_foto, False, "", False, False)
                    End If

                    oo()

                Catch ex As Exception
                    ' Any failure in lookup, compression or storage ends here, logged with the
                    ' product code and catalogue number; the method then returns normally.
                    Form_Status_Dodaj_Opis("#C     Towar: " & _Towar_CDNTwrb1_ITowar.Kod & " (nr.kat => " & _Towar_CDNTwrb1_ITowar.NumerKat & ") - Błąd pobierania zdjęcia! " & _sciezka_do_foto & _nazwa_foto & vbNewLine & vbNewLine & ex.Message, False, "", False, False)
                End Try

            Catch ex As Exception
                Form_Status_Dodaj_Opis("#C     Błąd dodawania danej binarnej atrybutu ! " & vbNewLine & vbNewLine & ex.Message, False, "", False, False)
            End Try

        Catch ex As Exception
            Form_Status_Dodaj_Opis("#C     Błąd dodawania atrybutu ! " & vbNewLine & vbNewLine & ex.Message, False, "", False, False)
        End Try

    End Sub


    ''' <summary>
    ''' Adds the file as a picture attribute of the product plus a binary attachment, only when the
    ''' _ATR_Zdjecie definition has format 5. Unlike Dodaj_Link_Binarny it never reuses a stored
    ''' binary record: each call that passes the duplicate check stores a new one. Atrybut1 is left
    ''' pointing at the attribute added here.
    ''' </summary>
    Private Sub Dodaj_Atrybut_Binarny(ByRef _Towar_CDNTwrb1_ITowar As CDNTwrb1.ITowar, _sciezka_do_foto As String, _prefiks_nazwy_foto As String, _nazwa_foto As String, _czy_to_PDF As Boolean)
        Try

            'Sprawdź czy format jest 5 (Obrazek)
            If _ATR_Zdjecie.Format = 5 Then

                '******************************
                'Sprawdź czy plik nie został doadny jeżeli był dodany jako Obrazek, a  nie załącznik
                Dim Zdjecia_Atrybutu As DataTable
                ' The duplicate check queries the database directly: it looks for a binary record
                ' tied to this attribute definition and product whose file name or name equals the
                ' prefixed name, with quotes doubled as in the link method.
                Zdjecia_Atrybutu = Tabela_Select("DAB_DABID", "CDN.DaneBinarne INNER JOIN CDN.TwrAtrybuty ON CDN.DaneBinarne.DAB_DABID = CDN.TwrAtrybuty.TwA_DABID", "TwA_DeAId = " & _ATR_Zdjecie.id & " and TwA_TwrId = " & _Towar_CDNTwrb1_ITowar.ID & " and (DAB_NazwaPliku = '" & Replace(_prefiks_nazwy_foto & _nazwa_foto, "'", "''") & "' or DAB_Nazwa = '" & Replace(_prefiks_nazwy_foto & _nazwa_foto, "'", "''") & "')", "", False, 0)
                If Zdjecia_Atrybutu.Rows.Count > 0 Then

                    Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia " & _sciezka_do_foto & _prefiks_nazwy_foto & _nazwa_foto & " ; plik już dodany jako atrybut.", False, "", False, False)
                    ' Exit Try leaves the outermost Try, so nothing is added and the closing DABID
                    ' assignment is skipped as well.
                    Exit Try
                End If
                '******************************


                'Dodawanie atrybutu
                Atrybut1 = _Towar_CDNTwrb1_ITowar.Atrybuty.AddNew 'dodanie do Optimy nowego atrybutu
                ' The attribute is added before the file is stored, so it exists on the product
                ' even if storing fails below.
                Atrybut1.DefAtrybut = _ATR_Zdjecie
                Atrybut1.ESklep = 1


                Dim DaneBinarne_Z_Plikow_Stream_AT As CDNTwrb1.DanaBinarna
                Dim Stream1 As System.IO.FileStream = Nothing

                Dim DAB_Rozmiar_Foto As Integer = 0
                Dim DABID_Foto As Integer = 0


                'Dodawanie zdjęcia
                Try

                    Try


                        If _czy_to_PDF = False Then

                            ' The stored file is chosen exactly as in Dodaj_Link_Binarny: licence
                            ' check, optional resizing, then optional size reduction, with PDFs
                            ' always stored as they are.
                            If KompresujZdjecia = True And Module_JK_Licencja._Licencja_WersjaNr < 1 Then
                                Form_Status_Dodaj_Opis("#C      Kompresja zdjęć jest dostępna od wersji PLUS 1. Ty posiadasz wersję STANDARD." & vbNewLine & "Wyłączam kompresję zdjęć!", False, "", False, False)
                                JK_CFG_Parametr_Zapisz_Wartosc("JK_Form_KomprsjaZdjec_", "0", "", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Tekst, Nothing, Nothing)
                                KompresujZdjecia = False

                                Stream1 = New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open)

                            ElseIf KompresujZdjecia = True And Module_JK_Licencja._Licencja_WersjaNr >= 1 Then

                                If Kompresja_Wymiary = True Then
                                    'Sprawdzanie wielkości pliku.

                                    Dim _Bitmapa As Drawing.Image
                                    _Bitmapa = New Bitmap(_sciezka_do_foto & _nazwa_foto)
                                    Dim _format_pliku_foto As String = Mid(_nazwa_foto, InStrRev(_nazwa_foto, ".")).ToUpper

                                    If (((_Bitmapa.Width > Kompresja_Szerokosc And _Bitmapa.Height > Kompresja_Wysokosc) And Kompresja_ObaWymiary = True) _
                                                Or ((_Bitmapa.Width > Kompresja_Szerokosc Or _Bitmapa.Height > Kompresja_Wysokosc) And Kompresja_JedenWymiar = True)) _
                                            And (_format_pliku_foto = ".JPG" Or _format_pliku_foto = ".PNG" Or _format_pliku_foto = ".BMP") = True Then
                                        'Pomniejszanie pliku zdjęcia o nowe wymiary jeżeli plik spełnia kryteria.

                                        _Bitmapa.Dispose()
                                        JK_Kompresuj_Zdjecie_Do_Wymiarow(_sciezka_do_foto, _nazwa_foto, _Folder_tymczasowy_foto, 0, Kompresja_Szerokosc, Kompresja_Wysokosc, Kompresja_ObaWymiaryDocelowe, Kompresja_Postep)
                                        Stream1 = New System.IO.FileStream(_Folder_tymczasowy_foto & "_" & _nazwa_foto, System.IO.FileMode.Open)
                                        JK_Redukuj_Pamiec()
                                    Else
                                        Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia " & _sciezka_do_foto & _nazwa_foto & " wielkość pliku:" & _Bitmapa.Width & " na " & _Bitmapa.Height, False, "", False, False)
                                        _Bitmapa.Dispose()
                                        Stream1 = New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open)
                                    End If
                                End If

                                If Kompresja_Waga = True Then
                                    'Sprawdzanie wielkości pliku.
                                    Dim _WielkoscPliku As Integer
                                    Dim _Plik As New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open)
                                    _WielkoscPliku = CInt(_Plik.Length)
                                    _Plik.Close()
                                    _Plik.Dispose()
                                    Dim _format_pliku_foto As String = Mid(_nazwa_foto, InStrRev(_nazwa_foto, ".")).ToUpper

                                    If _WielkoscPliku > CInt(Kompresja_WielkoscwBajtach * (1 + (Kompresja_Postep / 100))) _
                                        And (_format_pliku_foto = ".JPG" Or _format_pliku_foto = ".PNG" Or _format_pliku_foto = ".BMP") = True Then
                                        JK_Kompresuj_Zdjecie(_sciezka_do_foto, _nazwa_foto, _Folder_tymczasowy_foto, _WielkoscPliku, Kompresja_WielkoscwBajtach, Kompresja_Postep)
                                        Stream1 = New System.IO.FileStream(_Folder_tymczasowy_foto & "_" & _nazwa_foto, System.IO.FileMode.Open)
                                        JK_Redukuj_Pamiec()
                                    Else
                                        Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia " & _sciezka_do_foto & _nazwa_foto & " wielkość pliku:" & _WielkoscPliku, False, "", False, False)

                                        Stream1 = New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open)

                                    End If
                                End If

                            Else
                                Stream1 = New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open)
                            End If

                        Else ' TYLKO PDF, bez kompresji

                            Stream1 = New System.IO.FileStream(_sciezka_do_foto & _nazwa_foto, System.IO.FileMode.Open)

                        End If

                        ' As in Dodaj_Link_Binarny, Stream1 names the file to store and is closed,
                        ' and the ID is read after the separate session is saved. The record is
                        ' named as the check above looks for it.
                        Stream1?.Close()
                        Dim Session_Foto As Object = JK_OPT_Login.CreateSession
                        DaneBinarne_Z_Plikow_Stream_AT = Session_Foto.CreateObject("CDN.DaneBinarne").Addnew
                        DaneBinarne_Z_Plikow_Stream_AT.DodajPlik2(If(Stream1?.Name, _sciezka_do_foto & _nazwa_foto), CDNTwrb1.KompresjaPlikuEnum.cKpDomyslnie)
                        DaneBinarne_Z_Plikow_Stream_AT.MagazynDanych = 1
                        DaneBinarne_Z_Plikow_Stream_AT.Nazwa = _prefiks_nazwy_foto & _nazwa_foto
                        DaneBinarne_Z_Plikow_Stream_AT.NazwaPliku = _prefiks_nazwy_foto & _nazwa_foto
                        DaneBinarne_Z_Plikow_Stream_AT.Sciezka = _sciezka_do_foto & _nazwa_foto
                        DAB_Rozmiar_Foto = DaneBinarne_Z_Plikow_Stream_AT.Rozmiar

                        Session_Foto.save
                        DABID_Foto = DaneBinarne_Z_Plikow_Stream_AT.ID

                        oo()

                        'Dodanie do attrybutu id zdjecia
                        Atrybut1.DABID = DABID_Foto

                        Dim ZalacznikTowaru As CDNTwrb1.DaneBinarneLinkClass


                        'Dodawanie zdjęcia do towaru
                        ZalacznikTowaru = _Towar_CDNTwrb1_ITowar.Zalaczniki.AddNew
                        ' Here the attachment holds the binary record in the database (WBazie 1,
                        ' Binary mode) and is tied to the product by TwrID; no tags are set,
                        ' unlike the link attachment.
                        ZalacznikTowaru.FileMode = CDNTwrb1.TCdnPlikMode.cPlikMode_Binary
                        ZalacznikTowaru.TwrID = _Towar_CDNTwrb1_ITowar.ID
                        ZalacznikTowaru.NazwaPliku = _prefiks_nazwy_foto & _nazwa_foto
                        ZalacznikTowaru.LocalFileName = _prefiks_nazwy_foto & _nazwa_foto
                        ZalacznikTowaru.Sciezka = _sciezka_do_foto & _prefiks_nazwy_foto & _nazwa_foto
                        ZalacznikTowaru.Typ = CDNTwrb1.TTwrZalacznikTyp.cTwrZalacznikTypInfo
                        ZalacznikTowaru.WBazie = 1
                        ZalacznikTowaru.DABID = DABID_Foto
                        ' The same 500000-byte shop-export limit as the link method, applied to
                        ' the new record's Rozmiar.
                        ZalacznikTowaru.ESklep = IIf(DAB_Rozmiar_Foto > 500000, 0, 1) 'Eksportuj do sklepu


                        Form_Status_Dodaj_Opis("     Dodano zdjęcie: " & _sciezka_do_foto & _nazwa_foto, False, "", False, False)
                    Catch ex As Exception
                        Form_Status_Dodaj_Opis("#C     Towar: " & _Towar_CDNTwrb1_ITowar.Kod & " (nr.kat => " & _Towar_CDNTwrb1_ITowar.NumerKat & ") - Błąd pobierania zdjęcia! " & _sciezka_do_foto & _nazwa_foto & vbNewLine & vbNewLine & ex.Message, False, "", False, False)
                    End Try

                Catch ex As Exception
                    ' After either handler the attribute still receives DABID_Foto below: 0 when
                    ' storing failed before the save, the new ID otherwise.
                    Form_Status_Dodaj_Opis("#C     Błąd dodawania danej binarnej atrybutu ! " & vbNewLine & vbNewLine & ex.Message, False, "", False, False)
                End Try


                'Dodanie do attrybutu id zdjecia 
                Atrybut1.DABID = DABID_Foto
            Else
                ' Any other attribute format is only logged; nothing is added to the product.
                Form_Status_Dodaj_Opis("#C     Zły format atrybutu ! ", False, "", False, False)
            End If

        Catch ex As Exception
            ' Errors from the duplicate query or from adding the attribute itself end here.
            Form_Status_Dodaj_Opis("#C     Błąd dodawania atrybutu ! " & vbNewLine & vbNewLine & ex.Message, False, "", False, False)
        End Try

    End Sub

End Class
