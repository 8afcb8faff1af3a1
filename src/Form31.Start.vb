' Form31 opens by registering extra program parameters with their defaults, forcing a licence
' fetch and setting up the database connection. It closes the whole application if the form's Tag
' compares False after that step. Load then fills the lookup combos, picks the file type saved for
' the current company, reads the photo settings and binds the products grid to the static
' ___Towary_Class.Towary table. A status-bar button opens Form4, and the file-type list is rebuilt
' from the "Ustawienia formatów" setting once Form4 closes. The _load flag and ComboBox_TypPliku
' are shared between Load and this reload.
Imports System.Data.SqlClient
Imports System.Windows
Partial Public Class Form31
    Inherits JK_Bibliotekax_4.Form_Pusta

    ''' <summary>
    ''' Stays True during Load until the file-type combo has been reset to no selection, and is
    ''' cleared before the saved type is selected.
    ''' </summary>
    Dim _load As Boolean = True
    Public _Wybrany_Format As Integer = 0       ' = 0 PROCERA_XML, = 1 Silva_XLS
    Dim pT_KNT_Dostawca As New DataTable


    ''' <summary>
    ''' Parameters are registered before the licence and connection steps, so their defaults exist
    ''' before Load reads any of them.
    ''' </summary>
    Sub New()

        ' To wywołanie jest wymagane przez projektanta.
        InitializeComponent()

        ' Dodaj wszystkie inicjalizacje, wymagane pOd wywołaniem InitializeComponent().
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Wymagane moduły Optimy <KB;KB+;HA;HA+;KP;KH;KH+>", "KB;HA")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Domyślna JM dla nowych towarów", "SZT", "Towar")
        ' The default is a ";"-separated list of pairs, each an Optima field name, "=", then a
        ' source field name; one field may appear with several sources.
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Pola do oszukania towaru w Optimie", "Twr_Kod=KodTowaru;Twr_Kod=NrKatalogowy;Twr_NumerKat=NrKatalogowy;Twr_Ean=EAN;Twe_Ean=EAN;Twr_Kod=EAN;Twr_KodDostawcy=KodDostawcy;Twr_Kod=KodDostawcy;Twr_NumerKat=KodDostawcy;Twr_Nazwa=Nazwa", "Towar")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Domyślne GTU", "GTU_01", "Towar")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Czy aktualizować cenę zakupu", "Tak", "Towar", {"Tak", "Nie"})
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Generator EAN - wartość początkowa", "2000000000008", "Generator EAN")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Generator EAN - wartość końcowa", "2999999999991", "Generator EAN")

        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Kod atrybutu zdjęć", "FOTO", "Zdjęcia")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Zapisuj dane binarne jako", "Link na dysku", "Zdjęcia", {"Atrybut", "Załącznik w bazie", "Link na dysku"})
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Folder tymczasowy zdjęć", "c:\zdjęcia", "Zdjęcia")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Folder tymczasowy pobranych zdjęć z linków", "c:\zdjecia_pobrane", "Zdjęcia")

        JK_Bibliotekax_4.Module_JK_Licencja._Wymus_Pobranie_Licencji = True
        JK_Bibliotekax_4.Module_JK_Tabele.Ustal_Connection(Me, "KB;KP")

        ' End stops the entire application, not just this form, so nothing after this line runs
        ' when the check fails.
        If Me.Tag = False Then
            End
        End If

        SS_Dolny.Visible = True
        ' The empty-text item shows only the icon; clicking it runs Konfiguracja_Call through the
        ' lambda.
        SS_Dolny.Items.Add("", My.Resources.Resources.KONFIGURACJA_16x16,
                           Sub(sender As System.Object, e As System.EventArgs) Konfiguracja_Call())

        AddHandler TSCB_Wielofirmowosc.SelectedIndexChanged, AddressOf TSCB_WielofirmowoscSelectedIndexChanged

    End Sub

    Private Sub Form31_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo = JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo
        JK_Bibliotekax_4.Module_JK_Licencja._Licencja_WersjaNr = JK_Bibliotekax_4.Module_JK_Licencja._Licencja_WersjaNr

        JK_Bibliotekax_4.JK_Wielofirmowosc_Module.JK_OPT_Wielofirmowosc(Me)

        ' Saving starts disabled; Ustaw_Grid later hands this button to the grid's
        ' EnabledAfterCheck list.
        Button_Zapisz.Enabled = False

        Wypelnij_StawkiVAT()

        ' The default unit "SZT" registered in the constructor is what this read gets when the
        ' setting was never changed.
        Domyslna_JM = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Domyślna JM dla nowych towarów").ToString

        ' The four fixed rows (kod 0 to 3) come back as a DataTable. The combo therefore binds to
        ' real columns, displays tekst and returns kod.
        Dim wTypy As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_WykonajPolecenie_ExecuteReader("select kod = 0, tekst ='Towar prosty' union all " & _
                                                                                                         "select kod = 1, tekst ='Towar złożony' union all " & _
                                                                                                         "select kod = 2, tekst ='Usługa prosta' union all " & _
                                                                                                         "select kod = 3, tekst ='Usługa złożona'")

        ComboBox_Towar_Uslug.DataSource = wTypy
        ComboBox_Towar_Uslug.DisplayMember = "tekst"
        ComboBox_Towar_Uslug.ValueMember = "kod"
        ' Clearing the text leaves no product type shown at start, although the first row is
        ' bound.
        ComboBox_Towar_Uslug.Text = ""


        Ustaw_Dane_Opcji_Dzialan()


        ComboBox_KNT_Dostawca.DropDownStyle = ComboBoxStyle.DropDownList

        ' The reset happens while _load is still True, before the saved choice is applied.
        ComboBox_TypPliku.SelectedIndex = -1
        _load = False


        If ComboBox_TypPliku.Items.Count > 0 Then
            ' The first value of the saved "Wybrany typ pliku" pair is used directly as the index.
            ' It only means the same format while the item order built by
            ' Odczytaj_Dostepne_Formaty_Plikow is unchanged.
            ComboBox_TypPliku.SelectedIndex = JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci(TSCB_Wielofirmowosc.SelectedItem.value, JK_Bibliotekax_4.JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Parametr_Program, "Wybrany typ pliku")(0)(1)
        End If


        Odczytaj_Ustawienia_Zdjec()

        Ustaw_Grid()

        TSL_Status.Visible = True
        TSL_Status.Text = ""

    End Sub

    Public Sub Konfiguracja_Call()

        ' The dialog is modal, so the format list is rebuilt only after the user closes Form4, and
        ' the form is disposed at once.
        Dim wForm4 As New Form4
        wForm4._Baza = TSCB_Wielofirmowosc.SelectedItem.value
        wForm4.ShowDialog(Me)
        wForm4.Dispose()

        Odczytaj_Dostepne_Formaty_Plikow(TSCB_Wielofirmowosc.SelectedItem.value)

    End Sub

    Private Sub Odczytaj_Dostepne_Formaty_Plikow(ByVal _Baza As String)

        ' This second Form4 is never shown; only Wczytaj_Dane is called on it before the format
        ' setting is read.
        Dim wForm4 As New Form4
        wForm4._Baza = _Baza
        wForm4.Wczytaj_Dane(_Baza)

        Dim wFlagi() As String

        ' Flags are stored as one "^"-separated string with "1" meaning enabled, one position per
        ' format.
        wFlagi = JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci(_Baza, JK_Bibliotekax_4.JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Parametr_Program, "Ustawienia formatów", , , , , , "")(0)(1).ToString.Split("^")

        ' Padding to 101 entries, with empty ones set to "0", lets short settings be indexed
        ' safely. For example, stored "1" gives wFlagi(0)="1" and wFlagi(1)="0", so only
        ' PROCERA_XML is listed.
        ReDim Preserve wFlagi(100)

        For i = 0 To wFlagi.Length - 1
            If IsNothing(wFlagi(i)) Then wFlagi(i) = "0"
        Next

        ' Clearing also drops the current selection, so a type must be chosen again after
        ' configuration.
        ComboBox_TypPliku.Items.Clear()

        Try

            ' Item positions follow the enabled flags, not fixed format numbers. With "0^1",
            ' Silva_XLS becomes index 0, and the index saved in settings then points to it.
            If wFlagi(0) = "1" Then ComboBox_TypPliku.Items.Add("PROCERA_XML")
            If wFlagi(1) = "1" Then ComboBox_TypPliku.Items.Add("Silva_XLS")

            JK_Bibliotekax_4.Module_JK_Funkcje.oo()
        Catch ex As Exception
            JK_Bibliotekax_4.Module_JK_Funkcje.oo()
        End Try


    End Sub

    Private Sub Ustaw_Grid()

        Dim k As New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class
        ' The grid reads ___Towary_Class.Towary as a static table and gets a new auto-search
        ' checkbox created here, checked, that is never placed on the form.
        JKDGV_Towary = New JK_Bibliotekax_4.JKDGV_Class(DGV_Towary, k, CheckBox_EditOnGrid, Button_Towary_Filtruj, Button_Towary_FiltrujKasuj, TextBox2, New CheckBox With {.Name = "CheckBox_AutoSzukanie", .Checked = True}, Button_Odswiez, True, , , , , , JK_Bibliotekax_4.JKDGV_Class.DataSource_Type_Enum.Tablica_Statyczna, , , , , , , , ___Towary_Class.Towary)

        k.Zmien_Parametry_Kolumny(DGV_Towary, "Nazwa", False, , , , , , , , False)
        k.Zmien_Parametry_Kolumny(DGV_Towary, "Opis", False, , , , , , , , False)
        ' The three ID columns get the same two False settings, unlike the descriptive columns
        ' above.
        k.Zmien_Parametry_Kolumny(DGV_Towary, "TowarID", , False, False)
        k.Zmien_Parametry_Kolumny(DGV_Towary, "AutoIncrement_ID", , False, False)
        k.Zmien_Parametry_Kolumny(DGV_Towary, "GUID", , False, False)


        k.Zmien_Parametry_Kolumny(DGV_Towary, "GTU")
        k.Zmien_Parametry_Kolumny(DGV_Towary, "EAN")
        k.Zmien_Parametry_Kolumny(DGV_Towary, "NrKatalogowy")
        k.Zmien_Parametry_Kolumny(DGV_Towary, "Stawka_VAT")
        k.Zmien_Parametry_Kolumny(DGV_Towary, "KodDostawcy")
        k.Zmien_Parametry_Kolumny(DGV_Towary, "Grupa Towarowa", True)

        JKDGV_Towary.Ukryj_Menu_Tylko_Odczyt_Danych()

        ' Both action buttons are tied to the grid's EnabledAfterCheck list, so their enabled
        ' state follows the grid instead of staying as set in Load.
        JKDGV_Towary.Dodaj_Control_Do_EnabledAfterCheck(Button_Zapisz)
        JKDGV_Towary.Dodaj_Control_Do_EnabledAfterCheck(Button_WykonajDzialania)


        ' The same static table passed to the constructor is given again to fill the grid.
        JKDGV_Towary.Odswiez_DGV(___Towary_Class.Towary)

        JKDGV_Towary.WierszSumowania_Ukryj()


    End Sub

    Private Sub Wypelnij_TreeView_Grupy()


        ' Only groups with GIDNumer above 0 and both type codes equal to -16 are read, sorted by
        ' the "[code] name" text shown in the tree.
        Dim wGrupy As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("TwG_GIDNumer, TwG_GrONumer, '[' + TwG_Kod +'] ' + TwG_Nazwa as nazwa", _
                                                                             "CDN.TwrGrupy", _
                                                                             "(TwG_GIDTyp = - 16) AND (TwG_GrOTyp = - 16) and (TwG_GIDNumer>0)", _
                                                                             "'[' + TwG_Kod +'] ' + TwG_Nazwa", _
                                                                             False)

        ' Root key "0" lets top-level groups, whose parent number is 0, attach under it. The tree is
        ' emptied first: it is filled again on every company switch.
        TreeView_Grupy.Nodes.Clear()
        TreeView_Grupy.Nodes.Add("0", "Grupa Główna")
        ' Every group's node is made before any is attached, so a subgroup finds its parent
        ' whatever the name order.
        Dim wWezly As New Dictionary(Of String, TreeNode) From {{"0", TreeView_Grupy.Nodes("0")}}

        For Each r As DataRow In wGrupy.Rows
            Dim t As New TreeNode
            ' The Object value is stored as the node name and dictionary key as text. This is why
            ' the parent lookup below converts TwG_GrONumer with ToString.
            t.Name = r.Item("TwG_GIDNumer")
            t.Text = r.Item("nazwa")
            wWezly(t.Name) = t
        Next

        ' Each row attaches under its parent's node; the name ordering of the query keeps the
        ' order among the subgroups of one group.
        For Each r As DataRow In wGrupy.Rows
            Dim wRodzic As TreeNode = Nothing
            ' A row whose parent number is neither "0" nor a loaded group is skipped, so that
            ' group and its subtree do not appear. For example, group 7 with parent 3 attaches
            ' under node 3 even if row 3 comes later.
            If wWezly.TryGetValue(r.Item("TwG_GrONumer").ToString, wRodzic) Then wRodzic.Nodes.Add(wWezly(r.Item("TwG_GIDNumer").ToString))
        Next

    End Sub

    ''' <summary>
    ''' Set by Odczytaj_Ustawienia_Zdjec from the stored "1"/other value; it decides whether the
    ''' detailed compression settings are read at all.
    ''' </summary>
    Dim KompresujZdjecia As Boolean = False

    Private Sub Odczytaj_Ustawienia_Zdjec()

        Dim wUstawienie = JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci(TSCB_Wielofirmowosc.SelectedItem.value, JK_Bibliotekax_4.JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Parametr_Program, "JK_Form_KomprsjaZdjec_", 1)

        ' Only the value of the first returned pair decides the flag; any text other than "1"
        ' means off.
        KompresujZdjecia = IIf(wUstawienie(0)(1) = "1", True, False)

        If KompresujZdjecia Then


            Dim wUstawienia = JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci(TSCB_Wielofirmowosc.SelectedItem.value, JK_Bibliotekax_4.JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Parametr_Program, "JK_Form_KomprsjaZdjec_", 1)


            ' Each pair is matched on its full key. Unknown keys are ignored, and flags become
            ' True only for "1". Dimensions, byte size, progress and prefix are copied as read.
            For Each wPara As String() In wUstawienia
                Select Case wPara(0)
                    Case "JK_Form_KomprsjaZdjec_"
                        KompresujZdjecia = IIf(wPara(1) = "1", True, False)
                    Case "JK_Form_KomprsjaZdjec_Wymiary"
                        Kompresja_Wymiary = IIf(wPara(1) = "1", True, False)
                    Case "JK_Form_KomprsjaZdjec_Waga"
                        Kompresja_Waga = IIf(wPara(1) = "1", True, False)
                    Case "JK_Form_KomprsjaZdjec_ObaWymiary"
                        Kompresja_ObaWymiary = IIf(wPara(1) = "1", True, False)
                    Case "JK_Form_KomprsjaZdjec_JedenWymiar"
                        Kompresja_JedenWymiar = IIf(wPara(1) = "1", True, False)
                    Case "JK_Form_KomprsjaZdjec_Szerokosc"
                        Kompresja_Szerokosc = wPara(1)
                    Case "JK_Form_KomprsjaZdjec_Wysokosc"
                        Kompresja_Wysokosc = wPara(1)
                    Case "JK_Form_KomprsjaZdjec_ObaWymiaryDocelowe"
                        Kompresja_ObaWymiaryDocelowe = IIf(wPara(1) = "1", True, False)
                    Case "JK_Form_KomprsjaZdjec_WielkoscwBajtach"
                        Kompresja_WielkoscwBajtach = wPara(1)
                    Case "JK_Form_KomprsjaZdjec_Postep_Kompresji"
                        Kompresja_Postep = wPara(1)
                    Case "JK_Form_KomprsjaZdjec_Przedrostek_Nazy_Pliku"
                        Przedrostek_Nazwy_Pliku = wPara(1)
                End Select

            Next


        End If


        _sciezka_do_foto = JK_Bibliotekax_4.Module_JK_Funkcje.JK_LastChar(JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Folder tymczasowy pobranych zdjęć z linków").ToString.Trim, "\")
        Zapisuj_Dane_Binarne_Jako = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Zapisuj dane binarne jako").ToString.Trim
        ' The PDF flag is reset on every read of these settings.
        _czy_to_PDF = False
        _Folder_tymczasowy_foto = JK_Bibliotekax_4.Module_JK_Funkcje.JK_LastChar(JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Folder tymczasowy zdjęć").ToString.Trim, "\")


    End Sub

    Private Sub Wypelnij_StawkiVAT()

        ' Character 7 of Kon_Wartosc picks the label: 2 gives the first four characters as a whole
        ' number (" 8.0" becomes "8"), 4 gives 'np' and 1 gives 'zw'. Any other value yields NULL.
        ' Rows are sorted by those first four characters as a number, highest first.
        ComboBox_StawkaVAT.DataSource = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("case CAST(SUBSTRING(Kon_Wartosc, 7,1 ) AS int) " & _
                                                                                      "when 2 then cast( cast( cast( ltrim(SUBSTRING(Kon_Wartosc, 1, 4) ) as decimal(10,0)) as int) as nvarchar(5)) " & _
                                                                                      "when 4 then 'np' " & _
                                                                                      "when 1 then 'zw' " & _
                                                                                      "end " & _
                                                                                      "AS Stawka ", _
                                                                                      "CDN.Konfig", _
                                                                                      "(Kon_Numer = 301) and Kon_Wartosc like '%PL' ", _
                                                                                      "CAST(SUBSTRING(Kon_Wartosc, 1, 4) AS numeric(5, 2)) desc", _
                                                                                      True)

        ' Display and value use the same column, so SelectedValue is the shown rate text, such as
        ' "23" or "zw".
        ComboBox_StawkaVAT.DisplayMember = "Stawka"
        ComboBox_StawkaVAT.ValueMember = "Stawka"


    End Sub

End Class
