' Replaces the maker's shared library JK_Bibliotekax_4 (choice of the company).
Option Strict Off

Namespace JK_Bibliotekax_4

    ''' <summary>An item of the company list: shows the company name, value = its database name.</summary>
    Public Class JK_Wielofirmowosc_Firma
        Public Property value As String
        Public Property Nazwa As String
        Public Overrides Function ToString() As String
            Return Nazwa
        End Function
    End Class

    Public Module JK_Wielofirmowosc_Module

        ''' <summary>
        ''' Fills form.TSCB_Wielofirmowosc with the companies of the configuration database (CDN.Bazy), by name,
        ''' and selects the first one.
        ''' </summary>
        Public Sub JK_OPT_Wielofirmowosc(form As Form_Pusta)
            Dim cb As ToolStripComboBox = form.TSCB_Wielofirmowosc
            cb.Items.Clear()
            Dim t As DataTable
            Try
                t = Tabela_Select("Baz_Nazwa, Baz_NazwaBazy", "CDN.Bazy", "", "Baz_Nazwa", True, 0)
            Catch ex As Exception
                JK_Komunikat(_Tlo_Blad, _Ikona_Blad, "Błąd", "|Nie można odczytać listy firm z bazy konfiguracyjnej.||" & ex.Message)
                Return
            End Try
            For Each r As DataRow In t.Rows
                cb.Items.Add(New JK_Wielofirmowosc_Firma With {.Nazwa = (r("Baz_Nazwa") & "").Trim, .value = (r("Baz_NazwaBazy") & "").Trim})
            Next
            If cb.Items.Count > 0 Then
                cb.SelectedIndex = 0
            Else
                JK_Komunikat(_Tlo_Blad, _Ikona_Blad, "Błąd", "|Baza konfiguracyjna nie zawiera żadnej firmy.")
            End If
        End Sub

    End Module

End Namespace
