Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.JK_Funkcje_WSPOLNE


Public Module JK_Module_Towary

    ''' <summary>
    ''' Each loader replaces the Towary array of this object, so it must already be assigned before
    ''' any loader runs.
    ''' </summary>
    Public ___Towary_Class As JK_Struktury.Towary_Class
    Public ___Towar_Class As JK_Struktury.Towary_Class.Towar_Class

    Public Domyslna_JM As String

    Dim czy_blad As Boolean = False

    ''' <summary>
    ''' Wczytaj___XLS opens the file named by this dialog's FileName, so a file must be chosen here
    ''' before any Excel loader is called.
    ''' </summary>
    Public pOpenFileDialog As New OpenFileDialog

    'B2w Excel --------------------------------------------------------------------------------
    Public Function Fensavan_XLS(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean

        ' Entries are separated by ^, each pairing a column header with a product field as
        ' header~field, e.g. NAZWA (Ogólne-Nazwa)~Twr_Nazwa.
        Dim sMapowanie As String = "SGT (Ogólne-Kod)~Twr_Kod^S/T (Dodatkowe-Opis)~Twr_Opis^" & _
                                "SPINACZ ZAMIENNIKÓW (Atrybuty-Spinacz-Wartość)~Atr_Spinacz^" & _
                                "NAZWA (Ogólne-Nazwa)~Twr_Nazwa^PN (Dodatkowe-Kod u dostawcy)~Twr_KodDostawcy^" & _
                                "GRUPA (Ogólne-Grupa)~Twr_Grupa^JEDNOSTKA (Ogólne-Jedn. Podstawowa)~Twr_JM"

        ' Czy_Test is passed on unchanged and defaults to False, so callers must opt in to test
        ' mode.
        Return Wczytaj___XLS("Wydania3", sMapowanie, Czy_Test)

    End Function

    'Silva Excel ------------------------------------------------------------------------------
    Public Function Silva_XLS(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean

        ' The same header~field pairs as Fensavan_XLS, read from the first sheet.
        Dim sMapowanie As String = "INDEKS~Twr_Kod^NAZWA~Twr_Nazwa^EAN~Twr_EAN^JM~Twr_JM^CENA~Twr_Cena^VAT~Twr_Stawka"

        ' An empty sheet name makes Wczytaj___XLS read the first sheet, whatever its name.
        Return Wczytaj___XLS("", sMapowanie, Czy_Test)

    End Function

    'PROCERA XML ------------------------------------------------------------------------------
    ' <Towary><Towar><KodTowaru/>...<Atrybut Kod="...">value</Atrybut></Towar></Towary>
    Public Function PROCERA_XML(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean

        Dim xDoc As New System.Xml.XmlDocument
        ' In test mode, malformed XML returns False instead of throwing, so a caller can try this
        ' format and then fall back to another.
        Try
            xDoc.LoadXml(dok)
        Catch ex As System.Xml.XmlException
            If Czy_Test Then Return False
            Throw
        End Try

        ' A well-formed document whose root is not <Towary> is rejected in the same way: False in
        ' test mode, an exception otherwise.
        If IsNothing(xDoc.DocumentElement) OrElse xDoc.DocumentElement.Name <> "Towary" Then
            If Czy_Test Then Return False
            Throw New Exception("Plik nie jest w formacie PROCERA_XML (brak elementu <Towary>).")
        End If

        Dim wTowary As New List(Of JK_Struktury.Towary_Class.Towar_Class)
        ' SelectNodes("Towar") matches only direct children of <Towary>, so <Towar> elements
        ' nested deeper are not read.
        For Each xTowar As System.Xml.XmlElement In xDoc.DocumentElement.SelectNodes("Towar")
            Dim wTowar As JK_Struktury.Towary_Class.Towar_Class = Nowy_Towar()
            Dim wAtrybuty As New List(Of JK_Struktury.Atrybuty_Class.Atrybut_Class)
            ' OfType skips text and comment nodes, and element names not listed below are ignored.
            ' If an element repeats, the last one wins, except Atrybut, which accumulates.
            For Each xPole As System.Xml.XmlElement In xTowar.ChildNodes.OfType(Of System.Xml.XmlElement)()
                Select Case xPole.Name
                    Case "KodTowaru" : wTowar.KodTowaru = xPole.InnerText.Trim
                    Case "Nazwa" : wTowar.Nazwa = xPole.InnerText.Trim
                    Case "Opis" : wTowar.Opis = xPole.InnerText.Trim
                    Case "EAN" : wTowar.EAN = xPole.InnerText.Trim
                    Case "NrKatalogowy" : wTowar.NrKatalogowy = xPole.InnerText.Trim
                    Case "KodDostawcy" : wTowar.KodDostawcy = xPole.InnerText.Trim
                    Case "JM" : wTowar.JM = xPole.InnerText.Trim
                    Case "GTU" : wTowar.GTU = xPole.InnerText.Trim
                    Case "StawkaVAT" : Ustaw_StawkeVAT(wTowar, xPole.InnerText)
                    ' Invariant culture means "12.50" parses but "12,50" throws FormatException,
                    ' and it throws even in test mode.
                    Case "Cena" : wTowar.Cena = Decimal.Parse(xPole.InnerText.Trim, Globalization.CultureInfo.InvariantCulture)
                    Case "Atrybut"
                        ' An <Atrybut> without a Kod attribute gets an empty Kod, because
                        ' GetAttribute returns an empty string when the attribute is missing.
                        wAtrybuty.Add(New JK_Struktury.Atrybuty_Class.Atrybut_Class With {.Kod = xPole.GetAttribute("Kod"), .Wartosc = xPole.InnerText.Trim})
                End Select
            Next
            wTowar.Atrybuty = wAtrybuty.ToArray
            wTowary.Add(wTowar)
        Next

        ' The loaded list replaces any earlier result; it is not appended.
        ___Towary_Class.Towary = wTowary.ToArray
        Return True

    End Function

    ' Reads pOpenFileDialog.FileName (.xlsx or .xls). The first row of the sheet holds the
    ' headers, matched to the header~field pairs of sMapowanie; an empty sheet name means the
    ' first sheet.
    Public Function Wczytaj___XLS(ByVal arkusz As String, ByVal sMapowanie As String, Optional ByVal Czy_Test As Boolean = False) As Boolean

        ' Headers are matched without regard to case. An entry without exactly one ~ is skipped,
        ' and a header listed twice keeps its last field.
        Dim wPola As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each wPara As String In sMapowanie.Split("^"c)
            Dim wCzesci() As String = wPara.Split("~"c)
            If wCzesci.Length = 2 Then wPola(wCzesci(0).Trim) = wCzesci(1).Trim
        Next

        Dim wTowary As New List(Of JK_Struktury.Towary_Class.Towar_Class)
        Dim wKolumny As New Dictionary(Of Integer, String)

        Using wPlik As New System.IO.FileStream(pOpenFileDialog.FileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            ' The reader works out from the stream whether the file is .xlsx or .xls.
            Using wExcel As ExcelDataReader.IExcelDataReader = ExcelDataReader.ExcelReaderFactory.CreateReader(wPlik)

                ' Sheets are stepped through until one has exactly this name. Running out of
                ' sheets fails, returning False in test mode or throwing otherwise. The Using
                ' blocks still close the file.
                Do While arkusz <> "" AndAlso wExcel.Name <> arkusz
                    If Not wExcel.NextResult() Then
                        If Czy_Test Then Return False
                        Throw New Exception("Brak arkusza [" & arkusz & "] w pliku.")
                    End If
                Loop

                ' The header row maps column index to field. For example, a cell "nazwa" in column
                ' 2 gives wKolumny(2) = "Twr_Nazwa"; headers not in the mapping are ignored.
                If wExcel.Read() Then
                    For i As Integer = 0 To wExcel.FieldCount - 1
                        ' In VB, concatenating Nothing with "" gives "", so empty cells become
                        ' empty text instead of raising an error.
                        Dim wNaglowek As String = (wExcel.GetValue(i) & "").ToString.Trim
                        If wPola.ContainsKey(wNaglowek) Then wKolumny(i) = wPola(wNaglowek)
                    Next
                End If
                ' No recognised header means the sheet is not in this format; this also covers a
                ' sheet with no rows.
                If wKolumny.Count = 0 Then
                    If Czy_Test Then Return False
                    Throw New Exception("Brak nagłówków kolumn formatu w pierwszym wierszu arkusza.")
                End If

                ' Every row after the header is one item, unless all its mapped cells are blank.
                Do While wExcel.Read()
                    Dim wTowar As JK_Struktury.Towary_Class.Towar_Class = Nowy_Towar()
                    Dim wAtrybuty As New List(Of JK_Struktury.Atrybuty_Class.Atrybut_Class)
                    Dim wCzyPusty As Boolean = True
                    For Each wKolumna In wKolumny
                        Dim wWartosc As Object = wExcel.GetValue(wKolumna.Key)
                        Dim wTekst As String = (wWartosc & "").ToString.Trim
                        If wTekst = "" Then Continue For
                        wCzyPusty = False
                        Select Case wKolumna.Value
                            Case "Twr_Kod" : wTowar.KodTowaru = wTekst
                            Case "Twr_Nazwa" : wTowar.Nazwa = wTekst
                            Case "Twr_Opis" : wTowar.Opis = wTekst
                            Case "Twr_KodDostawcy" : wTowar.KodDostawcy = wTekst
                            Case "Twr_NumerKat" : wTowar.NrKatalogowy = wTekst
                            Case "Twr_EAN" : wTowar.EAN = wTekst
                            Case "Twr_JM" : wTowar.JM = wTekst
                            Case "Twr_Cena"
                                ' Numeric cells arrive as Double and are converted directly. Text
                                ' such as "12,50" has its comma turned into a point and is parsed
                                ' as 12.5.
                                wTowar.Cena = If(TypeOf wWartosc Is Double, CDec(wWartosc), Decimal.Parse(wTekst.Replace(",", "."), Globalization.CultureInfo.InvariantCulture))
                            Case "Twr_Stawka" : Ustaw_StawkeVAT(wTowar, wTekst)
                            Case "Twr_Grupa"
                                ' The file names the group by its code; the goods keep its number.
                                Dim wGrupa As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("TwG_GIDNumer", "CDN.TwrGrupy", "TwG_GIDTyp = -16 and TwG_Kod = '" & wTekst.Replace("'", "''") & "'", "", False, 0)
                                ' If no group has this code, the group number keeps its default,
                                ' but the code text is still stored.
                                If wGrupa.Rows.Count > 0 Then wTowar.GrupaTowarowa = wGrupa.Rows(0).Item("TwG_GIDNumer")
                                wTowar.GrupaTowarowa_Kod = wTekst
                            Case Else
                                ' Any other field beginning with Atr_ becomes an attribute named
                                ' by the rest of the field name, so "Atr_Spinacz" gives Kod
                                ' "Spinacz". Fields that match nothing are dropped.
                                If wKolumna.Value.StartsWith("Atr_") Then
                                    wAtrybuty.Add(New JK_Struktury.Atrybuty_Class.Atrybut_Class With {.Kod = wKolumna.Value.Substring(4), .Wartosc = wTekst})
                                End If
                        End Select
                    Next
                    ' A row with every mapped cell blank is skipped, so blank lines inside the
                    ' sheet are not loaded as empty items.
                    If wCzyPusty Then Continue Do
                    wTowar.Atrybuty = wAtrybuty.ToArray
                    wTowary.Add(wTowar)
                Loop

            End Using
        End Using

        ' As in PROCERA_XML, the result replaces the earlier Towary array.
        ___Towary_Class.Towary = wTowary.ToArray
        Return True

    End Function

    ' A goods item as read from a file: a new GUID, goods (not a service), no attributes yet.
    Private Function Nowy_Towar() As JK_Struktury.Towary_Class.Towar_Class
        Dim wTowar As New JK_Struktury.Towary_Class.Towar_Class
        ' A fresh GUID is made for every item, so reading the same file twice gives different
        ' GUIDs.
        wTowar.GUID = System.Guid.NewGuid.ToString
        wTowar.TwrTyp = JK_Struktury.Towary_Class.Towar_TwrTyp.Towar
        wTowar.StawkaVAT_FLAGA = JK_Struktury.StawkaVAT_Flaga_Enum.Stawka
        ' An empty array rather than Nothing, so an item with no attributes can still be
        ' enumerated.
        wTowar.Atrybuty = {}
        Return wTowar
    End Function

    ' "23" or "23%" is a rate; "zw" and "np" are rate 0 with their flag.
    Private Sub Ustaw_StawkeVAT(ByRef pTowar As JK_Struktury.Towary_Class.Towar_Class, ByVal pTekst As String)
        ' The percent sign and surrounding spaces are removed, so "23 %" and "23%" both become
        ' "23".
        Dim wTekst As String = pTekst.Trim.TrimEnd("%"c).Trim
        ' Upper-casing lets "zw", "Zw" and "ZW" all match.
        Select Case wTekst.ToUpper
            Case "ZW"
                pTowar.StawkaVAT = 0
                pTowar.StawkaVAT_FLAGA = JK_Struktury.StawkaVAT_Flaga_Enum.ZW
            Case "NP"
                pTowar.StawkaVAT = 0
                pTowar.StawkaVAT_FLAGA = JK_Struktury.StawkaVAT_Flaga_Enum.NP
            Case Else
                ' A comma decimal works ("8,5" gives 8.5), but any other non-numeric text throws
                ' FormatException.
                pTowar.StawkaVAT = Decimal.Parse(wTekst.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
                pTowar.StawkaVAT_FLAGA = JK_Struktury.StawkaVAT_Flaga_Enum.Stawka
        End Select
    End Sub

End Module
