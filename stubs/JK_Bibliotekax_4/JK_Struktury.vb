' Replaces the maker's shared library JK_Bibliotekax_4 (data structures of the goods list and small enums).
Option Strict Off

Namespace JK_Bibliotekax_4

    Public Module JK_Struktury

        ''' <summary>Tak/Nie flag stored as 0/1.</summary>
        Public Enum _Tak_Nie
            Nie = 0
            Tak = 1
        End Enum

        ''' <summary>Kind of a VAT rate (values as the ERP stores them in Twr_Flaga).</summary>
        Public Enum StawkaVAT_Flaga_Enum
            ZW = 1
            Stawka = 2
            NP = 4
        End Enum

        ''' <summary>Attributes of a goods item.</summary>
        Public Class Atrybuty_Class
            Public Structure Atrybut_Class
                Public Kod As String
                Public Wartosc As String
            End Structure
        End Class

        ''' <summary>The goods read from an import file. A structure: assigning Nothing empties it.</summary>
        Public Structure Towary_Class

            Public Enum Towar_TwrProdukt
                Produkt = 0
                Usługa = 1
            End Enum

            Public Enum Towar_TwrTyp
                Usługa = 0
                Towar = 1
            End Enum

            ''' <summary>One goods item; the field order is the grid's column order.</summary>
            Public Structure Towar_Class
                Public GUID As String
                Public TowarID As Integer
                Public KodTowaru As String
                Public Nazwa As String
                Public Opis As String
                Public EAN As String
                Public NrKatalogowy As String
                Public KodDostawcy As String
                Public JM As String
                Public StawkaVAT As Decimal
                Public StawkaVAT_FLAGA As StawkaVAT_Flaga_Enum
                Public GTU As String
                Public FormatCalkowity As _Tak_Nie
                Public SplitPay As _Tak_Nie
                Public TwrProdukt As Towar_TwrProdukt
                Public TwrTyp As Towar_TwrTyp
                Public DostawcaID As Integer
                Public Dostawca_Kod As String
                Public GrupaTowarowa As Integer
                Public GrupaTowarowa_Kod As String
                Public Cena As Decimal
                Public Atrybuty() As Atrybuty_Class.Atrybut_Class
            End Structure

            Public Towary() As Towar_Class

            ''' <summary>A copy of the element with this GUID (an empty element when there is none).</summary>
            Public Function OddajTowar_GUID(guid As String) As Towar_Class
                If Towary IsNot Nothing Then
                    For Each t As Towar_Class In Towary
                        If String.Equals(t.GUID, guid, StringComparison.OrdinalIgnoreCase) Then Return t
                    Next
                End If
                Return New Towar_Class
            End Function

        End Structure

        Public Class MyApp_CFG_Parametry_Class
            Public Enum MyApp_CFG_Parametry_Enum_Typ
                Parametr_Program
                Element_systemowy
                Użytkownik_Globalny
                EXE
                Tekst
            End Enum
        End Class

    End Module

End Namespace
