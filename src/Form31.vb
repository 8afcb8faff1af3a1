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
        Try
            ' The component list is touched only on an explicit Dispose; from a finalizer
            ' (disposing False) managed objects may already be gone. The list stays Nothing when
            ' the designer created no components.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base form always releases its window handle and controls,
            ' even if disposing the component list throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public GrupaID As Integer
    Public GrupaNazwa As String

    Public Cena_Pierwotna As String
    Public Stawka_VAT As String

    Public x As JK_Bibliotekax_4.JKDGV_Class

    Public _Czy_Wiele_Towarow As Boolean

    Private TextBox_Przedrostek_Nazy_Pliku As String

    Private _ATR_Zdjecie As Object
    ''' <summary>
    ''' Dispose above does not release this attribute object; it is not in the component list.
    ''' </summary>
    Private Atrybut1 As CDNTwrb1.TwrAtrybut
    Private _sciezka_do_foto As String
    Private czy_jako_Atr As String
    Private _czy_to_PDF As Boolean
    Private _Folder_tymczasowy_foto1 As String
    ''' <summary>
    ''' Despite their control-style names, these fields hold plain numbers and flags, not controls,
    ''' so no designer code creates or disposes them.
    ''' </summary>
    Private NumericUpDown_Postep_Kompresji As Integer
    Private NumericUpDown_WielkoscwBajtach As Integer
    Private NumericUpDown_Wysokosc As Integer
    Private NumericUpDown_Szerokosc As Integer
    Private RadioButton_ObaWymiaryDocelowe As Boolean
    Private RadioButton_ObaWymiary As Boolean
    Private RadioButton_Wymiary As Boolean
    Private RadioButton_Waga As Boolean
    Private RadioButton_JedenWymiar As Boolean

End Class
