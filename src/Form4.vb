' Lets the user pick which import formats are enabled, and can test a file against them. On load
' the form reads a caret-separated string of 1/0 flags from the configuration parameter
' "Ustawienia formatów" for the database in _Baza. It fills one grid row per format and writes the
' flags straight back. Zapisz rebuilds the string from the grid and stores it before closing. When
' Czy_Testowanie is set before the form is shown, a test button reads a chosen file once and runs
' Testuj_Plik for each row, marking each result in the test column.
Imports JK_Bibliotekax_4

Public Class Form4

#Region " Definicje zmiennych "





#End Region

#Region " Definicje zmiennych lokalnych formularza "

    ''' <summary>
    ''' True only while Me_Load runs; it is set to False as the last step of loading.
    ''' </summary>
    Dim _load As Boolean = True

    Dim JK_Progres As New JK_Bibliotekax_4.JK_Progress

#End Region

#Region "Definicje zmiennych publicznych "

    ''' <summary>
    ''' Read only in Me_Load, so it must be set before the form is shown; when True the test button
    ''' and the DGV_Formaty_Test column become visible.
    ''' </summary>
    Public Czy_Testowanie As Boolean = False

    ''' <summary>
    ''' Database name passed to every configuration read and write; like Czy_Testowanie it must be
    ''' assigned before Load fires.
    ''' </summary>
    Public _Baza As String = ""    'baza CDN
#End Region

#Region " Funkcje lokalne "

    Private Sub Me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load


        SS_Dolny.Visible = True
        SS_Gorny.Visible = True
        TSMI_Konfiguracja.Visible = False

        DGV.AutoGenerateColumns = False
        DGV.DataSource = Nothing

        Wczytaj_Dane(_Baza)

        If Czy_Testowanie Then
            Button_Testuj_Plik.Visible = True
            DGV.Columns.Item("DGV_Formaty_Test").Visible = True
        End If

        ' Leaves no row highlighted after the rows have been added.
        DGV.ClearSelection()

        _load = False


    End Sub

    Private Sub Button_Zamknij_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Zamknij.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Joins the flag of every row, in grid order, with "^": PROCERA checked and Silva unchecked
    ''' gives "1^0". This is the positional layout that Wczytaj_Dane reads back.
    ''' </summary>
    Private Sub Button_Zapisz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Zapisz.Click
        Dim tmp As String = ""
        For Each row As DataGridViewRow In DGV.Rows
            ' A caret is added only before the second and later flags, so the string never starts
            ' with one.
            If tmp.Trim <> "" Then tmp &= "^"
            tmp &= IIf(row.Cells(0).Value, "1", "0")
        Next
        ' With no rows the string would be empty, so a single enabled flag "1" is stored instead.
        If tmp.Trim = "" Then tmp = "1"

        JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Zapisz_Wartosc("Ustawienia formatów", tmp, _Baza,
                                                               Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                                               JK_Bibliotekax_4.JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.EXE,
                                                               Nothing, Nothing)

        Me.Close()
    End Sub

    Private Sub DGV_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV.CellClick
        ' Clicking any cell in column 0 flips its value; RowIndex -1 is the header row and is
        ' excluded.
        If e.ColumnIndex = 0 And e.RowIndex >= 0 Then
            DGV.Rows(e.RowIndex).Cells(0).Value = Not DGV.Rows(e.RowIndex).Cells(0).Value
        End If
    End Sub

    ''' <summary>
    ''' Loads the stored flags into a fixed list of format rows, then saves them back in normalised
    ''' form.
    ''' </summary>
    Public Sub Wczytaj_Dane(ByVal _baza As String)

        'odczyt ustawień

        Dim tmp_Format() As String = {}

        ' Default returned when the parameter is absent: 200 spaces become "^1" pairs, and Mid
        ' drops the leading caret, giving "1^1^...^1" with 200 ones.
        Dim tmp As String = Space(200)
        tmp = tmp.Replace(" ", "^1")
        tmp = Mid(tmp, 2)

        ' (0)(1) takes the second item of the first result; splitting on ^ makes flag i belong to
        ' the i-th format row.
        tmp_Format = JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci(_baza,
                                                                               JK_Bibliotekax_4.JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.EXE,
                                                                               "Ustawienia formatów",
                                                                               JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum.MyApp_CFG_Parametry_Enum_ParamTyp_Tekst,
                                                                               "My.Application.Info.AssemblyName",
                                                                               "My.User.Name",
                                                                               "My.Computer.Name",
                                                                               "Podstawowy",
                                                                               tmp)(0)(1).ToString.Split("^"c)

        ' Resizes to 201 elements (indices 0 to 200). A shorter stored list gets Nothing in the
        ' new slots, which the loop below turns into "0" (disabled), and a longer list is cut off.
        ReDim Preserve tmp_Format(200)

        For pos = 0 To tmp_Format.Length - 1
            If IsNothing(tmp_Format(pos)) = True Then tmp_Format(pos) = "0"
        Next

        DGV.Rows.Clear()
        Dim tmp_RowIndex As Integer

        ' Rows are added in a fixed order and take their flags by index, so inserting a format
        ' shifts the flag index of every row after it.
        tmp_RowIndex = DGV.Rows.Add(1)
        DGV.Rows(tmp_RowIndex).Cells("DGV_Check_Lic").Value = IIf(tmp_Format(0) = "1", True, False)
        DGV.Rows(tmp_RowIndex).Cells("DGV_Formaty_Nazwa").Value = "PROCERA_XML"

        tmp_RowIndex = DGV.Rows.Add(1)
        DGV.Rows(tmp_RowIndex).Cells("DGV_Check_Lic").Value = IIf(tmp_Format(1) = "1", True, False)
        DGV.Rows(tmp_RowIndex).Cells("DGV_Formaty_Nazwa").Value = "Silva_XLS"

        ' The flags just loaded are written back at once, e.g. "1^0" for two rows, so the stored
        ' string holds exactly one flag per row. A failure here is caught and the grid stays
        ' loaded.
        Try
            Dim tmp_opty_format As String = ""
            For Each row As DataGridViewRow In DGV.Rows
                If row.Cells("DGV_Check_Lic").Value Then
                    tmp_opty_format &= "^1"
                Else
                    tmp_opty_format &= "^0"
                End If
            Next

            ' Removes the leading caret added before the first flag.
            tmp_opty_format = Mid(tmp_opty_format, 2)

            JK_Bibliotekax_4.JK_CFG.JK_CFG_Parametr_Zapisz_Wartosc("Ustawienia formatów",
                                                                   tmp_opty_format,
                                                                   _baza,
                                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                                                   JK_Bibliotekax_4.JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.EXE,
                                                                   Nothing, Nothing)
        Catch ex As Exception
            oo()
        End Try

    End Sub

    Private Sub Button_Testuj_Plik_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Testuj_Plik.Click

        Dim OFD As New System.Windows.Forms.OpenFileDialog
        Dim OFD_Filter As String = "Wszystkie pliki|*.*"
        Dim OFD_FileName As String = "*.*"
        OFD.Filter = OFD_Filter
        OFD.FileName = OFD_FileName
        ' FileName is preset to "*.*" and stays unchanged when the dialog is cancelled, so the
        ' comparison below treats that as no file chosen.
        OFD.ShowDialog()

        Dim czy_plik_ok As Boolean

        If OFD.FileName <> OFD_FileName Then

            ' Clears the results of any earlier run before a new one starts.
            For Each row As DataGridViewRow In DGV.Rows
                row.Cells("DGV_Formaty_Test").Value = ""
                row.Cells("DGV_Formaty_Test").Style.BackColor = Color.White
                row.Cells("DGV_Formaty_Test").Style.SelectionBackColor = Color.FromArgb(255, 192, 128)
                row.Cells("DGV_Formaty_Test").Style.ApplyStyle(row.Cells("DGV_Formaty_Test").Style)
            Next

            ' Lets the grid repaint the cleared cells before the file is read.
            Application.DoEvents()

            ' The whole file is read once (UTF-8) and the same text is given to every format test.
            ' A file that cannot be read is reported and nothing is tested.
            Dim Dokument As String
            Try
                Using fs As System.IO.StreamReader = New System.IO.StreamReader(OFD.FileName, System.Text.Encoding.UTF8)
                    Dokument = fs.ReadToEnd()
                End Using
            Catch ex As Exception
                JK_Bibliotekax_4.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.SuperAdmin, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona._Blad, "", "Błąd odczytu pliku||" & ex.Message)
                Exit Sub
            End Try

            ' The form is disabled while DoEvents pumps messages, so the user cannot start another
            ' test or close the form mid-run.
            Me.Enabled = False

            Dim czy_formaty_ok As Boolean = False
            For Each row As DataGridViewRow In DGV.Rows
                row.Cells("DGV_Formaty_Test").Value = "Testuję ..."
                ' Scrolls to and selects the row under test, so progress is visible.
                DGV.FirstDisplayedScrollingRowIndex = row.Index
                DGV.Rows(row.Index).Selected = True

                Application.DoEvents()

                czy_plik_ok = Testuj_Plik(Dokument, OFD.FileName, OFD.SafeFileName, row.Cells("DGV_Formaty_Nazwa").Value)

                If czy_plik_ok Then
                    oo()
                    row.Cells("DGV_Formaty_Test").Value = "OK"
                    row.Cells("DGV_Formaty_Test").Style.BackColor = Color.LightGreen
                    row.Cells("DGV_Formaty_Test").Style.SelectionBackColor = Color.LightGreen
                    row.Cells("DGV_Formaty_Test").Style.ApplyStyle(row.Cells("DGV_Formaty_Test").Style)
                    Application.DoEvents()
                    ' A single passing format is enough to show the success message.
                    czy_formaty_ok = True
                Else
                    oo()
                    row.Cells("DGV_Formaty_Test").Value = "Błąd struktury!"
                    Application.DoEvents()
                End If
                oo()
            Next

            ' Re-enabled only after every row has been tested.
            Me.Enabled = True

            If czy_formaty_ok Then
                JK_Bibliotekax_4.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Niebieski, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Info, "", "||Status testu pliku: OK||NIE oznacza, że plik będzie odczytany w całości poprawnie!||Należy sprawdzić dokładnie wczytane dane tym formatem!", "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.ButtonOK_Ikona, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
            Else
                JK_Bibliotekax_4.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Niebieski, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Info, "", "||NIE znalezono formatu, który może być użyty do importu danych z tego pliku!|||Możesz przesłać plik do GarlaTo w celu analizy możliwości importu danych.", "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.ButtonOK_Ikona, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns True only when the parser for TypPliku accepts the text. PROCERA_XML is the only
    ''' name with a parser here, so Silva_XLS and any other name give False, as does any exception
    ''' raised while parsing.
    ''' </summary>
    Private Function Testuj_Plik(ByVal dok As String, ByVal FileName As String, ByVal SafeFileName As String, ByVal TypPliku As String) As Boolean
        Dim czy_plik_ok As Boolean = False

        Try

            ' "&amp;" is replaced with a space before parsing.
            dok = dok.Replace("&amp;", " ")
            ' ___Towary_Class is reset so each test starts without data left from an earlier
            ' parse.
            ___Towary_Class = Nothing
            Select Case TypPliku
                Case "PROCERA_XML"
                    czy_plik_ok = PROCERA_XML(dok, True)
                Case Else
                    oo()
                    czy_plik_ok = False
            End Select
        Catch ex As Exception
            oo()
            czy_plik_ok = False
        End Try

        Return czy_plik_ok

    End Function

#End Region


    ''' <summary>
    ''' Only changes the grid; nothing is stored until Zapisz is pressed.
    ''' </summary>
    Private Sub Button_CheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_CheckAll.Click
        For Each row As DataGridViewRow In DGV.Rows
            row.Cells("DGV_Check_Lic").Value = True
        Next
    End Sub

    ''' <summary>
    ''' Like the check-all button, this changes the grid only; Zapisz or the next load decides what
    ''' is stored.
    ''' </summary>
    Private Sub Button_UnCheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_UnCheckAll.Click
        For Each row As DataGridViewRow In DGV.Rows
            row.Cells("DGV_Check_Lic").Value = False
        Next
    End Sub

End Class
