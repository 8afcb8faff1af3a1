' Start: the main window as the program starts it, with its lists from the ERP.
Public Class Testy_Start

    <Fact>
    Public Sub Okno_glowne_startuje_z_firma_i_listami_z_baz_ERP()
        UI(Sub()
               ' Runs first, so the assertions below see only the rows inserted here; the
               ' single-supplier check depends on that.
               Wyczysc_Stan()
               ' DOST1 is active and STARY is flagged inactive (1), so the supplier list is
               ' expected to drop STARY.
               SQL("INSERT INTO CDN.Kontrahenci (Knt_Kod, Knt_Nazwa1, Knt_Nip, Knt_Nieaktywny) VALUES ('DOST1', 'Dostawca Pierwszy', '1234567890', 0), ('STARY', 'Nieaktywny', '', 1); SELECT 1")
               ' Row 6 names group 5 as its parent and group 5 names 0, giving a two-level chain
               ' under the root.
               SQL("INSERT INTO CDN.TwrGrupy (TwG_GIDTyp, TwG_GIDNumer, TwG_GrOTyp, TwG_GrONumer, TwG_Kod, TwG_Nazwa) VALUES (-16, 5, -16, 0, 'NARZ', 'Narzędzia'), (-16, 6, -16, 5, 'AAA', 'Wiertła'); SELECT 1")
               Z_Form31(Sub(f)
                   Assert.Equal("Edycja pozycji dokumentu", f.Text)
                   Assert.Equal("Firma Demo", f.TSCB_Wielofirmowosc.Text)
                   Dim formaty = Kontrolka(Of ComboBox)(f, "ComboBox_TypPliku")
                   Assert.Equal({"PROCERA_XML", "Silva_XLS"}, formaty.Items.Cast(Of Object).Select(Function(o) o.ToString).ToArray)
                   Dim vat = Kontrolka(Of ComboBox)(f, "ComboBox_StawkaVAT")
                   ' Both sides are sorted, so only the set of rates is compared, not the order
                   ' the table returns them in.
                   Assert.Equal({"23", "8", "5", "0", "zw", "np"}.OrderBy(Function(s) s), CType(vat.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) r("Stawka").ToString).OrderBy(Function(s) s))
                   Dim dostawcy = CType(Kontrolka(Of ComboBox)(f, "ComboBox_KNT_Dostawca").DataSource, DataTable)
                   ' Each supplier shows as its code in brackets and then its name, e.g. "[DOST1]
                   ' Dostawca Pierwszy".
                   Assert.Equal({"[DOST1] Dostawca Pierwszy"}, dostawcy.Rows.Cast(Of DataRow).Select(Function(r) r("nazwa").ToString).ToArray)
                   Dim jm = Kontrolka(Of ComboBox)(f, "ComboBox_JM")
                   Assert.Equal("szt", CType(jm.DataSource, DataTable).Rows(0)("Gru_Nazwa"))
                   Dim grupy = Kontrolka(Of TreeView)(f, "TreeView_Grupy")
                   ' Tree nodes are keyed by the group number, so the path 0 → 5 follows the
                   ' parent links inserted above.
                   Assert.Equal("[NARZ] Narzędzia", grupy.Nodes("0").Nodes("5").Text)
                   ' A subgroup whose name sorts before its group's name.
                   Assert.Equal("[AAA] Wiertła", grupy.Nodes("0").Nodes("5").Nodes("6").Text)
                   Dim typy = Kontrolka(Of ComboBox)(f, "ComboBox_Towar_Uslug")
                   ' Only the count is checked, not the item texts.
                   Assert.Equal(4, typy.Items.Count)
                        End Sub)
           End Sub)
    End Sub

End Class
