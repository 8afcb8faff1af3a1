' Replaces the maker's shared library JK_Bibliotekax_4 (a grid over an array of structures, with check
' column, text filter, row filter and edit switch).
Imports System.Reflection

Namespace JK_Bibliotekax_4

    ''' <summary>Fills an unbound DataGridView with one row per array element (row index = array index):
    ''' a check column, AutoIncrement_ID (1..n), GUID and the element's public fields of simple types.</summary>
    Public Class JKDGV_Class

        Public Enum DataSource_Type_Enum
            Tablica_Statyczna
        End Enum

        ''' <summary>Per-column settings, kept by name and applied whenever the columns exist.</summary>
        Public Class Kolumny_Class
            Friend ReadOnly Ustawienia As New Dictionary(Of String, Boolean())   ' key -> {readOnly, visible}
            Friend Grid As JKDGV_Class

            ''' <summary>Names match ignoring case, "_" and " " ("Stawka_VAT" = StawkaVAT).</summary>
            Public Sub Zmien_Parametry_Kolumny(dgv As DataGridView, nazwa As String, Optional tylkoOdczyt As Boolean = True,
                                               Optional widoczna As Boolean = True, Optional p5 As Boolean = True,
                                               Optional p6 As Object = Nothing, Optional p7 As Object = Nothing, Optional p8 As Object = Nothing,
                                               Optional p9 As Object = Nothing, Optional p10 As Object = Nothing, Optional p11 As Boolean = True)
                Ustawienia(Klucz(nazwa)) = {tylkoOdczyt, widoczna}
                If Grid IsNot Nothing Then Grid.Ustaw_Kolumny()
            End Sub

            Friend Shared Function Klucz(nazwa As String) As String
                Return If(nazwa, "").Replace("_", "").Replace(" ", "").ToUpperInvariant()
            End Function
        End Class

        Public Class JK_Dictionary_DataGridViewRow
            Public Class DataGridViewRow_DataRow_Class
                Public Property Column_Guid_Value As String
                Public Property Wiersz As DataGridViewRow
            End Class
        End Class

        Private Const Kol_Check As String = "JKDGV_Zaznacz"
        Private WithEvents DGV As DataGridView
        Private ReadOnly _Kolumny As Kolumny_Class
        Private WithEvents _Edycja As CheckBox
        Private WithEvents _Filtruj As Button
        Private WithEvents _FiltrujKasuj As Button
        Private WithEvents _Filtr As TextBox
        Private ReadOnly _AutoSzukanie As CheckBox
        Private WithEvents _Odswiez As Button
        Private ReadOnly _Z_Zaznaczaniem As Boolean
        Private ReadOnly _EnabledAfterCheck As New List(Of Control)
        Private _Typ As Type
        Private _Dane As Array
        Private _Tabela As DataTable
        Private _Where As String = ""
        Private _Pola As FieldInfo()

        Public Sub New(dgv As DataGridView, kolumny As Kolumny_Class, edycja As CheckBox, filtruj As Button, filtrujKasuj As Button,
                       filtr As TextBox, autoSzukanie As CheckBox, odswiez As Button, kolumnaZaznaczenia As Boolean,
                       Optional p10 As Object = Nothing, Optional p11 As Object = Nothing, Optional p12 As Object = Nothing,
                       Optional p13 As Object = Nothing, Optional p14 As Object = Nothing,
                       Optional typ As DataSource_Type_Enum = DataSource_Type_Enum.Tablica_Statyczna,
                       Optional p16 As Object = Nothing, Optional p17 As Object = Nothing, Optional p18 As Object = Nothing,
                       Optional p19 As Object = Nothing, Optional p20 As Object = Nothing, Optional p21 As Object = Nothing,
                       Optional p22 As Object = Nothing, Optional dane As Object = Nothing)
            Me.DGV = dgv
            _Kolumny = If(kolumny, New Kolumny_Class)
            _Kolumny.Grid = Me
            _Edycja = edycja : _Filtruj = filtruj : _FiltrujKasuj = filtrujKasuj : _Filtr = filtr
            _AutoSzukanie = autoSzukanie : _Odswiez = odswiez : _Z_Zaznaczaniem = kolumnaZaznaczenia
            dgv.AutoGenerateColumns = False
            dgv.AllowUserToAddRows = False
            dgv.AllowUserToDeleteRows = False
            dgv.ReadOnly = False
            dgv.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
            Dim a As Array = TryCast(dane, Array)
            If a IsNot Nothing Then Wypelnij(a.GetType().GetElementType(), a)
        End Sub

        ''' <summary>Rows from the array (Nothing = none), in array order; DataSource_Where and the text filter apply.</summary>
        Public Sub Odswiez_DGV(Of T)(dane As T(), Optional x As Boolean = True)
            Wypelnij(If(dane Is Nothing, GetType(T), dane.GetType().GetElementType()), dane)
        End Sub

        ''' <summary>A DataTable filter expression over the columns (e.g. " TowarID &lt;= 0 "); other rows are hidden.</summary>
        Public Property DataSource_Where As String
            Get
                Return _Where
            End Get
            Set(value As String)
                _Where = If(value, "")
                Filtruj()
            End Set
        End Property

        ''' <summary>Checked visible rows: key = grid row index.</summary>
        Public Function GetChecked_Dictionary() As Dictionary(Of Integer, JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class)
            Dim wynik As New Dictionary(Of Integer, JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class)
            If Not DGV.Columns.Contains(Kol_Check) Then Return wynik
            DGV.EndEdit()
            For Each r As DataGridViewRow In DGV.Rows
                If r.Visible AndAlso Zaznaczony(r) Then
                    wynik.Add(r.Index, New JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class With {
                              .Column_Guid_Value = If(r.Cells("GUID").Value, "").ToString(), .Wiersz = r})
                End If
            Next
            Return wynik
        End Function

        ''' <summary>The control is enabled only while at least one visible row is checked.</summary>
        Public Sub Dodaj_Control_Do_EnabledAfterCheck(control As Control)
            If control IsNot Nothing AndAlso Not _EnabledAfterCheck.Contains(control) Then _EnabledAfterCheck.Add(control)
            Ustaw_EnabledAfterCheck()
        End Sub

        Public Sub Ukryj_Menu_Tylko_Odczyt_Danych()
            ' This grid has no read-only menu to hide.
        End Sub

        Public Sub WierszSumowania_Ukryj()
            ' This grid has no summary row to hide.
        End Sub

        ' ---------------------------------------------------------------- filling

        Private Shared Function Prosty(t As Type) As Boolean
            Return t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(String) OrElse t Is GetType(Decimal) OrElse t Is GetType(DateTime)
        End Function

        Private Sub Wypelnij(typ As Type, dane As Array)
            If DGV.IsCurrentCellInEditMode Then DGV.CancelEdit()
            DGV.CurrentCell = Nothing
            DGV.Rows.Clear()
            If typ IsNot _Typ OrElse DGV.Columns.Count = 0 Then Buduj_Kolumny(typ)
            _Dane = dane
            _Tabela.Rows.Clear()
            Dim poleGuid As FieldInfo = typ.GetField("GUID")
            Dim n As Integer = If(dane Is Nothing, 0, dane.Length)
            Dim wiersze As New List(Of DataGridViewRow)(n)
            For i As Integer = 0 To n - 1
                Dim el As Object = dane.GetValue(i)
                Dim wiersz As New List(Of Object)
                If _Z_Zaznaczaniem Then wiersz.Add(False)
                wiersz.Add(i + 1)
                wiersz.Add(If(el Is Nothing OrElse poleGuid Is Nothing, CStr(i + 1), If(poleGuid.GetValue(el), "").ToString()))
                Dim wt As New List(Of Object) From {i + 1, wiersz(wiersz.Count - 1)}
                For Each f As FieldInfo In _Pola
                    Dim v As Object = If(el Is Nothing, Nothing, f.GetValue(el))
                    wiersz.Add(If(v IsNot Nothing AndAlso f.FieldType.IsEnum, v.ToString(), v))   ' enum names; undefined values as numbers
                    wt.Add(If(v Is Nothing, DBNull.Value, If(f.FieldType.IsEnum, Convert.ChangeType(v, [Enum].GetUnderlyingType(f.FieldType)), v)))
                Next
                Dim r As New DataGridViewRow
                r.CreateCells(DGV, wiersz.ToArray())
                wiersze.Add(r)
                _Tabela.Rows.Add(wt.ToArray())
            Next
            DGV.Rows.AddRange(wiersze.ToArray())   ' one AddRange: Mono's Rows.Add per row is very slow
            Filtruj()
        End Sub

        Private Sub Buduj_Kolumny(typ As Type)
            _Typ = typ
            DGV.Columns.Clear()
            _Pola = Array.FindAll(typ.GetFields(BindingFlags.Public Or BindingFlags.Instance),
                                  Function(f) Prosty(f.FieldType) AndAlso f.Name <> "GUID" AndAlso f.Name <> "AutoIncrement_ID")
            _Tabela = New DataTable
            _Tabela.Columns.Add("AutoIncrement_ID", GetType(Integer))
            _Tabela.Columns.Add("GUID", GetType(String))
            If _Z_Zaznaczaniem Then
                DGV.Columns.Add(New DataGridViewCheckBoxColumn With {.Name = Kol_Check, .HeaderText = "", .Width = 28, .ReadOnly = True})
            End If
            Dodaj_Kolumne("AutoIncrement_ID", GetType(Integer))
            Dodaj_Kolumne("GUID", GetType(String))
            For Each f As FieldInfo In _Pola
                Dodaj_Kolumne(f.Name, If(f.FieldType.IsEnum, GetType(String), f.FieldType))
                _Tabela.Columns.Add(f.Name, If(f.FieldType.IsEnum, [Enum].GetUnderlyingType(f.FieldType), f.FieldType))
            Next
            For Each c As DataGridViewColumn In DGV.Columns
                c.SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            Ustaw_Kolumny()
        End Sub

        Private Sub Dodaj_Kolumne(nazwa As String, typ As Type)
            Dim c As DataGridViewColumn
            If typ Is GetType(Boolean) Then c = New DataGridViewCheckBoxColumn Else c = New DataGridViewTextBoxColumn
            c.Name = nazwa : c.HeaderText = nazwa : c.ValueType = typ : c.ReadOnly = True
            DGV.Columns.Add(c)
        End Sub

        ''' <summary>Applies the stored column settings and the edit switch: a column is editable only when
        ''' its setting says not read-only and the edit box is checked.</summary>
        Friend Sub Ustaw_Kolumny()
            If DGV Is Nothing Then Return
            Dim edycja As Boolean = _Edycja IsNot Nothing AndAlso _Edycja.Checked
            If Not edycja AndAlso DGV.IsCurrentCellInEditMode Then DGV.EndEdit()
            For Each c As DataGridViewColumn In DGV.Columns
                If c.Name = Kol_Check Then Continue For
                Dim u As Boolean() = Nothing
                _Kolumny.Ustawienia.TryGetValue(Kolumny_Class.Klucz(c.Name), u)
                c.ReadOnly = Not (edycja AndAlso u IsNot Nothing AndAlso Not u(0))
                If u IsNot Nothing Then c.Visible = u(1)
            Next
        End Sub

        ' ---------------------------------------------------------------- filters

        Private Sub Filtruj()
            If DGV Is Nothing OrElse _Tabela Is Nothing Then Ustaw_EnabledAfterCheck() : Return
            Dim dozwolone As HashSet(Of Integer) = Nothing
            If _Where.Trim() <> "" Then
                dozwolone = New HashSet(Of Integer)
                Try
                    For Each r As DataRow In _Tabela.Select(_Where)
                        dozwolone.Add(CInt(r("AutoIncrement_ID")) - 1)
                    Next
                Catch ex As Exception
                    System.Diagnostics.Debug.WriteLine("JKDGV_Class.DataSource_Where: " & ex.Message)
                    dozwolone = Nothing
                End Try
            End If
            Dim szukaj As String = If(_Filtr Is Nothing, "", _Filtr.Text.Trim())
            If DGV.IsCurrentCellInEditMode Then DGV.EndEdit()
            DGV.CurrentCell = Nothing
            For Each r As DataGridViewRow In DGV.Rows
                Dim widoczny As Boolean = (dozwolone Is Nothing OrElse dozwolone.Contains(r.Index)) AndAlso Zawiera(r, szukaj)
                If r.Visible <> widoczny Then r.Visible = widoczny
            Next
            Ustaw_EnabledAfterCheck()
        End Sub

        Private Function Zawiera(r As DataGridViewRow, szukaj As String) As Boolean
            If szukaj = "" Then Return True
            For Each c As DataGridViewCell In r.Cells
                If c.OwningColumn.Name <> Kol_Check AndAlso c.OwningColumn.Visible AndAlso c.Value IsNot Nothing AndAlso
                   c.Value.ToString().IndexOf(szukaj, StringComparison.CurrentCultureIgnoreCase) >= 0 Then Return True
            Next
            Return False
        End Function

        Private Function Zaznaczony(r As DataGridViewRow) As Boolean
            Dim v As Object = r.Cells(Kol_Check).Value
            Return v IsNot Nothing AndAlso Not TypeOf v Is DBNull AndAlso CBool(v)
        End Function

        Private Sub Ustaw_EnabledAfterCheck()
            Dim jest As Boolean = False
            If DGV IsNot Nothing AndAlso DGV.Columns.Contains(Kol_Check) Then
                For Each r As DataGridViewRow In DGV.Rows
                    If r.Visible AndAlso Zaznaczony(r) Then jest = True : Exit For
                Next
            End If
            For Each c As Control In _EnabledAfterCheck
                c.Enabled = jest
            Next
        End Sub

        ' ---------------------------------------------------------------- events

        Private Sub Przelacz(wiersz As Integer)
            If wiersz < 0 OrElse wiersz >= DGV.Rows.Count Then Return
            Dim c As DataGridViewCell = DGV.Rows(wiersz).Cells(Kol_Check)
            c.Value = Not Zaznaczony(DGV.Rows(wiersz))
            DGV.InvalidateCell(c)
            Ustaw_EnabledAfterCheck()
        End Sub

        Private Sub DGV_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGV.CellMouseClick
            If e.Button = MouseButtons.Left AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso
               DGV.Columns(e.ColumnIndex).Name = Kol_Check Then Przelacz(e.RowIndex)
        End Sub

        Private Sub DGV_KeyDown(sender As Object, e As KeyEventArgs) Handles DGV.KeyDown
            If e.KeyCode = Keys.Space AndAlso DGV.CurrentCell IsNot Nothing AndAlso Not DGV.IsCurrentCellInEditMode AndAlso
               DGV.Columns(DGV.CurrentCell.ColumnIndex).Name = Kol_Check Then
                Przelacz(DGV.CurrentCell.RowIndex) : e.Handled = True
            End If
        End Sub

        Private Sub DGV_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellDoubleClick
            If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso Not DGV.Columns(e.ColumnIndex).ReadOnly AndAlso
               Not DGV.IsCurrentCellInEditMode Then DGV.BeginEdit(True)
        End Sub

        ' Mono's editing box keeps Enter to itself: commit the edit there.
        Private Sub DGV_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles DGV.EditingControlShowing
            RemoveHandler e.Control.KeyDown, AddressOf Edycja_KeyDown
            AddHandler e.Control.KeyDown, AddressOf Edycja_KeyDown
        End Sub

        Private Sub Edycja_KeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Enter AndAlso DGV.IsCurrentCellInEditMode Then DGV.EndEdit() : e.Handled = True
        End Sub

        Private Sub DGV_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DGV.DataError
            e.ThrowException = False
        End Sub

        Private Sub _Edycja_CheckedChanged(sender As Object, e As EventArgs) Handles _Edycja.CheckedChanged
            Ustaw_Kolumny()
        End Sub

        Private Sub _Filtruj_Click(sender As Object, e As EventArgs) Handles _Filtruj.Click
            Filtruj()
        End Sub

        Private Sub _FiltrujKasuj_Click(sender As Object, e As EventArgs) Handles _FiltrujKasuj.Click
            If _Filtr IsNot Nothing Then _Filtr.Text = ""
            Filtruj()
        End Sub

        Private Sub _Filtr_TextChanged(sender As Object, e As EventArgs) Handles _Filtr.TextChanged
            If _AutoSzukanie IsNot Nothing AndAlso _AutoSzukanie.Checked Then Filtruj()
        End Sub

        Private Sub _Odswiez_Click(sender As Object, e As EventArgs) Handles _Odswiez.Click
            If _Typ IsNot Nothing Then Wypelnij(_Typ, _Dane)
        End Sub

    End Class

End Namespace
