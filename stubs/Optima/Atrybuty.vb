' Stands in for the ERP's COM objects (CDNTwrb1): attribute definitions, goods attributes,
' binary data and the goods' attachments. Written from what the program calls.
Option Strict Off
Imports System.Data
Imports System.Runtime.InteropServices
Imports CDNBase

Namespace CDNTwrb1

    Public Enum KompresjaPlikuEnum
        cKpDomyslnie
        KompresjaPliku_Brak
    End Enum

    Public Enum TCdnPlikMode
        cPlikMode_BinaryLink
        cPlikMode_Binary = 2
    End Enum

    Public Enum TTwrZalacznikTyp
        cTwrZalacznikTypInfo = 4
    End Enum

    ''' <summary>Attribute definitions (CDN.DefAtrybuty).</summary>
    Public Class DefAtrybuty
        Private ReadOnly _s As AdoSession
        Friend Sub New(session As AdoSession)
            _s = session
        End Sub

        ''' <summary>The definition selected by filter (" DeA_Kod = 'X' "); throws when none.</summary>
        Default Public ReadOnly Property Item(filter As String) As DefAtrybut
            Get
                Dim r = _s.Db.Rows("SELECT DeA_DeAId, DeA_Kod, DeA_Format FROM CDN.DefAtrybuty WHERE " & filter)
                If r.Count = 0 Then Throw New COMException("Nie znaleziono definicji atrybutu: " & filter)
                Return New DefAtrybut With {.ID = CInt(r(0)(0)), .Kod = CStr(r(0)(1)), .Format = CInt(If(r(0)(2), 0))}
            End Get
        End Property
    End Class

    Public Class DefAtrybut
        Public Property ID As Integer
        Public Property Kod As String
        ''' <summary>5 = picture (binary); other formats hold text.</summary>
        Public Property Format As Integer
    End Class

    ''' <summary>The attributes added to a goods; Save writes one row per definition and goods.</summary>
    Public Class TwrAtrybuty
        Private ReadOnly _nowe As New List(Of TwrAtrybutClass)

        Public Function AddNew() As TwrAtrybutClass
            Dim a As New TwrAtrybutClass()
            _nowe.Add(a)
            Return a
        End Function

        Friend Sub Zapisz(db As Login, twrId As Integer)
            For Each a In _nowe
                ' A goods holds a definition once: an existing row of it is overwritten.
                Dim id = db.Scalar("SELECT TwA_TwAId FROM CDN.TwrAtrybuty WHERE TwA_TwrId = @TwrId AND TwA_DeAId = @DeAId",
                                   Login.Prm("@TwrId", twrId), Login.Prm("@DeAId", a.DeAID))
                Dim prm = {Login.Prm("@TwrId", twrId), Login.Prm("@DeAId", a.DeAID), Login.Prm("@Wartosc", a.Wartosc & ""),
                           Login.PrmId("@DABID", a.DABID), Login.Prm("@ESklep", a.ESklep)}
                If id Is Nothing OrElse IsDBNull(id) Then
                    db.Scalar("INSERT INTO CDN.TwrAtrybuty (TwA_TwrId, TwA_DeAId, TwA_WartoscTxt, TwA_DABID, TwA_ESklep) VALUES (@TwrId, @DeAId, @Wartosc, @DABID, @ESklep)", prm)
                Else
                    db.Scalar("UPDATE CDN.TwrAtrybuty SET TwA_WartoscTxt = @Wartosc, TwA_DABID = @DABID, TwA_ESklep = @ESklep WHERE TwA_TwrId = @TwrId AND TwA_DeAId = @DeAId", prm)
                End If
            Next
            _nowe.Clear()
        End Sub
    End Class

    Public Interface TwrAtrybut
        Property DeAID As Integer
        Property Wartosc As String
        Property DefAtrybut As DefAtrybut
        Property ESklep As Integer
        Property DABID As Integer
    End Interface

    Public Class TwrAtrybutClass
        Implements TwrAtrybut
        Private _def As DefAtrybut

        Public Property DeAID As Integer Implements TwrAtrybut.DeAID
        Public Property Wartosc As String = "" Implements TwrAtrybut.Wartosc
        Public Property ESklep As Integer Implements TwrAtrybut.ESklep
        ''' <summary>The binary data (CDN.DaneBinarne) of a picture attribute; 0 = none.</summary>
        Public Property DABID As Integer Implements TwrAtrybut.DABID
        ''' <summary>Setting the definition sets DeAID.</summary>
        Public Property DefAtrybut As DefAtrybut Implements TwrAtrybut.DefAtrybut
            Get
                Return _def
            End Get
            Set(value As DefAtrybut)
                _def = value
                If value IsNot Nothing Then DeAID = value.ID
            End Set
        End Property
    End Class

    ''' <summary>Binary data (CDN.DaneBinarne).</summary>
    Public Class DaneBinarne
        Private ReadOnly _s As AdoSession
        Friend Sub New(session As AdoSession)
            _s = session
        End Sub

        ''' <summary>The record selected by filter ("DAB_NazwaPliku = 'x'"); throws when none.</summary>
        Default Public ReadOnly Property Item(filter As String) As DanaBinarna
            Get
                Dim r = _s.Db.Rows("SELECT DAB_DABID, DAB_Nazwa, DAB_NazwaPliku, DAB_Sciezka, DAB_Rozmiar FROM CDN.DaneBinarne WHERE " & filter)
                If r.Count = 0 Then Throw New COMException("Nie znaleziono danych binarnych: " & filter)
                Dim d As New DanaBinarna With {.Nazwa = CStr(r(0)(1)), .NazwaPliku = CStr(r(0)(2)), .Sciezka = CStr(r(0)(3))}
                d.ID = CInt(r(0)(0))
                d.RozmiarWartosci = CInt(If(r(0)(4), 0))
                Return d
            End Get
        End Property

        ''' <summary>A new record; the session's Save writes it and gives it its ID.</summary>
        Public Function AddNew() As DanaBinarna
            Dim d As New DanaBinarna()
            _s.NoweDane.Add(d)
            Return d
        End Function
    End Class

    Public Class DanaBinarna
        Public Property ID As Integer
        Public Property MagazynDanych As Integer
        Public Property Nazwa As String
        Public Property NazwaPliku As String
        Public Property Sciezka As String
        ''' <summary>Size of the file added with DodajPlik2.</summary>
        Public Property Rozmiar As Integer
        ''' <summary>Size of the stored data.</summary>
        Public Property RozmiarWartosci As Integer
        Private _plik As String

        ''' <summary>Takes the file: its size, and its name and path unless set.</summary>
        Public Sub DodajPlik2(sciezka As String, kompresja As KompresjaPlikuEnum)
            Rozmiar = CInt(New System.IO.FileInfo(sciezka).Length)
            RozmiarWartosci = Rozmiar
            _plik = sciezka
        End Sub

        Friend Sub Zapisz(db As Login)
            If ID <> 0 Then Return
            Dim plik = If(_plik, "")
            ID = CInt(db.Scalar("INSERT INTO CDN.DaneBinarne (DAB_Nazwa, DAB_NazwaPliku, DAB_Sciezka, DAB_Rozmiar) VALUES (@Nazwa, @NazwaPliku, @Sciezka, @Rozmiar); SELECT CAST(SCOPE_IDENTITY() AS int)",
                                Login.Prm("@Nazwa", If(Nazwa, System.IO.Path.GetFileName(plik))),
                                Login.Prm("@NazwaPliku", If(NazwaPliku, System.IO.Path.GetFileName(plik))),
                                Login.Prm("@Sciezka", If(Sciezka, plik)), Login.Prm("@Rozmiar", Rozmiar)))
        End Sub
    End Class

    ''' <summary>The goods' attachments (CDN.DaneBinarneLinki).</summary>
    Public Class TwrZalaczniki
        Private ReadOnly _t As Towar
        Private ReadOnly _nowe As New List(Of DaneBinarneLinkClass)
        Friend Sub New(towar As Towar)
            _t = towar
        End Sub

        ''' <summary>The goods' attachment selected by filter ("DBL_NazwaPliku = 'x'"); throws when none.</summary>
        Default Public ReadOnly Property Item(filter As String) As DaneBinarneLinkClass
            Get
                Dim r As New List(Of Object())
                If _t.ID > 0 Then
                    r = _t.Session.Db.Rows("SELECT DBL_TwrID, DBL_DABID, DBL_NazwaPliku, DBL_Sciezka, DBL_WBazie, DBL_FileMode, DBL_Typ, DBL_ESklep FROM CDN.DaneBinarneLinki WHERE DBL_TwrID = @TwrId AND (" & filter & ")",
                                           Login.Prm("@TwrId", _t.ID))
                End If
                If r.Count = 0 Then Throw New COMException("Nie znaleziono załącznika towaru: " & filter)
                Dim w = r(0)
                Return New DaneBinarneLinkClass With {.TwrID = CInt(If(w(0), 0)), .DABID = CInt(If(w(1), 0)), .NazwaPliku = CStr(w(2)),
                    .Sciezka = CStr(w(3)), .WBazie = CInt(If(w(4), 0)), .FileMode = CInt(If(w(5), 0)), .Typ = CInt(If(w(6), 0)), .ESklep = CInt(If(w(7), 0))}
            End Get
        End Property

        Public Function AddNew() As DaneBinarneLinkClass
            Dim z As New DaneBinarneLinkClass()
            _nowe.Add(z)
            Return z
        End Function

        Friend Sub Zapisz(db As Login)
            For Each z In _nowe
                z.TwrID = _t.ID
                db.Scalar("INSERT INTO CDN.DaneBinarneLinki (DBL_TwrID, DBL_DABID, DBL_NazwaPliku, DBL_Sciezka, DBL_WBazie, DBL_FileMode, DBL_Typ, DBL_ESklep) VALUES (@TwrId, @DABID, @NazwaPliku, @Sciezka, @WBazie, @FileMode, @Typ, @ESklep)",
                          Login.Prm("@TwrId", z.TwrID), Login.Prm("@DABID", z.DABID), Login.Prm("@NazwaPliku", z.NazwaPliku),
                          Login.Prm("@Sciezka", z.Sciezka), Login.Prm("@WBazie", z.WBazie), Login.Prm("@FileMode", z.FileMode),
                          Login.Prm("@Typ", z.Typ), Login.Prm("@ESklep", z.ESklep))
            Next
            _nowe.Clear()
        End Sub
    End Class

    ''' <summary>One attachment of a goods. LocalFileName and the Tag* values are kept in memory only.</summary>
    Public Class DaneBinarneLinkClass
        Public Property TwrID As Integer
        Public Property DABID As Integer
        Public Property NazwaPliku As String
        Public Property LocalFileName As String
        Public Property Sciezka As String
        Public Property WBazie As Integer
        Public Property FileMode As Integer
        Public Property Typ As Integer
        Public Property ESklep As Integer
        Public Property TagLink As String
        Public Property TagAlt As String
        Public Property TagRel As Integer
        Public Property TagTitle As String
    End Class

End Namespace
