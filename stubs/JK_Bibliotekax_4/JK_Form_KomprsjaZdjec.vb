' Replaces the maker's shared library JK_Bibliotekax_4 (picture compression settings and the compression itself).
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO

Namespace JK_Bibliotekax_4

    ''' <summary>Edits the "JK_Form_KomprsjaZdjec_*" settings of the owner form's selected company.</summary>
    Public Class JK_Form_KomprsjaZdjec
        Inherits Form

        Public TSSL_Label_Tytul As New ToolStripStatusLabel With {.Name = "TSSL_Label_Tytul", .Text = "Kompresja zdjęć"}
        Public ReadOnly CheckBox_Kompresja As New CheckBox With {.Name = "CheckBox_Kompresja", .Text = "Kompresuj zdjęcia", .AutoSize = True, .Location = New Point(12, 12)}
        Public ReadOnly RadioButton_Wymiary As New RadioButton With {.Text = "według wymiarów", .AutoSize = True, .Location = New Point(10, 20)}
        Public ReadOnly RadioButton_Waga As New RadioButton With {.Text = "według wielkości pliku", .AutoSize = True, .Location = New Point(190, 20)}
        Public ReadOnly RadioButton_ObaWymiary As New RadioButton With {.Text = "gdy oba wymiary są większe", .AutoSize = True, .Location = New Point(10, 20)}
        Public ReadOnly RadioButton_JedenWymiar As New RadioButton With {.Text = "gdy jeden wymiar jest większy", .AutoSize = True, .Location = New Point(205, 20)}
        Public ReadOnly NumericUpDown_Szerokosc As New NumericUpDown With {.Maximum = 20000, .Location = New Point(130, 48), .Width = 80}
        Public ReadOnly NumericUpDown_Wysokosc As New NumericUpDown With {.Maximum = 20000, .Location = New Point(130, 76), .Width = 80}
        Public ReadOnly CheckBox_ObaWymiaryDocelowe As New CheckBox With {.Text = "dokładnie do obu wymiarów docelowych", .AutoSize = True, .Location = New Point(10, 104)}
        Public ReadOnly NumericUpDown_WielkoscwBajtach As New NumericUpDown With {.Maximum = 100000000, .Increment = 10000, .Location = New Point(220, 240), .Width = 110}
        Public ReadOnly NumericUpDown_Postep_Kompresji As New NumericUpDown With {.Maximum = 90, .Location = New Point(220, 268), .Width = 110}
        Public ReadOnly TextBox_Przedrostek_Nazy_Pliku As New TextBox With {.Location = New Point(220, 296), .Width = 188}
        Public ReadOnly Button_Zapisz As New Button With {.Name = "Button_Zapisz", .Text = "Zapisz", .Location = New Point(236, 334), .Size = New Size(80, 28)}
        Public ReadOnly Button_Anuluj As New Button With {.Name = "Button_Anuluj", .Text = "Anuluj", .Location = New Point(328, 334), .Size = New Size(80, 28), .DialogResult = DialogResult.Cancel}

        Public Sub New()
            Text = "Kompresja zdjęć"
            ClientSize = New Size(420, 396)
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False : MinimizeBox = False
            StartPosition = FormStartPosition.CenterParent
            Dim sposob As New GroupBox With {.Text = "Sposób", .Location = New Point(12, 40), .Size = New Size(396, 50)}
            sposob.Controls.AddRange({RadioButton_Wymiary, RadioButton_Waga})
            Dim wymiary As New GroupBox With {.Text = "Wymiary (piksele)", .Location = New Point(12, 96), .Size = New Size(396, 132)}
            wymiary.Controls.AddRange({RadioButton_ObaWymiary, RadioButton_JedenWymiar,
                New Label With {.Text = "Szerokość:", .AutoSize = True, .Location = New Point(10, 50)}, NumericUpDown_Szerokosc,
                New Label With {.Text = "Wysokość:", .AutoSize = True, .Location = New Point(10, 78)}, NumericUpDown_Wysokosc,
                CheckBox_ObaWymiaryDocelowe})
            Dim ss As New StatusStrip
            ss.Items.Add(TSSL_Label_Tytul)
            Controls.AddRange({CheckBox_Kompresja, sposob, wymiary,
                New Label With {.Text = "Wielkość pliku (bajty):", .AutoSize = True, .Location = New Point(12, 242)}, NumericUpDown_WielkoscwBajtach,
                New Label With {.Text = "Postęp kompresji / tolerancja (%):", .AutoSize = True, .Location = New Point(12, 270)}, NumericUpDown_Postep_Kompresji,
                New Label With {.Text = "Przedrostek nazwy pliku:", .AutoSize = True, .Location = New Point(12, 298)}, TextBox_Przedrostek_Nazy_Pliku,
                Button_Zapisz, Button_Anuluj, ss})
            CancelButton = Button_Anuluj
            AddHandler Load, AddressOf Wczytaj
            AddHandler Button_Zapisz.Click, AddressOf Zapisz
        End Sub

        Private Function Baza() As String
            Dim f As Form_Pusta = TryCast(Owner, Form_Pusta)
            If f Is Nothing OrElse f.TSCB_Wielofirmowosc.SelectedItem Is Nothing Then Return ""
            Return CStr(f.TSCB_Wielofirmowosc.SelectedItem.value)
        End Function

        Private Function Czytaj(nazwa As String, domyslna As String) As String
            Return JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci(Baza(), JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Parametr_Program,
                "JK_Form_KomprsjaZdjec_" & nazwa, JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum.Pojedynczy, , , , , domyslna)(0)(1)
        End Function

        Private Shared Sub Liczba(n As NumericUpDown, tekst As String)
            Dim v As Decimal
            If Decimal.TryParse(tekst, v) Then n.Value = Math.Min(n.Maximum, Math.Max(n.Minimum, v))
        End Sub

        Private Sub Wczytaj(sender As Object, e As EventArgs)
            CheckBox_Kompresja.Checked = Czytaj("", "0") = "1"
            RadioButton_Waga.Checked = Czytaj("Waga", "0") = "1"
            RadioButton_Wymiary.Checked = Not RadioButton_Waga.Checked
            RadioButton_ObaWymiary.Checked = Czytaj("ObaWymiary", "0") = "1"
            RadioButton_JedenWymiar.Checked = Not RadioButton_ObaWymiary.Checked
            Liczba(NumericUpDown_Szerokosc, Czytaj("Szerokosc", "1024"))
            Liczba(NumericUpDown_Wysokosc, Czytaj("Wysokosc", "768"))
            CheckBox_ObaWymiaryDocelowe.Checked = Czytaj("ObaWymiaryDocelowe", "0") = "1"
            Liczba(NumericUpDown_WielkoscwBajtach, Czytaj("WielkoscwBajtach", "500000"))
            Liczba(NumericUpDown_Postep_Kompresji, Czytaj("Postep_Kompresji", "10"))
            TextBox_Przedrostek_Nazy_Pliku.Text = Czytaj("Przedrostek_Nazy_Pliku", "")
        End Sub

        Private Sub Zapisz(sender As Object, e As EventArgs)
            Dim b As String = Baza()
            Dim z = Sub(nazwa As String, wartosc As String) JK_CFG.JK_CFG_Parametr_Zapisz_Wartosc("JK_Form_KomprsjaZdjec_" & nazwa, wartosc, b)
            Dim t = Function(v As Boolean) If(v, "1", "0")
            z("", t(CheckBox_Kompresja.Checked))
            z("Wymiary", t(RadioButton_Wymiary.Checked))
            z("Waga", t(RadioButton_Waga.Checked))
            z("ObaWymiary", t(RadioButton_ObaWymiary.Checked))
            z("JedenWymiar", t(RadioButton_JedenWymiar.Checked))
            z("Szerokosc", CInt(NumericUpDown_Szerokosc.Value).ToString())
            z("Wysokosc", CInt(NumericUpDown_Wysokosc.Value).ToString())
            z("ObaWymiaryDocelowe", t(CheckBox_ObaWymiaryDocelowe.Checked))
            z("WielkoscwBajtach", CInt(NumericUpDown_WielkoscwBajtach.Value).ToString())
            z("Postep_Kompresji", CInt(NumericUpDown_Postep_Kompresji.Value).ToString())
            z("Przedrostek_Nazy_Pliku", TextBox_Przedrostek_Nazy_Pliku.Text)
            DialogResult = DialogResult.OK
        End Sub

    End Class

    Public Module JK_Form_KomprsjaZdjec_Module

        ''' <summary>Scales folder+nazwa to fit szerokosc x wysokosc (exactly both when obaWymiaryDocelowe) and
        ''' writes folderTymczasowy &amp; "_" &amp; nazwa (PNG/BMP kept, else JPEG at quality 100 - postepKompresji).</summary>
        Public Sub JK_Kompresuj_Zdjecie_Do_Wymiarow(folder As String, nazwa As String, folderTymczasowy As String, x As Integer,
                                                    szerokosc As Integer, wysokosc As Integer, obaWymiaryDocelowe As Boolean, postepKompresji As Integer)
            Using zrodlo As Image = Wczytaj_Obraz(folder & nazwa)
                Dim w As Integer = szerokosc, h As Integer = wysokosc
                If Not obaWymiaryDocelowe Then
                    Dim skala As Double = Math.Min(1.0, Math.Min(szerokosc / zrodlo.Width, wysokosc / zrodlo.Height))
                    w = Math.Max(1, CInt(zrodlo.Width * skala)) : h = Math.Max(1, CInt(zrodlo.Height * skala))
                End If
                Using cel As New Bitmap(Math.Max(1, w), Math.Max(1, h))
                    Using g As Graphics = Graphics.FromImage(cel)
                        g.InterpolationMode = InterpolationMode.HighQualityBicubic
                        g.DrawImage(zrodlo, 0, 0, cel.Width, cel.Height)
                    End Using
                    Dim plik As String = folderTymczasowy & "_" & nazwa
                    Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(plik)))
                    Dim rozszerzenie As String = Path.GetExtension(nazwa).ToUpperInvariant()
                    If rozszerzenie = ".PNG" Then
                        cel.Save(plik, ImageFormat.Png)
                    ElseIf rozszerzenie = ".BMP" Then
                        cel.Save(plik, ImageFormat.Bmp)
                    Else
                        File.WriteAllBytes(plik, Jpeg(cel, Math.Max(10, Math.Min(100, 100 - postepKompresji))))
                    End If
                End Using
            End Using
        End Sub

        ''' <summary>Re-encodes folder+nazwa as JPEG with falling quality until its size is at most
        ''' rozmiarDocelowy * (1 + tolerancja/100) or the quality reaches 10; writes folderTymczasowy &amp; "_" &amp; nazwa.</summary>
        Public Sub JK_Kompresuj_Zdjecie(folder As String, nazwa As String, folderTymczasowy As String, rozmiar As Integer,
                                        rozmiarDocelowy As Integer, tolerancja As Integer)
            Dim limit As Long = CLng(rozmiarDocelowy * (1 + tolerancja / 100.0))
            Dim dane As Byte() = Nothing
            Using zrodlo As Image = Wczytaj_Obraz(folder & nazwa)
                For jakosc As Integer = 90 To 10 Step -10
                    dane = Jpeg(zrodlo, jakosc)
                    If dane.Length <= limit Then Exit For
                Next
            End Using
            Dim plik As String = folderTymczasowy & "_" & nazwa
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(plik)))
            File.WriteAllBytes(plik, dane)
        End Sub

        ''' <summary>Loads a picture without keeping its file locked.</summary>
        Private Function Wczytaj_Obraz(plik As String) As Image
            Using ms As New MemoryStream(File.ReadAllBytes(plik)), obraz As Image = Image.FromStream(ms)
                Return New Bitmap(obraz)
            End Using
        End Function

        Private Function Jpeg(obraz As Image, jakosc As Integer) As Byte()
            Dim kodek As ImageCodecInfo = Array.Find(ImageCodecInfo.GetImageEncoders(), Function(c) c.FormatID = ImageFormat.Jpeg.Guid)
            Using p As New EncoderParameters(1), ms As New MemoryStream
                p.Param(0) = New EncoderParameter(Encoder.Quality, CLng(jakosc))
                obraz.Save(ms, kodek, p)
                Return ms.ToArray()
            End Using
        End Function

    End Module

End Namespace
