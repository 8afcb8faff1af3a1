' Replaces the maker's shared library JK_Bibliotekax_4 (per-company settings).
' Settings are kept in Registry.CurrentUser "Software\JK_Import_Towarow\CFG\<database or _>", value name = setting name.
Option Strict Off
Imports Microsoft.Win32

Namespace JK_Bibliotekax_4

    Public Module JK_CFG

        Public Enum JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum
            Pojedynczy = 0
            Wiele = 1
            Tekst
            MyApp_CFG_Parametry_Enum_ParamTyp_Tekst
        End Enum

        Private Const Klucz_CFG As String = "Software\JK_Import_Towarow\CFG\"

        Private Function Klucz(baza As String) As String
            If String.IsNullOrEmpty(baza) OrElse baza.Trim = "" Then Return Klucz_CFG & "_"
            Return Klucz_CFG & baza.Trim.Replace("\", "_")
        End Function

        ''' <summary>
        ''' Reads a setting of the database baza as a list of String() {name, value}; never empty.
        ''' Pojedynczy / Tekst: the stored value or domyslna. Wiele: every stored setting whose name starts with
        ''' nazwa, sorted by name (none: {nazwa, domyslna}). typ and program/user/computer/profile do not split the storage.
        ''' </summary>
        Public Function JK_CFG_Parametr_Odczytaj_Wartosci(baza As String,
                                                          typ As MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ,
                                                          nazwa As String,
                                                          Optional parametrTyp As JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum = JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum.Pojedynczy,
                                                          Optional program As String = "",
                                                          Optional uzytkownik As String = "",
                                                          Optional komputer As String = "",
                                                          Optional profil As String = "",
                                                          Optional domyslna As String = "0") As ArrayList
            nazwa = nazwa & ""
            Dim wynik As New ArrayList
            Using k As RegistryKey = Registry.CurrentUser.OpenSubKey(Klucz(baza), False)
                If k IsNot Nothing Then
                    If parametrTyp = JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum.Wiele Then
                        Dim nazwy As New List(Of String)
                        For Each n As String In k.GetValueNames()
                            If n.StartsWith(nazwa, StringComparison.OrdinalIgnoreCase) Then nazwy.Add(n)
                        Next
                        nazwy.Sort(StringComparer.Ordinal)
                        For Each n As String In nazwy
                            wynik.Add(New String() {n, k.GetValue(n, "") & ""})
                        Next
                    Else
                        Dim v As Object = k.GetValue(nazwa)
                        If v IsNot Nothing Then wynik.Add(New String() {nazwa, v & ""})
                    End If
                End If
            End Using
            If wynik.Count = 0 Then wynik.Add(New String() {nazwa, domyslna & ""})
            Return wynik
        End Function

        ''' <summary>Stores the setting nazwa = wartosc for the database baza ("" = shared by all).</summary>
        Public Sub JK_CFG_Parametr_Zapisz_Wartosc(nazwa As String, wartosc As String,
                                                  Optional baza As String = "",
                                                  Optional p4 As Object = Nothing, Optional p5 As Object = Nothing,
                                                  Optional p6 As Object = Nothing, Optional p7 As Object = Nothing,
                                                  Optional p8 As Object = Nothing, Optional p9 As Object = Nothing,
                                                  Optional typ As MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ = MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Parametr_Program,
                                                  Optional p11 As Object = Nothing, Optional p12 As Object = Nothing)
            Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(Klucz(baza))
                k.SetValue(nazwa & "", wartosc & "", RegistryValueKind.String)
            End Using
        End Sub

    End Module

End Namespace
