' Test helpers: one UI thread for every window of the run, answers to the modal windows the
' program opens (messages, file dialogs, Form4), and SQL against the ERP databases.
Imports System.Reflection

Public Module Pomocnik

    Private ReadOnly Kolejka As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private Watek As Threading.Thread
    Private Zegar As Timer

    ''' <summary>Texts of the messages (JK_Komunikat) closed since the last Wyczysc_Stan.</summary>
    Public ReadOnly Komunikaty As New List(Of String)
    ''' <summary>Files the next file dialogs choose, in order; an empty queue cancels the dialog.</summary>
    Public ReadOnly Pliki As New Queue(Of String)
    ''' <summary>Called for each other modal window (e.g. Form4) once it is shown.</summary>
    Public Okno As Action(Of Form)

    ''' <summary>Runs the action on the UI thread and waits for it.</summary>
    Public Sub UI(akcja As Action)
        SyncLock Kolejka
            If Watek Is Nothing Then
                Watek = New Threading.Thread(AddressOf Petla) With {.IsBackground = True}
                Watek.SetApartmentState(Threading.ApartmentState.STA)
                Watek.Start()
            End If
        End SyncLock
        Dim blad As Exception = Nothing
        Dim gotowe As New Threading.ManualResetEventSlim
        Kolejka.Add(Sub()
                        Try
                            akcja()
                        Catch ex As Exception
                            blad = ex
                        Finally
                            gotowe.Set()
                        End Try
                    End Sub)
        If Not gotowe.Wait(TimeSpan.FromMinutes(4)) Then Throw New TimeoutException("UI thread did not finish")
        If blad IsNot Nothing Then Throw New Exception("UI: " & blad.Message, blad)
    End Sub

    Private Sub Petla()
        Zegar = New Timer With {.Interval = 150}
        AddHandler Zegar.Tick, AddressOf Obsluz_Okna
        Zegar.Start()
        For Each akcja In Kolejka.GetConsumingEnumerable()
            akcja()
        Next
    End Sub

    Private ReadOnly Obsluzone As New HashSet(Of Form)

    Private Sub Obsluz_Okna(sender As Object, e As EventArgs)
        ' A dialog object may show the same window again: a window counts as answered only while
        ' it stays open.
        Obsluzone.RemoveWhere(Function(o) Not o.Visible)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not f.Visible OrElse Obsluzone.Contains(f) Then Continue For
            If f.GetType.Name = "Form_Komunikat" Then
                Obsluzone.Add(f)
                Komunikaty.Add(f.Controls.Find("Label_Tekst", True)(0).Text)
                CType(f.Controls.Find("Button_1", True)(0), Button).PerformClick()
            ElseIf f.GetType.Name = "DialogForm" Then
                Obsluzone.Add(f)
                Dim dialog As Object = Pole(f, "owner")
                If Pliki.Count = 0 Then
                    CType(Pole(dialog, "cancelButton"), Button).PerformClick()
                Else
                    CType(Pole(dialog, "fileNameComboBox"), ComboBox).Text = Pliki.Dequeue()
                    CType(Pole(dialog, "openSaveButton"), Button).PerformClick()
                End If
            ElseIf f.Modal AndAlso Okno IsNot Nothing Then
                Obsluzone.Add(f)
                Okno(f)
            End If
        Next
    End Sub

    Private Function Pole(o As Object, nazwa As String) As Object
        Dim t As Type = o.GetType
        Do
            Dim p = t.GetField(nazwa, BindingFlags.NonPublic Or BindingFlags.Instance)
            If p IsNot Nothing Then Return p.GetValue(o)
            t = t.BaseType
        Loop
    End Function

    ''' <summary>Lets the windows work for a while (messages, timers).</summary>
    Public Sub Czekaj(Optional ms As Integer = 300)
        Dim koniec = Now.AddMilliseconds(ms)
        Do While Now < koniec
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Public Function Kontrolka(Of T As Control)(f As Control, nazwa As String) As T
        Return CType(f.Controls.Find(nazwa, True)(0), T)
    End Function

    ' ---------------------------------------------------------------- ERP databases
    Public Function Polaczenie(baza As String) As SqlClient.SqlConnection
        Dim c = Configuration.ConfigurationManager.AppSettings
        Dim p As New SqlClient.SqlConnection("Data Source=" & c("_Serwer") & ";Initial Catalog=" & baza & ";user id=" & c("_Serwer_User") & ";password=" & c("_Serwer_Haslo"))
        p.Open()
        Return p
    End Function

    Public Const Firma As String = "CDN_Firma_Demo"

    Public Function SQL(zapytanie As String, Optional baza As String = Firma) As DataTable
        Using p = Polaczenie(baza)
            Dim t As New DataTable
            Using a As New SqlClient.SqlDataAdapter(zapytanie, p)
                a.Fill(t)
            End Using
            Return t
        End Using
    End Function

    Public Function Wartosc(zapytanie As String, Optional baza As String = Firma) As Object
        Dim t = SQL(zapytanie, baza)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0))
    End Function

    ''' <summary>
    ''' A fresh start for each test: the ERP company database without goods, the user's stored
    ''' settings and parameters removed, the demo allowance unused, nothing left of a former test.
    ''' </summary>
    Public Sub Wyczysc_Stan()
        For Each tabela In {"CDN.Towary", "CDN.TwrEan", "CDN.TwrCeny", "CDN.TwrAtrybuty", "CDN.DaneBinarne", "CDN.DaneBinarneLinki", "CDN.DefAtrybuty", "CDN.Kontrahenci", "CDN.TwrJMZ"}
            SQL("DELETE FROM " & tabela & "; SELECT 1")
        Next
        SQL("DELETE FROM CDN.TwrGrupy WHERE TwG_GIDNumer <> 0; SELECT 1")
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\JK_Import_Towarow", False)
        JK_Bibliotekax_4.Module_JK_Licencja._Licencja_Ile_Pozycji_DEMO = 0
        Komunikaty.Clear()
        Pliki.Clear()
        Okno = Nothing
    End Sub

    ''' <summary>Starts the main window as the program does, lets it load, runs the steps on it and closes it.</summary>
    Public Sub Z_Form31(kroki As Action(Of JK_Import_Towarow.Form31))
        Dim f As New JK_Import_Towarow.Form31
        f.Show()
        Try
            Czekaj(500)
            kroki(f)
        Finally
            f.Close()
        End Try
    End Sub

    Public Function Katalog_Testu() As String
        Dim k = IO.Path.Combine(IO.Path.GetTempPath(), "jk_testy_" & Guid.NewGuid.ToString("N").Substring(0, 8))
        IO.Directory.CreateDirectory(k)
        Return k
    End Function

