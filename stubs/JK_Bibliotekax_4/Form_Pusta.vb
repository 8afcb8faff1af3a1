' Replaces the maker's shared library JK_Bibliotekax_4 (the empty base form of the program's windows).
Namespace JK_Bibliotekax_4

    ''' <summary>Base form: a top strip with the company list and "Konfiguracja", a bottom status strip, and
    ''' the small _Form_Opcje panel the designers place.</summary>
    Public Class Form_Pusta
        Inherits Form

        Public WithEvents SS_Gorny As New MenuStrip With {.Name = "SS_Gorny", .Dock = DockStyle.Top}
        Public WithEvents TSCB_Wielofirmowosc As New ToolStripComboBox With {.Name = "TSCB_Wielofirmowosc", .DropDownStyle = ComboBoxStyle.DropDownList, .AutoSize = False, .Width = 260}
        Public WithEvents TSMI_Konfiguracja As New ToolStripMenuItem With {.Name = "TSMI_Konfiguracja", .Text = "Konfiguracja"}
        Public WithEvents SS_Dolny As New StatusStrip With {.Name = "SS_Dolny", .Dock = DockStyle.Bottom}
        Public TSL_Status As New ToolStripStatusLabel With {.Name = "TSL_Status", .Spring = True, .TextAlign = ContentAlignment.MiddleLeft}
        Public TS_ProgressBar As New ToolStripProgressBar With {.Name = "TS_ProgressBar", .Visible = False}
        Public _Form_Opcje As New Panel With {.Name = "_Form_Opcje", .Size = New Size(1, 1), .Visible = False}

        Public Sub New()
            SS_Gorny.Items.Add(TSCB_Wielofirmowosc)
            SS_Gorny.Items.Add(TSMI_Konfiguracja)
            SS_Dolny.Items.Add(TSL_Status)
            SS_Dolny.Items.Add(TS_ProgressBar)
            Controls.Add(_Form_Opcje)
            Controls.Add(SS_Gorny)
            Controls.Add(SS_Dolny)
            MainMenuStrip = SS_Gorny
        End Sub

        Private Sub TSMI_Konfiguracja_Click(sender As Object, e As EventArgs) Handles TSMI_Konfiguracja.Click
            JK_Module1.Pokaz_Edytor_Parametrow(Me)
        End Sub

    End Class

End Namespace
