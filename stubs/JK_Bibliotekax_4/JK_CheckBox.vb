' Replaces the maker's shared library JK_Bibliotekax_4 (a check box with its label).
Imports System.ComponentModel

Namespace JK_Bibliotekax_4

    ''' <summary>A CheckBox with a Label. Checked_Event is raised only when the user changes the box
    ''' (mouse or keyboard, on the box or its label), never when code sets Checked.</summary>
    Public Class JK_CheckBox
        Inherits UserControl

        Private ReadOnly _Box As New CheckBox With {.AutoSize = False, .BackColor = Color.Transparent, .Text = "", .CheckAlign = ContentAlignment.MiddleLeft}
        Private ReadOnly _Label As New Label With {.AutoSize = False, .BackColor = Color.Transparent, .TextAlign = ContentAlignment.MiddleLeft}
        Private _ZKodu As Boolean

        Public Event Checked_Event(e As EventArgs)

        Public Sub New()
            AutoSizeMode = AutoSizeMode.GrowOnly
            Controls.Add(_Box)
            Controls.Add(_Label)
            AddHandler _Box.CheckedChanged, AddressOf Box_CheckedChanged
            AddHandler _Label.Click, Sub()
                                         If Enabled Then _Box.Focus() : _Box.Checked = Not _Box.Checked
                                     End Sub
        End Sub

        <DefaultValue(False)>
        Public Property Checked As Boolean
            Get
                Return _Box.Checked
            End Get
            Set(value As Boolean)
                _ZKodu = True
                Try
                    _Box.Checked = value
                Finally
                    _ZKodu = False
                End Try
            End Set
        End Property

        ''' <summary>Kept for the designers; the box stays clickable either way.</summary>
        Public Property EditMode As Boolean

        Public Property Label_Text As String
            Get
                Return _Label.Text
            End Get
            Set(value As String)
                _Label.Text = value
                PerformLayout()
            End Set
        End Property

        Public Property Label_Text_Align As ContentAlignment
            Get
                Return _Label.TextAlign
            End Get
            Set(value As ContentAlignment)
                _Label.TextAlign = value
            End Set
        End Property

        ''' <summary>The data field the label would show; kept for the designers.</summary>
        Public Property Label_Text_DataPropertyName As String

        Private Sub Box_CheckedChanged(sender As Object, e As EventArgs)
            If Not _ZKodu Then RaiseEvent Checked_Event(EventArgs.Empty)
        End Sub

        Private Const Szerokosc_Pola As Integer = 18

        Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
            Dim t As Size = TextRenderer.MeasureText(If(_Label.Text, ""), _Label.Font)
            Return New Size(Szerokosc_Pola + 2 + t.Width + 4, Math.Max(18, t.Height) + 4)
        End Function

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            _Box.SetBounds(0, 0, Szerokosc_Pola, ClientSize.Height)
            _Label.SetBounds(Szerokosc_Pola + 2, 0, Math.Max(0, ClientSize.Width - Szerokosc_Pola - 2), ClientSize.Height)
        End Sub

    End Class

End Namespace