End Module

Public Module Pomocnik_Pliki

    Public Function Plik(nazwa As String, tresc As String) As String
        Dim p = IO.Path.Combine(Katalog_Testu(), nazwa)
        IO.File.WriteAllText(p, tresc, New Text.UTF8Encoding(False))
        Return p
    End Function

    Public Function Towar_XML(kod As String, nazwa As String, Optional reszta As String = "") As String
        Return "<Towar><KodTowaru>" & kod & "</KodTowaru><Nazwa>" & nazwa & "</Nazwa>" & reszta & "</Towar>"
    End Function

    ''' <summary>"Otwórz plik" with the format chosen, answering the file dialog with the file.</summary>
    Public Sub Wczytaj(f As JK_Import_Towarow.Form31, format As String, sciezka As String)
        Dim formaty = Kontrolka(Of ComboBox)(f, "ComboBox_TypPliku")
        If formaty.Text <> format Then formaty.SelectedItem = format
        Pliki.Enqueue(sciezka)
        Kontrolka(Of Button)(f, "Button_Wczytaj").PerformClick()
        Czekaj()
    End Sub

    Public Function Towary() As JK_Bibliotekax_4.JK_Struktury.Towary_Class.Towar_Class()
        Return JK_Import_Towarow.JK_Module_Towary.___Towary_Class.Towary
    End Function

    Public Function Towar_ERP(kod As String, nazwa As String, jm As String, Optional ean As String = "", Optional numerKat As String = "") As Integer
        Return Wartosc("INSERT INTO CDN.Towary (Twr_Kod, Twr_Nazwa, Twr_JM, Twr_EAN, Twr_NumerKat, Twr_TwGGIDNumer) VALUES ('" & kod & "', '" & nazwa & "', '" & jm & "', '" & ean & "', '" & numerKat & "', 0); SELECT CAST(SCOPE_IDENTITY() AS int)")
    End Function

    ''' <summary>Checks the grid rows of the given codes, as the user does.</summary>
    Public Sub Zaznacz(f As JK_Import_Towarow.Form31, ParamArray kody() As String)
        Dim dgv = Kontrolka(Of DataGridView)(f, "DGV_Towary")
        Dim klik = GetType(DataGridView).GetMethod("OnCellMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each w As DataGridViewRow In dgv.Rows
            If kody.Contains(w.Cells("KodTowaru").Value & "") Then klik.Invoke(dgv, {New DataGridViewCellMouseEventArgs(0, w.Index, 1, 1, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))})
        Next
        Czekaj(100)
    End Sub

