' Replaces the maker's shared library JK_Bibliotekax_4 (the status window of long operations).
Namespace JK_Bibliotekax_4

    Public Module Module_Form_Status

        ''' <summary>Set when a "#C" (error) line is added; cleared by Form_Status_Kasuj_Poprzedne_Statusy.</summary>
        Public Form_Status_Status_Blad As Boolean

        Private _Okno As Form_Status
        Private ReadOnly _Linie As New List(Of String)

        ''' <summary>Shows the status window (created on first use, again after it was closed) and adds the
        ''' line. A leading "#C" marks an error, "#P" a skipped item, "#S" a step.</summary>
        Public Sub Form_Status_Dodaj_Opis(tekst As String, Optional a As Boolean = False, Optional b As String = "",
                                          Optional c As Boolean = False, Optional d As Boolean = False)
            Dim linia As String = Opis_Linii(tekst)
            _Linie.Add(linia)
            If _Okno Is Nothing OrElse _Okno.IsDisposed Then
                _Okno = New Form_Status
                _Okno.ListBox_Opisy.Items.AddRange(_Linie.ToArray())
            Else
                _Okno.ListBox_Opisy.Items.Add(linia)
            End If
            If Not _Okno.Visible Then _Okno.Show()
            _Okno.ListBox_Opisy.TopIndex = Math.Max(0, _Okno.ListBox_Opisy.Items.Count - 1)
            _Okno.Refresh()
        End Sub

        ''' <summary>A debug line: only to the debug output.</summary>
        Public Sub Form_Status_Dodaj_Opis_Debug(tekst As String, Optional a As Boolean = False, Optional b As String = "", Optional c As Boolean = False)
            System.Diagnostics.Debug.WriteLine(tekst)
        End Sub

        Public Sub Form_Status_Kasuj_Poprzedne_Statusy()
            _Linie.Clear()
            Form_Status_Status_Blad = False
            If _Okno IsNot Nothing AndAlso Not _Okno.IsDisposed Then _Okno.ListBox_Opisy.Items.Clear()
        End Sub

        Public Sub Form_Status_Zamknij_Okno()
            If _Okno IsNot Nothing AndAlso Not _Okno.IsDisposed Then _Okno.Close()
            _Okno = Nothing
        End Sub

        ''' <summary>Adds "#C" + text + ": " + the exception's message as an error line.</summary>
        Public Sub _Bledy_Obsluga_Komunikatow_Catch(tekst As String, ex As Exception, tlo As _Tlo, ikona As _Ikona)
            tekst = If(tekst, "")
            If Not tekst.StartsWith("#C") Then tekst = "#C" & tekst
            Form_Status_Dodaj_Opis(tekst & ": " & If(ex Is Nothing, "", ex.Message))
        End Sub

        ''' <summary>The shown line: marker removed, line breaks flattened, errors prefixed "BŁĄD: ".</summary>
        Private Function Opis_Linii(tekst As String) As String
            tekst = If(tekst, "").Replace(vbCrLf, " ").Replace(vbLf, " ").Replace(vbCr, " ")
            Select Case If(tekst.Length >= 2, tekst.Substring(0, 2), "")
                Case "#C"
                    Form_Status_Status_Blad = True
                    Return "BŁĄD: " & tekst.Substring(2).Trim()
                Case "#P" : Return "Pominięto: " & tekst.Substring(2).Trim()
                Case "#S" : Return "    " & tekst.Substring(2).Trim()
            End Select
            Return tekst
        End Function

    End Module

    ''' <summary>The status window: one ListBox of lines, errors in red, skipped items in grey.</summary>
    Public Class Form_Status
        Inherits Form

        Public ReadOnly ListBox_Opisy As New ListBox With {.Name = "ListBox_Opisy", .Dock = DockStyle.Fill, .HorizontalScrollbar = True,
                                                             .DrawMode = DrawMode.OwnerDrawFixed, .IntegralHeight = False, .BackColor = Color.White}

        Public Sub New()
            Text = "Status"
            Size = New Size(720, 360)
            StartPosition = FormStartPosition.CenterScreen
            ShowInTaskbar = False
            Controls.Add(ListBox_Opisy)
            AddHandler ListBox_Opisy.DrawItem, AddressOf Rysuj
        End Sub

        Private Sub Rysuj(sender As Object, e As DrawItemEventArgs)
            e.DrawBackground()
            If e.Index < 0 Then Return
            Dim s As String = ListBox_Opisy.Items(e.Index).ToString()
            Dim kolor As Color = e.ForeColor
            If (e.State And DrawItemState.Selected) = 0 Then
                If s.StartsWith("BŁĄD: ") Then kolor = Color.Red Else If s.StartsWith("Pominięto: ") Then kolor = Color.Gray
            End If
            TextRenderer.DrawText(e.Graphics, s, e.Font, e.Bounds, kolor, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPrefix)
        End Sub
    End Class

End Namespace
