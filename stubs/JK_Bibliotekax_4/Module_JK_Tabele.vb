' Replaces the maker's shared library JK_Bibliotekax_4 (SQL Server connections and queries).
Option Strict Off
Imports System.Configuration
Imports System.Data.SqlClient

Namespace JK_Bibliotekax_4

    Public Module Module_JK_Tabele

        Public _Serwer As String = ""
        Public _Serwer_User As String = ""
        Public _Serwer_Haslo As String = ""
        Public _Serwer_Integrated_Security As Boolean = False
        ''' <summary>Name of the configuration database (setting _Baza_Konfiguracyjna).</summary>
        Public _Baza_Konfiguracyjna As String = ""

        ''' <summary>The company database; opened by the program when a company is chosen.</summary>
        Public Connection_Baza As SqlConnection
        ''' <summary>A command on Connection_Baza, set up by the program.</summary>
        Public Tabela_WykonajPolecenie_Baza_Command As SqlCommand

        ''' <summary>The configuration database (CDN.Bazy, CDN.Konfig).</summary>
        Friend Connection_Konfiguracja As SqlConnection

        ''' <summary>
        ''' Reads the server settings from appSettings and opens the configuration database.
        ''' form.Tag = True when it is open; otherwise the reason is shown and form.Tag = False.
        ''' </summary>
        Public Sub Ustal_Connection(form As Form, moduly As String)
            Dim s = ConfigurationManager.AppSettings
            _Serwer = (s("_Serwer") & "").Trim
            _Serwer_User = s("_Serwer_User") & ""
            _Serwer_Haslo = s("_Serwer_Haslo") & ""
            _Serwer_Integrated_Security = (s("_Serwer_Integrated_Security") & "").Trim.ToUpperInvariant = "TRUE"
            _Baza_Konfiguracyjna = (s("_Baza_Konfiguracyjna") & "").Trim

            Module_JK_Licencja.Licencja_Wczytaj()

            Try
                If _Serwer = "" Then Throw New ConfigurationErrorsException("Brak ustawienia _Serwer w pliku konfiguracyjnym programu.")
                If _Baza_Konfiguracyjna = "" Then Throw New ConfigurationErrorsException("Brak ustawienia _Baza_Konfiguracyjna w pliku konfiguracyjnym programu.")
                If Connection_Konfiguracja IsNot Nothing Then Connection_Konfiguracja.Dispose()
                Connection_Konfiguracja = New SqlConnection(Polaczenie(_Baza_Konfiguracyjna))
                Connection_Konfiguracja.Open()
                form.Tag = True
            Catch ex As Exception
                form.Tag = False
                JK_Komunikat(_Tlo_Blad, _Ikona_Blad, "Błąd",
                             "|Nie można połączyć się z bazą konfiguracyjną [" & _Baza_Konfiguracyjna & "] na serwerze [" & _Serwer & "].||" & ex.Message)
            End Try
        End Sub

        ''' <summary>Connection string to the database baza with the server settings.</summary>
        Friend Function Polaczenie(baza As String) As String
            Dim b As New SqlConnectionStringBuilder
            b.DataSource = _Serwer
            b.InitialCatalog = baza & ""
            If _Serwer_Integrated_Security Then
                b.IntegratedSecurity = True
            Else
                b.UserID = _Serwer_User
                b.Password = _Serwer_Haslo
            End If
            Return b.ConnectionString
        End Function

        Private Function Otwarte(c As SqlConnection, opis As String) As SqlConnection
            If c Is Nothing Then Throw New InvalidOperationException("Brak połączenia z bazą " & opis & ".")
            If c.State <> ConnectionState.Open Then
                c.Close()
                c.Open()
            End If
            Return c
        End Function

        ''' <summary>
        ''' SELECT pola FROM z [WHERE gdzie] [ORDER BY sortuj] on the company database, or on the configuration
        ''' database when konfiguracja is True.
        ''' </summary>
        Public Function Tabela_Select(pola As String, z As String, Optional gdzie As String = "", Optional sortuj As String = "",
                                      Optional konfiguracja As Boolean = False, Optional x As Integer = 0) As DataTable
            Dim sql As String = "SELECT " & pola & " FROM " & z
            If (gdzie & "").Trim <> "" Then sql &= " WHERE " & gdzie
            If (sortuj & "").Trim <> "" Then sql &= " ORDER BY " & sortuj
            Dim c As SqlConnection = If(konfiguracja, Otwarte(Connection_Konfiguracja, "konfiguracyjną"), Otwarte(Connection_Baza, "firmy"))
            Dim t As New DataTable
            Using cmd As New SqlCommand(sql, c), da As New SqlDataAdapter(cmd)
                da.Fill(t)
            End Using
            Return t
        End Function

        ''' <summary>Runs sql on the company database and returns its rows.</summary>
        Public Function Tabela_WykonajPolecenie_ExecuteReader(sql As String) As DataTable
            Dim cmd As SqlCommand = Tabela_WykonajPolecenie_Baza_Command
            Dim wlasna As Boolean = cmd Is Nothing
            If wlasna Then cmd = New SqlCommand With {.Connection = Connection_Baza}
            Otwarte(cmd.Connection, "firmy")
            cmd.CommandType = CommandType.Text
            cmd.CommandText = sql
            Dim t As New DataTable
            Try
                Using r As SqlDataReader = cmd.ExecuteReader()
                    t.Load(r)
                End Using
            Finally
                If wlasna Then cmd.Dispose()
            End Try
            Return t
        End Function

        ''' <summary>Statistics of the opened company database: a debug line with its name and number of goods.</summary>
        Public Sub Tabeal_STAT()
            Try
                Dim t As DataTable = Tabela_Select("COUNT(*) AS Ile", "CDN.Towary")
                Form_Status_Dodaj_Opis_Debug("Baza firmy: " & Connection_Baza.Database & ", towarów: " & t.Rows(0)(0))
            Catch ex As Exception
                Form_Status_Dodaj_Opis_Debug("Baza firmy: statystyka niedostępna (" & ex.Message & ")")
            End Try
        End Sub

        ''' <summary>Messages for the opened company: there is no source of messages, so only a debug line.</summary>
        Public Sub Tabeal_Komunikaty(filtr As String)
            Form_Status_Dodaj_Opis_Debug("Komunikaty" & If((filtr & "") = "", "", " [" & filtr & "]") & ": brak.")
        End Sub

    End Module

End Namespace