End Module

Public Module Pomocnik_Import

    ''' <summary>Sets a program parameter as the parameters editor stores it.</summary>
    Public Sub Parametr(nazwa As String, wartosc As String)
        Using k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\JK_Import_Towarow\Parametry")
            k.SetValue(nazwa, wartosc)
        End Using
    End Sub

    ''' <summary>Lines of the status window.</summary>
    Public Function Statusy() As String()
        Dim okno = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(o) o.GetType.Name = "Form_Status")
        If okno Is Nothing Then Return {}
        Return Kontrolka(Of ListBox)(okno, "ListBox_Opisy").Items.Cast(Of Object).Select(Function(o) o.ToString).ToArray
    End Function

    Private Serwer As Net.HttpListener

    ''' <summary>Serves a small PNG picture at http://127.0.0.1:18777/(name).</summary>
    Public Function Adres_Zdjecia(nazwa As String) As String
        If Serwer Is Nothing Then
            Dim png As New IO.MemoryStream
            Using b As New Drawing.Bitmap(4, 4)
                b.Save(png, Drawing.Imaging.ImageFormat.Png)
            End Using
            Serwer = New Net.HttpListener
            Serwer.Prefixes.Add("http://127.0.0.1:18777/")
            Serwer.Start()
            Dim watek As New Threading.Thread(Sub()
                                                  Do
                                                      Dim k = Serwer.GetContext()
                                                      k.Response.ContentType = "image/png"
                                                      k.Response.OutputStream.Write(png.ToArray, 0, CInt(png.Length))
                                                      k.Response.Close()
                                                  Loop
                                              End Sub) With {.IsBackground = True}
            watek.Start()
        End If
        Return "http://127.0.0.1:18777/" & nazwa
    End Function

    ''' <summary>"Rozpocznij import" on the checked goods.</summary>
    Public Sub Importuj(f As JK_Import_Towarow.Form31)
        Kontrolka(Of Button)(f, "Button_Zapisz").PerformClick()
        Czekaj()
    End Sub

End Module

Public Module Pomocnik_Dzialania

    ''' <summary>The user clicks an action box (JK_CheckBox): its inner box changes.</summary>
    Public Sub Kliknij(f As Control, nazwa As String)
        Dim pole = Kontrolka(Of Control)(f, nazwa).Controls.OfType(Of CheckBox).First
        pole.Checked = Not pole.Checked
    End Sub

    Public Function Zaznaczone(f As Control, nazwa As String) As Boolean
        Return Kontrolka(Of JK_Bibliotekax_4.JK_CheckBox)(f, nazwa).Checked
    End Function

    Public Function Towar(kod As String) As JK_Bibliotekax_4.JK_Struktury.Towary_Class.Towar_Class
        Return Towary().Single(Function(t) t.KodTowaru = kod)
    End Function

End Module
