Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.JK_Funkcje_WSPOLNE


Public Module JK_Module_Towary

    Public ___Towary_Class As JK_Struktury.Towary_Class
    Public ___Towar_Class As JK_Struktury.Towary_Class.Towar_Class

    Public Domyslna_JM As String

    Dim czy_blad As Boolean = False

    Public pOpenFileDialog As New OpenFileDialog

    'B2w Excel --------------------------------------------------------------------------------
    Public Function Fensavan_XLS(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean

        ' Entries are separated by ^, each pairing a column header with a product field as
        ' header~field, e.g. NAZWA (Ogólne-Nazwa)~Twr_Nazwa.
        Dim sEncoding As String = "SGT (Ogólne-Kod)~Twr_Kod^S/T (Dodatkowe-Opis)~Twr_Opis^" & _
                                "SPINACZ ZAMIENNIKÓW (Atrybuty-Spinacz-Wartość)~Atr_Spinacz^" & _
                                "NAZWA (Ogólne-Nazwa)~Twr_Nazwa^PN (Dodatkowe-Kod u dostawcy)~Twr_KodDostawcy^" & _
                                "GRUPA (Ogólne-Grupa)~Twr_Grupa^JEDNOSTKA (Ogólne-Jedn. Podstawowa)~Twr_JM"

        ' Czy_Test is passed on unchanged and defaults to False, so callers must opt in to test
        ' mode.
        Return Wczytaj___XLS("Wydania3", sEncoding, Czy_Test)

    End Function

End Module
