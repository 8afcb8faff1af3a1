' Replaces the maker's shared library JK_Bibliotekax_4 (additional parameters kept in the registry, and their editor).
Imports Microsoft.Win32

Namespace JK_Bibliotekax_4

    Public Module JK_Rejestry

        Friend Const Klucz_Parametrow As String = "Software\JK_Import_Towarow\Parametry"

        ''' <summary>The stored value of the parameter, else its registered default, else "".</summary>
        Public Function Rejestr_Odczytaj(nazwa As String, Optional x As Boolean = False) As Object
            Using k As RegistryKey = Registry.CurrentUser.OpenSubKey(Klucz_Parametrow)
                Dim v As Object = If(k Is Nothing, Nothing, k.GetValue(nazwa))
                If v IsNot Nothing Then Return v
            End Using
            Dim p As MyApp_Par_Dodatkowe_Class.Parametr = JK_Module1.MyApp_Par_Dodatkowe.Znajdz(nazwa)
            Return If(p Is Nothing, "", p.Domyslna)
        End Function

        ''' <summary>Stores domyslna when nothing is stored yet; returns the stored value.</summary>
        Public Function Rejestr_Odczytaj_DopiszJakNieMa(nazwa As String, domyslna As Object) As Object
            Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(Klucz_Parametrow)
                Dim v As Object = k.GetValue(nazwa)
                If v IsNot Nothing Then Return v
                k.SetValue(nazwa, If(domyslna, "").ToString())
                Return If(domyslna, "").ToString()
            End Using
        End Function

        Friend Sub Rejestr_Zapisz(nazwa As String, wartosc As String)
            Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(Klucz_Parametrow)
                k.SetValue(nazwa, If(wartosc, ""))
            End Using
        End Sub

    End Module

    Public Module JK_Module1

        ''' <summary>The program's additional parameters (name, default, group, options).</summary>
        Public MyApp_Par_Dodatkowe As New MyApp_Par_Dodatkowe_Class

        ''' <summary>Opens the editor of the registered parameters (Form_Pusta's TSMI_Konfiguracja).</summary>
        Public Sub Pokaz_Edytor_Parametrow(Optional owner As Form = Nothing)
            Using f As New Form_Parametry
                f.ShowDialog(owner)
            End Using
        End Sub

    End Module

    Public Class MyApp_Par_Dodatkowe_Class

        Public Class Parametr
            Public Nazwa As String
            Public Domyslna As String
            Public Grupa As String
            Public Opcje As String()
        End Class

        Public ReadOnly Lista As New List(Of Parametr)

        ''' <summary>Registers a parameter; registering the same name again replaces it.</summary>
        Public Sub AddNew(nazwa As String, domyslna As String, Optional grupa As String = "", Optional opcje() As String = Nothing)
            Dim p As Parametr = Znajdz(nazwa)
            If p Is Nothing Then p = New Parametr With {.Nazwa = nazwa} : Lista.Add(p)
            p.Domyslna = If(domyslna, "") : p.Grupa = If(grupa, "") : p.Opcje = opcje
        End Sub

        Public Function Znajdz(nazwa As String) As Parametr
            Return Lista.Find(Function(p) String.Equals(p.Nazwa, nazwa, StringComparison.OrdinalIgnoreCase))
        End Function

    End Class

    ''' <summary>Editor of the registered parameters: a grid of Grupa, Nazwa, Wartość. A value without options
    ''' is edited in its cell; one with options is chosen from the list under the grid (Mono's combo-box cells
    ''' lose their value when edited).</summary>
    Public Class Form_Parametry
        Inherits Form

        Public ReadOnly DGV_Parametry As New DataGridView With {.Name = "DGV_Parametry", .Dock = DockStyle.Fill, .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .MultiSelect = False, .SelectionMode = DataGridViewSelectionMode.CellSelect,
            .EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
        Public ReadOnly ComboBox_Opcje As New ComboBox With {.Name = "ComboBox_Opcje", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(70, 10), .Width = 260, .Enabled = False}
        Public ReadOnly Button_Zapisz As New Button With {.Name = "Button_Zapisz", .Text = "Zapisz", .Size = New Size(90, 28)}
        Public ReadOnly Button_Anuluj As New Button With {.Name = "Button_Anuluj", .Text = "Anuluj", .Size = New Size(90, 28), .DialogResult = DialogResult.Cancel}
        Private ReadOnly _Opcje As New Dictionary(Of Integer, String())
        Private _Wypelniam As Boolean

        Public Sub New()
            Text = "Konfiguracja - parametry"
            Size = New Size(820, 420)
            StartPosition = FormStartPosition.CenterParent
            Dim dol As New Panel With {.Dock = DockStyle.Bottom, .Height = 44}
            Button_Anuluj.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            Button_Zapisz.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            Button_Anuluj.Location = New Point(dol.Width - 100, 8)
            Button_Zapisz.Location = New Point(dol.Width - 196, 8)
            dol.Controls.AddRange({New Label With {.Text = "Wartość:", .AutoSize = True, .Location = New Point(8, 14)}, ComboBox_Opcje, Button_Zapisz, Button_Anuluj})
            Controls.Add(DGV_Parametry) : Controls.Add(dol)
            CancelButton = Button_Anuluj
            With DGV_Parametry.Columns
                .Add(New DataGridViewTextBoxColumn With {.Name = "Grupa", .HeaderText = "Grupa", .ReadOnly = True, .FillWeight = 20})
                .Add(New DataGridViewTextBoxColumn With {.Name = "Nazwa", .HeaderText = "Nazwa", .ReadOnly = True, .FillWeight = 45})
                .Add(New DataGridViewTextBoxColumn With {.Name = "Wartosc", .HeaderText = "Wartość", .FillWeight = 35})
            End With
            For Each c As DataGridViewColumn In DGV_Parametry.Columns
                c.SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            Dim lista As New List(Of MyApp_Par_Dodatkowe_Class.Parametr)(JK_Module1.MyApp_Par_Dodatkowe.Lista)
            lista.Sort(Function(a, b) String.Compare(a.Grupa, b.Grupa, StringComparison.CurrentCulture))
            For Each p In lista
                Dim i As Integer = DGV_Parametry.Rows.Add(p.Grupa, p.Nazwa, Rejestr_Odczytaj(p.Nazwa).ToString())
                If p.Opcje IsNot Nothing AndAlso p.Opcje.Length > 0 Then
                    _Opcje(i) = p.Opcje
                    DGV_Parametry.Rows(i).Cells("Wartosc").ReadOnly = True
                End If
            Next
            AddHandler DGV_Parametry.CurrentCellChanged, AddressOf Pokaz_Opcje
            AddHandler ComboBox_Opcje.SelectedIndexChanged, AddressOf Wybrano_Opcje
            AddHandler Button_Zapisz.Click, AddressOf Zapisz
        End Sub

        ''' <summary>Fills the list under the grid with the options of the current row.</summary>
        Private Sub Pokaz_Opcje(sender As Object, e As EventArgs)
            Dim opcje As String() = Nothing
            Dim c As DataGridViewCell = DGV_Parametry.CurrentCell
            _Wypelniam = True
            ComboBox_Opcje.Items.Clear()
            If c IsNot Nothing AndAlso _Opcje.TryGetValue(c.RowIndex, opcje) Then
                Dim wartosc As String = If(DGV_Parametry.Rows(c.RowIndex).Cells("Wartosc").Value, "").ToString()
                ComboBox_Opcje.Items.AddRange(opcje)
                If Not ComboBox_Opcje.Items.Contains(wartosc) Then ComboBox_Opcje.Items.Add(wartosc)
                ComboBox_Opcje.SelectedItem = wartosc
            End If
            ComboBox_Opcje.Enabled = opcje IsNot Nothing
            _Wypelniam = False
        End Sub

        Private Sub Wybrano_Opcje(sender As Object, e As EventArgs)
            If _Wypelniam OrElse DGV_Parametry.CurrentCell Is Nothing OrElse ComboBox_Opcje.SelectedItem Is Nothing Then Return
            DGV_Parametry.Rows(DGV_Parametry.CurrentCell.RowIndex).Cells("Wartosc").Value = ComboBox_Opcje.SelectedItem.ToString()
        End Sub

        Private Sub Zapisz(sender As Object, e As EventArgs)
            DGV_Parametry.EndEdit()
            For Each r As DataGridViewRow In DGV_Parametry.Rows
                Rejestr_Zapisz(r.Cells("Nazwa").Value.ToString(), If(r.Cells("Wartosc").Value, "").ToString())
            Next
            DialogResult = DialogResult.OK
        End Sub

    End Class

End Namespace
