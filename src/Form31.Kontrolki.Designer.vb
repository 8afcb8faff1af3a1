Partial Class Form31
    Inherits JK_Bibliotekax_4.Form_Pusta

    Friend WithEvents TreeView_Grupy As TreeView
    Friend WithEvents Button_Zapisz As Button
    Public WithEvents ComboBox_JM As ComboBox
    Public WithEvents ComboBox_StawkaVAT As ComboBox
    Friend WithEvents ComboBox_KNT_Dostawca As ComboBox
    Friend WithEvents ComboBox_GTU As ComboBox
    Friend WithEvents DGV_Towary As DataGridView
    Public WithEvents Button_Odswiez As Button
    Friend WithEvents Label1 As Label
    Public WithEvents Button_Towary_FiltrujKasuj As Button
    Public WithEvents Button_Towary_Filtruj As Button
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents PrzeliczCene As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents Label3 As Label
    Friend WithEvents JK_CheckBox13 As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents UstawJM As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents UstawVAT As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents Ustaw_GrTow As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents UstawGTU As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents UstawDostawce As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents UstawMPP As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents FormatCalkowity As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents Generuj_EAN As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents Kopiuj_EAN_NrKatalogowy As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents Kopiuj_EAN_KDostawcy As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents Kopiuj_EAN_Kod As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents Kopiuj_Kod_NrKatalogowy As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents CheckBox_EditOnGrid As CheckBox
    Public WithEvents Button_Wczytaj As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents ComboBox_TypPliku As ComboBox
    Friend WithEvents Button_WykonajDzialania As Button
    Public WithEvents ComboBox_Towar_Uslug As ComboBox
    Friend WithEvents TowraUsluga As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents Kopiuj_Kod_KDostawcy As JK_Bibliotekax_4.JK_CheckBox
    Public WithEvents Button_Clear_Dzialania As Button
    Friend WithEvents Button_KNF_Kompresja_Zdjec As Button
    Friend WithEvents JK_CheckBox_Pomijaj_W_Optimie As JK_Bibliotekax_4.JK_CheckBox
End Class
