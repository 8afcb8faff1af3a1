' Replaces the maker's shared library JK_Bibliotekax_4 (licence state: always the demo, version 0).
Option Strict Off
Imports Microsoft.Win32

Namespace JK_Bibliotekax_4

    Public Module Module_JK_Licencja

        Public _Wymus_Pobranie_Licencji As Boolean
        ''' <summary>No licence can be had: always the demo.</summary>
        Public _Czy_Wersja_Demo As Boolean = True
        ''' <summary>0 = STANDARD (no licence can be had, so never PLUS).</summary>
        Public _Licencja_WersjaNr As Integer = 0
        ''' <summary>Items already saved in the demo (kept in the registry across starts).</summary>
        Public _Licencja_Ile_Pozycji_DEMO As Integer

        ''' <summary>The number of items the demo may save.</summary>
        Friend Const Licencja_Limit_Pozycji_DEMO As Integer = 10

        Friend Const Klucz_Licencja As String = "Software\JK_Import_Towarow\Licencja"
        Friend Const Wartosc_Ile_Pozycji As String = "Ile_Pozycji_DEMO"

        ''' <summary>Items used so far, as stored in the registry (0 when none).</summary>
        Friend Function Licencja_Odczytaj_Ile_Pozycji() As Integer
            Using k As RegistryKey = Registry.CurrentUser.OpenSubKey(Klucz_Licencja, False)
                If k Is Nothing Then Return 0
                Dim n As Integer
                If Integer.TryParse(k.GetValue(Wartosc_Ile_Pozycji, 0) & "", n) AndAlso n > 0 Then Return n
                Return 0
            End Using
        End Function

        ''' <summary>Loads the licence state (called by Ustal_Connection).</summary>
        Friend Sub Licencja_Wczytaj()
            _Czy_Wersja_Demo = True
            _Licencja_WersjaNr = 0
            _Licencja_Ile_Pozycji_DEMO = Licencja_Odczytaj_Ile_Pozycji()
        End Sub

    End Module

    Public Module JK_Komunikacja

        ''' <summary>True while work may go on (the demo allowance is not used up).</summary>
        Public Function _Czy_Wersja_Ograniczona(komunikat As Boolean) As Boolean
            Return Not _Czy_Wersja_Ograniczona_Przekroczona(komunikat)
        End Function

        ''' <summary>True once the demo allowance is used up; tells the user when komunikat is True.</summary>
        Public Function _Czy_Wersja_Ograniczona_Przekroczona(komunikat As Boolean) As Boolean
            If _Licencja_Ile_Pozycji_DEMO < Licencja_Limit_Pozycji_DEMO Then Return False
            If komunikat Then
                JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Zolte, JK_Funkcje_Graficzne._Ikona.Ostrzezenie, "Wersja demonstracyjna",
                             "|Wersja demonstracyjna pozwala zapisać " & Licencja_Limit_Pozycji_DEMO & " pozycji.|" &
                             "Zapisano już " & _Licencja_Ile_Pozycji_DEMO & ".||Limit został wykorzystany.")
            End If
            Return True
        End Function

        ''' <summary>Adds ile to the number of demo items kept in the registry.</summary>
        Public Sub JK_Komunikacja_Zapisz_Zmiany_Licencja_Ile_Pozycji_DEMO(x As Integer, ile As Integer)
            Dim n As Integer = Licencja_Odczytaj_Ile_Pozycji() + ile
            Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(Klucz_Licencja)
                k.SetValue(Wartosc_Ile_Pozycji, n, RegistryValueKind.DWord)
            End Using
            If n > _Licencja_Ile_Pozycji_DEMO Then _Licencja_Ile_Pozycji_DEMO = n
        End Sub

    End Module

End Namespace
