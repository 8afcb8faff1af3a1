' Designer partial of a Form_Pusta-derived form that disposes its component container and declares
' shared fields: public group, price, VAT and grid values, plus private photo, file-path, PDF and
' compression state.
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports JK_Bibliotekax_4.JK_Bibliotekax
Imports JK_Bibliotekax_4.JK_Bibliotekax.JestemNaSerwerze
Imports JK_Bibliotekax_4.GlobalConst
Imports CDNTwrb1
Imports System.Data.SqlClient

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form31
    Inherits JK_Bibliotekax_4.Form_Pusta

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally guarantees MyBase.Dispose runs even if disposing the container throws.
        Try
            ' Components are released only on an explicit Dispose (disposing True), not during
            ' finalization.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public GrupaID As Integer
    Public GrupaNazwa As String

    ''' <summary>
    ''' Price and VAT rate are held as String, so any arithmetic must parse them first.
    ''' </summary>
    Public Cena_Pierwotna As String
    Public Stawka_VAT As String

    Public JKDGV_Towary As JK_Bibliotekax_4.JKDGV_Class

    Public _Czy_Wiele_Towarow As Boolean

    Private Przedrostek_Nazwy_Pliku As String

    ''' <summary>
    ''' Declared as Object, unlike Atrybut1, so calls through it are late-bound.
    ''' </summary>
    Private _ATR_Zdjecie As Object
    Private Atrybut1 As CDNTwrb1.TwrAtrybut
    Private _sciezka_do_foto As String
    Private Zapisuj_Dane_Binarne_Jako As String
    Private _czy_to_PDF As Boolean
    Private _Folder_tymczasowy_foto As String
    ''' <summary>
    ''' The photo compression settings ("JK_Form_KomprsjaZdjec_*"), read by Odczytaj_Ustawienia_Zdjec.
    ''' </summary>
    Private Kompresja_Postep As Integer
    Private Kompresja_WielkoscwBajtach As Integer
    Private Kompresja_Wysokosc As Integer
    Private Kompresja_Szerokosc As Integer
    Private Kompresja_ObaWymiaryDocelowe As Boolean
    Private Kompresja_ObaWymiary As Boolean
    Private Kompresja_Wymiary As Boolean
    Private Kompresja_Waga As Boolean
    Private Kompresja_JedenWymiar As Boolean

End Class
