' Replaces the maker's shared library JK_Bibliotekax_4 (colour/icon enums and the modal message JK_Komunikat).
Namespace JK_Bibliotekax_4

    Public Module JK_Funkcje_Graficzne

        Public Enum _Tlo
            SuperAdmin
            Zolte
            Niebieski
            _Kolor_Niebieski
        End Enum

        Public Enum _Ikona
            _Blad
            Ostrzezenie
            Info
            Ikona_Uwaga
        End Enum

        Public Enum _Button_Ikona
            Brak
            Blank
            OK
            ButtonOK_Ikona
        End Enum

        Public _Tlo_Blad As _Tlo = _Tlo.SuperAdmin
        Public _Ikona_Blad As _Ikona = _Ikona._Blad

        ''' <summary>Shows a modal message; "|" in the text is a line break. Button_1 gives OK,
        ''' Button_2 (only with przycisk2_Tekst) gives Cancel. The owner is wlasciciel when it is a Form.</summary>
        Public Function JK_Komunikat(tlo As _Tlo, ikona As _Ikona, tytul As String, tekst As String,
                                     Optional przycisk1_Tekst As String = "",
                                     Optional przycisk1_Ikona As _Button_Ikona = _Button_Ikona.OK,
                                     Optional przycisk2_Tekst As String = "",
                                     Optional przycisk2_Ikona As _Button_Ikona = _Button_Ikona.Brak,
                                     Optional flaga As Boolean = True,
                                     Optional int1 As Integer = -1,
                                     Optional domyslny As DialogResult = DialogResult.OK,
                                     Optional int2 As Integer = -1,
                                     Optional tekst3 As String = "",
                                     Optional przycisk3_Ikona As _Button_Ikona = _Button_Ikona.Brak,
                                     Optional wlasciciel As Object = Nothing) As DialogResult
            Using f As New Form_Komunikat(tlo, ikona, tytul, tekst, przycisk1_Tekst, przycisk2_Tekst, domyslny)
                Dim owner As Form = TryCast(wlasciciel, Form)
                If owner IsNot Nothing AndAlso Not owner.IsDisposed Then Return f.ShowDialog(owner)
                Return f.ShowDialog()
            End Using
        End Function

    End Module

    ''' <summary>The message window of JK_Komunikat.</summary>
    Public NotInheritable Class Form_Komunikat
        Inherits Form

        Public ReadOnly Label_Tekst As New Label With {.Name = "Label_Tekst", .AutoSize = True, .MaximumSize = New Size(560, 0)}
        Public ReadOnly Button_1 As New Button With {.Name = "Button_1", .DialogResult = DialogResult.OK, .AutoSize = True, .MinimumSize = New Size(90, 28)}
        Public ReadOnly Button_2 As Button

        Public Sub New(tlo As _Tlo, ikona As _Ikona, tytul As String, tekst As String, przycisk1 As String, przycisk2 As String, domyslny As DialogResult)
            Text = If(String.IsNullOrEmpty(tytul), Application.ProductName, tytul)
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False : MinimizeBox = False : ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterScreen
            Select Case tlo
                Case _Tlo.SuperAdmin : BackColor = Color.MistyRose
                Case _Tlo.Zolte : BackColor = Color.LightYellow
                Case _Tlo.Niebieski : BackColor = Color.AliceBlue
                Case Else : BackColor = Color.LightSteelBlue
            End Select
            Dim ikonaObraz As Icon
            Select Case ikona
                Case _Ikona._Blad : ikonaObraz = SystemIcons.Error
                Case _Ikona.Ostrzezenie : ikonaObraz = SystemIcons.Warning
                Case _Ikona.Ikona_Uwaga : ikonaObraz = SystemIcons.Exclamation
                Case Else : ikonaObraz = SystemIcons.Information
            End Select
            Dim obraz As New PictureBox With {.Image = ikonaObraz.ToBitmap(), .Size = New Size(36, 36), .SizeMode = PictureBoxSizeMode.CenterImage, .Location = New Point(12, 12)}
            Label_Tekst.Text = (If(tekst, "")).Replace("|", Environment.NewLine)
            Label_Tekst.Location = New Point(60, 14)
            Controls.Add(obraz)
            Controls.Add(Label_Tekst)
            Button_1.Text = If(String.IsNullOrEmpty(przycisk1), "OK", przycisk1)
            Dim przyciski As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.LeftToRight, .WrapContents = False}
            przyciski.Controls.Add(Button_1)
            AcceptButton = Button_1
            If Not String.IsNullOrEmpty(przycisk2) Then
                Button_2 = New Button With {.Name = "Button_2", .Text = przycisk2, .DialogResult = DialogResult.Cancel, .AutoSize = True, .MinimumSize = New Size(90, 28)}
                przyciski.Controls.Add(Button_2)
                CancelButton = Button_2
                If domyslny = DialogResult.Cancel Then AcceptButton = Button_2
            Else
                CancelButton = Button_1
            End If
            Controls.Add(przyciski)
            AddHandler Load, Sub()
                                 Dim dol As Integer = Math.Max(obraz.Bottom, Label_Tekst.Bottom) + 16
                                 Dim szer As Integer = Math.Max(Label_Tekst.Right, przyciski.Width + 12)
                                 przyciski.Location = New Point(Math.Max(12, szer - przyciski.Width), dol)
                                 ClientSize = New Size(Math.Max(szer + 12, 260), przyciski.Bottom + 12)
                                 ActiveControl = CType(AcceptButton, Control)
                             End Sub
        End Sub
    End Class

End Namespace
