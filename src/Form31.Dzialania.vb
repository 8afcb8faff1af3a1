' Applies batch edits to the goods rows checked in a grid, reconnects to another company database
' when the multi-company selection changes, and loads an import file of a chosen type. The batch
' action looks up each checked row's goods object by GUID in the shared ___Towary_Class
' collection, edits it from the option controls, writes it back at the row's key, and then
' rebuilds the grid once from that collection. The connection handler replaces Connection_Baza and
' the shared command before reloading options and file formats. The file loader picks a dialog
' filter by type, hands the file to a type-specific parser, and then decodes ___Towary_Class with
' _Wybrany_Format.
Imports System.Xml
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje
Imports JK_Bibliotekax_4.JK_Struktury


Partial Public Class Form31
    Inherits JK_Bibliotekax_4.Form_Pusta



    ''' <summary>
    ''' The error flag is reset first because the status window is closed at the end only while the
    ''' flag is still False; a failure on one item is reported in the Catch and the loop continues
    ''' with the next row.
    ''' </summary>
    Private Sub Button_WykonajDzialania_Click(sender As System.Object, e As System.EventArgs) Handles Button_WykonajDzialania.Click
        Module_Form_Status.Form_Status_Status_Blad = False

        ' The dictionary key is used both as the grid row index and as the index into
        ' ___Towary_Class.Towary for write-back, so the grid rows and that list must be in the
        ' same order.
        Dim x_Lista As Dictionary(Of Integer, JKDGV_Class.JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class) = JKDGV_Towary.GetChecked_Dictionary
        For Each Element_Zaznaczony As KeyValuePair(Of Integer, JKDGV_Class.JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class) In x_Lista

            ___Towar_Class = ___Towary_Class.OddajTowar_GUID(Element_Zaznaczony.Value.Column_Guid_Value)

            Try
                ' EAN generation runs before every copy option below, so a freshly generated EAN
                ' is what those copies see.
                If Generuj_EAN.Checked Then ___Towar_Class.EAN = GenerujEAN(___Towary_Class)

                If Kopiuj_EAN_Kod.Checked Then
                    ' Appending "" turns Nothing into an empty string, so a missing EAN leaves the
                    ' goods code unchanged.
                    If (___Towar_Class.EAN & "") <> "" Then ___Towar_Class.KodTowaru = ___Towar_Class.EAN
                End If

                ' Name and description are always taken from the grid cells, even when no option
                ' is checked; an empty or Nothing cell gives "".
                ___Towar_Class.Nazwa = DGV_Towary.Rows(Element_Zaznaczony.Key).Cells("Nazwa").Value & ""
                ___Towar_Class.Opis = DGV_Towary.Rows(Element_Zaznaczony.Key).Cells("Opis").Value & ""


                ' The value picks a pair: 0 gives Produkt/Towar, 1 gives Usługa/Towar, 2 gives
                ' Produkt/Usługa, 3 gives Usługa/Usługa; any other value leaves both fields as
                ' they were.
                Select Case ComboBox_Towar_Uslug.SelectedValue
                    Case 0
                        ___Towar_Class.TwrProdukt = Towary_Class.Towar_TwrProdukt.Produkt
                        ___Towar_Class.TwrTyp = Towary_Class.Towar_TwrTyp.Towar

                    Case 1
                        ___Towar_Class.TwrProdukt = Towary_Class.Towar_TwrProdukt.Usługa
                        ___Towar_Class.TwrTyp = Towary_Class.Towar_TwrTyp.Towar

                    Case 2
                        ___Towar_Class.TwrProdukt = Towary_Class.Towar_TwrProdukt.Produkt
                        ___Towar_Class.TwrTyp = Towary_Class.Towar_TwrTyp.Usługa

                    Case 3
                        ___Towar_Class.TwrProdukt = Towary_Class.Towar_TwrProdukt.Usługa
                        ___Towar_Class.TwrTyp = Towary_Class.Towar_TwrTyp.Usługa

                End Select

                ' These copies run after the EAN-to-code copy and before the EAN copies below, so
                ' when both kinds are checked, the EAN copies overwrite the supplier code and
                ' catalogue number.
                If Kopiuj_Kod_KDostawcy.Checked Then If (___Towar_Class.KodTowaru & "") <> "" Then ___Towar_Class.KodDostawcy = ___Towar_Class.KodTowaru
                If Kopiuj_Kod_NrKatalogowy.Checked Then If (___Towar_Class.KodTowaru & "") <> "" Then ___Towar_Class.NrKatalogowy = ___Towar_Class.KodTowaru

                If Kopiuj_EAN_KDostawcy.Checked Then If (___Towar_Class.EAN & "") <> "" Then ___Towar_Class.KodDostawcy = ___Towar_Class.EAN
                If Kopiuj_EAN_NrKatalogowy.Checked Then If (___Towar_Class.EAN & "") <> "" Then ___Towar_Class.NrKatalogowy = ___Towar_Class.EAN

                ' This flag and the split-payment flag are only ever set to Tak here; an unchecked
                ' box leaves the existing value rather than clearing it.
                If FormatCalkowity.Checked Then
                    ___Towar_Class.FormatCalkowity = _Tak_Nie.Tak
                End If


                If UstawMPP.Checked Then
                    ___Towar_Class.SplitPay = _Tak_Nie.Tak
                End If

                If UstawVAT.Checked Then
                    ' "ZW" and "NP" match without regard to case and both store rate 0 with their
                    ' own flag; any other text is stored as the rate after dots become commas, so
                    ' "8.5" is assigned as "8,5".
                    If ComboBox_StawkaVAT.Text.ToUpper = "ZW".ToUpper Then
                        ___Towar_Class.StawkaVAT = 0
                        ___Towar_Class.StawkaVAT_FLAGA = StawkaVAT_Flaga_Enum.ZW
                    ElseIf ComboBox_StawkaVAT.Text.ToUpper = "NP".ToUpper Then
                        ___Towar_Class.StawkaVAT = 0
                        ___Towar_Class.StawkaVAT_FLAGA = StawkaVAT_Flaga_Enum.NP
                    Else

                        ___Towar_Class.StawkaVAT = ComboBox_StawkaVAT.Text.Replace(".", ",")
                        ___Towar_Class.StawkaVAT_FLAGA = StawkaVAT_Flaga_Enum.Stawka

                    End If

                End If

                If UstawJM.Checked Then
                    ' Only the first space-separated word is kept, so "szt sztuka" gives "szt".
                    ___Towar_Class.JM = ComboBox_JM.Text.Trim.Split(" ")(0)
                End If

                If PrzeliczCene.Checked Then oo()

                ' Blank GTU text is ignored, so this option cannot clear an existing GTU.
                If UstawGTU.Checked Then If ComboBox_GTU.Text.Trim <> "" Then ___Towar_Class.GTU = ComboBox_GTU.Text.Trim

                If UstawDostawce.Checked Then
                    If ComboBox_KNT_Dostawca.Text <> "" Then
                        ' The ID comes from the selected value and the code from the displayed
                        ' text; an empty text skips both.
                        ___Towar_Class.DostawcaID = ComboBox_KNT_Dostawca.SelectedValue
                        ___Towar_Class.Dostawca_Kod = ComboBox_KNT_Dostawca.Text
                    End If
                End If

                If Ustaw_GrTow.Checked Then
                    ' With no node selected, group 0 and the label "Grupa główna" are assigned.
                    If TreeView_Grupy.SelectedNode Is Nothing Then
                        ___Towar_Class.GrupaTowarowa = 0
                        ___Towar_Class.GrupaTowarowa_Kod = "Grupa główna"
                    Else
                        ___Towar_Class.GrupaTowarowa = TreeView_Grupy.SelectedNode.Name
                        If InStr(TreeView_Grupy.SelectedNode.Text, "] ") > 0 Then
                            ' For text such as "[AB] Napoje", "] " is at position 4, so Mid(text,
                            ' 2, 2) returns the code "AB" from between the brackets.
                            ___Towar_Class.GrupaTowarowa_Kod = Mid(TreeView_Grupy.SelectedNode.Text, 2, InStr(TreeView_Grupy.SelectedNode.Text, "] ") - 2)
                        Else
                            ___Towar_Class.GrupaTowarowa_Kod = TreeView_Grupy.SelectedNode.Text
                        End If
                    End If
                End If


                Form_Status_Dodaj_Opis("Aktualizuję towar: [" & ___Towar_Class.KodTowaru & "] " & ___Towar_Class.Nazwa, False, "", False, False)

                ' This store is skipped whenever any earlier step in the iteration throws.
                ___Towary_Class.Towary(Element_Zaznaczony.Key) = ___Towar_Class
            Catch ex As Exception
                _Bledy_Obsluga_Komunikatow_Catch("#CBłąd aktualizacji towaru", ex, JK_Funkcje_Graficzne._Tlo.SuperAdmin, JK_Funkcje_Graficzne._Ikona._Blad)
            End Try

        Next

        ' The grid is rebuilt once after all rows have been processed, from the updated
        ' collection.
        If IsNothing(JKDGV_Towary) = False Then JKDGV_Towary.Odswiez_DGV(___Towary_Class.Towary, False)


        If Form_Status_Status_Blad = False Then Form_Status_Zamknij_Okno()
    End Sub

    Private Sub TowraUsluga_Checked_Event(e As System.EventArgs) Handles TowraUsluga.Checked_Event
        Dzialania_Zapisz(TowraUsluga)
    End Sub


    Private Sub Button_Clear_Dzialania_Click(sender As System.Object, e As System.EventArgs) Handles Button_Clear_Dzialania.Click
        ' Only direct children of Panel1 are visited, so check boxes inside nested containers keep
        ' their state.
        For Each tmp_Control As Control In Panel1.Controls
            If TypeOf tmp_Control Is JK_CheckBox Then CType(tmp_Control, JK_CheckBox).Checked = False
        Next

    End Sub

    Private Sub TSCB_WielofirmowoscSelectedIndexChanged(sender As Object, e As EventArgs)
        ' The selected item's value becomes the database name, and either integrated security or
        ' the stored user and password is appended.
        Dim tmp_Connection As String = "Data Source=" + _Serwer + ";Initial Catalog=" + TSCB_Wielofirmowosc.SelectedItem.value + ";" + IIf(_Serwer_Integrated_Security, "Integrated Security=True", "user id=" + _Serwer_User + ";password=" + _Serwer_Haslo).ToString

        Try
            ' A failure to close the old connection is ignored, so a new connection is still
            ' built.
            Connection_Baza.Close()
        Catch ex As Exception

        End Try


        Connection_Baza = New SqlClient.SqlConnection(tmp_Connection)
        Connection_Baza.Open()

        Tabela_WykonajPolecenie_Baza_Command = New SqlClient.SqlCommand
        Tabela_WykonajPolecenie_Baza_Command.Connection = Connection_Baza

        Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 15
        Tabela_WykonajPolecenie_Baza_Command.CommandType = System.Data.CommandType.Text

        Tabeal_STAT()
        Tabeal_Komunikaty("")

        ' _load is forced True while the options are reloaded and then restored to its earlier
        ' value, whether that was True or False.
        Dim tmp_load_start As Boolean = _load

        _load = True
        Call Ustaw_Dane_Opcji_Dzialan()
        _load = tmp_load_start

        Call Odczytaj_Dostepne_Formaty_Plikow(TSCB_Wielofirmowosc.SelectedItem.value)

        ' The stored "Wybrany typ pliku" parameter for the selected company (default "0") is read,
        ' and element (0)(1) of the result becomes the selected index; this runs only when at
        ' least one format was loaded.
        If Me.ComboBox_TypPliku.Items.Count > 0 Then Me.ComboBox_TypPliku.SelectedIndex = JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci(TSCB_Wielofirmowosc.SelectedItem.value, MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Użytkownik_Globalny, "Wybrany typ pliku", JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum.Tekst, "My.Application.Info.AssemblyName", "My.User.Name", "My.Computer.Name", "Podstawowy", "0")(0)(1)

    End Sub

    Public Sub Wczytaj_PLIK()

        Button_Zapisz.Text = "Rozpocznij import"
        ' The import button is disabled and relabelled before any file is chosen.
        Button_Zapisz.Enabled = False

        Dim _file_przeglad_filtr As String = "Plik XML|*.xml"
        Dim _file_przeglad_filtr_2 As String = "*.xml"

        ' XML is the default.
        Dim _czy_excel As Boolean = False

        ' Only "Silva_XLS" switches to the Excel filter; every other type keeps the XML filter.
        Select Case Me.ComboBox_TypPliku.Text
            Case "Silva_XLS"
                _czy_excel = True
                _file_przeglad_filtr = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"

                _file_przeglad_filtr_2 = "*.xlsx"
        End Select

        pOpenFileDialog.Filter = _file_przeglad_filtr
        pOpenFileDialog.FileName = _file_przeglad_filtr_2
        pOpenFileDialog.ShowDialog()

        Me.Refresh()

        ' The dialog starts with the filter pattern as its file name, so an unchanged name means
        ' no file was chosen (for example, after Cancel), and nothing is loaded.
        If pOpenFileDialog.FileName <> _file_przeglad_filtr_2 Then

            TSL_Status.Visible = True : TSL_Status.Text = "Wczytywanie danych..." : TS_ProgressBar.Visible = True
            Application.DoEvents()
            Dim ttext As String = ""


            Try

                TSL_Status.Visible = True : TSL_Status.Text = "Wczytywanie danych..." : TS_ProgressBar.Visible = True
                Application.DoEvents()

                If _czy_excel Then
                    ' Each branch has a parser for one named type only; other types fall through
                    ' to oo().
                    Select Case Me.ComboBox_TypPliku.Text
                        Case "Silva_XLS"
                            Silva_XLS("", False)
                        Case Else
                            oo()
                    End Select
                Else

                    ' The whole file is read as UTF-8 into a single string before parsing.
                    Using sr2 As New System.IO.StreamReader(pOpenFileDialog.FileName, System.Text.Encoding.UTF8)
                        ttext = sr2.ReadToEnd()
                    End Using
                    ' Every "&amp;" is replaced by a space before the text is parsed.
                    ttext = ttext.Replace("&amp;", " ")

                    Select Case Me.ComboBox_TypPliku.Text
                        Case "PROCERA_XML"
                            Call PROCERA_XML(ttext, False)
                        Case Else
                            oo()
                    End Select
                End If

                ' Decoding runs after whichever parser was chosen, so it depends on that parser
                ' having filled ___Towary_Class.
                Call Dekodowanie_Dokumentu(___Towary_Class, _Wybrany_Format, True)

            Catch ex As Exception
                ' On any failure, the status bar and an OK message box show the exception text,
                ' and the button label is reset.
                TSL_Status.Text = "Błąd odczytu pliku. Może wybrany jest zły typ pliku?" : TS_ProgressBar.Visible = False
                Call JK_Komunikat(JK_Funkcje_Graficzne._Tlo.SuperAdmin,
                                  JK_Funkcje_Graficzne._Ikona._Blad,
                                  "",
                                  "Błąd odczytu pliku XML||Może wybrany jest zły typ pliku? ||" & ex.Message,
                                  "",
                                  JK_Funkcje_Graficzne._Button_Ikona.OK,
                                  "",
                                  JK_Funkcje_Graficzne._Button_Ikona.Brak,
                                  True,
                                  -1, Windows.Forms.DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Button_Zapisz.Text = "Rozpocznij import"
            End Try

        End If
    End Sub


End Class
