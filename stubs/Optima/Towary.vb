' Stands in for the ERP's COM objects (CDNTwrb1): goods, their prices, attributes and attachments.
' Written from what the program calls; AdoSession.Save writes them to the company database.
Option Strict Off
Imports System.Data
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports CDNBase

Namespace CDNTwrb1

    ''' <summary>The goods (CDN.Towary) of a session.</summary>
    Public Class Towary
        Private ReadOnly _s As AdoSession
        Friend Sub New(session As AdoSession)
            _s = session
        End Sub

        ''' <summary>The goods selected by filter (a WHERE fragment on CDN.Towary); throws when none.</summary>
        Default Public ReadOnly Property Item(filter As String) As Towar
            Get
                Dim r = _s.Db.Rows(Towar.Select_() & " WHERE " & filter)
                If r.Count = 0 Then Throw New COMException("Nie znaleziono towaru: " & filter)
                Dim t As New Towar(_s, r(0))
                _s.Towary.Add(t)
                Return t
            End Get
        End Property

        Public Function AddNew() As Towar
            Dim t As New Towar(_s, Nothing)
            _s.Towary.Add(t)
            Return t
        End Function
    End Class

    Public Interface ITowar
        ReadOnly Property ID As Integer
        Property Kod As String
        Property EAN As String
        Property Nazwa As String
        Property Opis As String
        Property Produkt As Integer
        Property Typ As Integer
        Property EdycjaOpisu As Integer
        Property EdycjaNazwy As Integer
        Property KodDostawcy As String
        Property NumerKat As String
        Property JM As String
        Property Stawka As Decimal
        Property StawkaZak As Decimal
        Property Flaga As Integer
        Property FlagaZak As Integer
        Property KV7ID As Integer
        Property JMCalkowite As Integer
        Property SplitPay As Integer
        Property DostawcaID As Integer
        Property TwGGIDNumer As Integer
        ReadOnly Property Ceny As TwrCeny
        ReadOnly Property Atrybuty As TwrAtrybuty
        ReadOnly Property Zalaczniki As TwrZalaczniki
        ReadOnly Property Session As AdoSession
    End Interface

    ''' <summary>One goods record. A loaded one keeps its column values and Save writes only the
    ''' columns whose value was changed; a new one starts with the table's defaults.</summary>
    Public Class Towar
        Implements ITowar

        ' Property -> column of CDN.Towary.
        Friend Shared ReadOnly Pola As String(,) = {{"Kod", "Twr_Kod"}, {"EAN", "Twr_EAN"}, {"Nazwa", "Twr_Nazwa"},
            {"Opis", "Twr_Opis"}, {"Produkt", "Twr_Produkt"}, {"Typ", "Twr_Typ"}, {"EdycjaOpisu", "Twr_EdycjaOpisu"},
            {"EdycjaNazwy", "Twr_EdycjaNazwy"}, {"KodDostawcy", "Twr_KodDostawcy"}, {"NumerKat", "Twr_NumerKat"},
            {"JM", "Twr_JM"}, {"Stawka", "Twr_Stawka"}, {"StawkaZak", "Twr_StawkaZak"}, {"Flaga", "Twr_Flaga"},
            {"FlagaZak", "Twr_FlagaZak"}, {"KV7ID", "Twr_KV7ID"}, {"JMCalkowite", "Twr_JMCalkowite"},
            {"SplitPay", "Twr_SplitPay"}, {"DostawcaID", "Twr_KntId"}, {"TwGGIDNumer", "Twr_TwGGIDNumer"}}

        Private ReadOnly _s As AdoSession
        Private _stare As Object() ' values as loaded or last saved; Nothing while new

        Public ReadOnly Property ID As Integer Implements ITowar.ID
        Public Property Kod As String Implements ITowar.Kod
        Public Property EAN As String Implements ITowar.EAN
        Public Property Nazwa As String Implements ITowar.Nazwa
        Public Property Opis As String Implements ITowar.Opis
        Public Property Produkt As Integer Implements ITowar.Produkt
        Public Property Typ As Integer = 1 Implements ITowar.Typ
        Public Property EdycjaOpisu As Integer Implements ITowar.EdycjaOpisu
        Public Property EdycjaNazwy As Integer Implements ITowar.EdycjaNazwy
        Public Property KodDostawcy As String Implements ITowar.KodDostawcy
        Public Property NumerKat As String Implements ITowar.NumerKat
        Public Property JM As String Implements ITowar.JM
        Public Property Stawka As Decimal = 23D Implements ITowar.Stawka
        Public Property StawkaZak As Decimal = 23D Implements ITowar.StawkaZak
        Public Property Flaga As Integer = 2 Implements ITowar.Flaga
        Public Property FlagaZak As Integer = 2 Implements ITowar.FlagaZak
        ''' <summary>The GTU code's id (CDN.KodyJPKV7); 0 = none (NULL).</summary>
        Public Property KV7ID As Integer Implements ITowar.KV7ID
        Public Property JMCalkowite As Integer Implements ITowar.JMCalkowite
        Public Property SplitPay As Integer Implements ITowar.SplitPay
        ''' <summary>The supplier (Twr_KntId); 0 = none (NULL).</summary>
        Public Property DostawcaID As Integer Implements ITowar.DostawcaID
        Public Property TwGGIDNumer As Integer Implements ITowar.TwGGIDNumer
        Public ReadOnly Property Ceny As TwrCeny Implements ITowar.Ceny
        Public ReadOnly Property Atrybuty As New TwrAtrybuty() Implements ITowar.Atrybuty
        Public ReadOnly Property Zalaczniki As TwrZalaczniki Implements ITowar.Zalaczniki
        Public ReadOnly Property Session As AdoSession Implements ITowar.Session
            Get
                Return _s
            End Get
        End Property

        ''' <summary>wiersz: Twr_TwrId followed by the columns of Pola; Nothing for a new goods.</summary>
        Friend Sub New(session As AdoSession, wiersz As Object())
            _s = session
            _Ceny = New TwrCeny(Me)
            _Zalaczniki = New TwrZalaczniki(Me)
            If wiersz Is Nothing Then Return
            _ID = CInt(wiersz(0))
            For i = 0 To Pola.GetLength(0) - 1
                If wiersz(i + 1) IsNot Nothing Then CallByName(Me, Pola(i, 0), CallType.Let, wiersz(i + 1))
            Next
            _stare = Wartosci()
        End Sub

        Friend Shared Function Select_() As String
            Dim k As New List(Of String) From {"Twr_TwrId"}
            For i = 0 To Pola.GetLength(0) - 1
                k.Add(Pola(i, 1))
            Next
            Return "SELECT " & String.Join(", ", k) & " FROM CDN.Towary"
        End Function

        Private Function Wartosci() As Object()
            Dim w(Pola.GetLength(0) - 1) As Object
            For i = 0 To w.Length - 1
                w(i) = CallByName(Me, Pola(i, 0), CallType.Get)
            Next
            Return w
        End Function

        ''' <summary>Writes the goods (INSERT when new, else UPDATE of the changed columns), its EAN,
        ''' prices, new attributes and new attachments.</summary>
        Friend Sub Zapisz(db As Login)
            Dim teraz = Wartosci()
            Dim kol As New List(Of String)
            Dim prm As New List(Of SqlClient.SqlParameter)
            For i = 0 To teraz.Length - 1
                If _stare IsNot Nothing AndAlso Object.Equals(teraz(i), _stare(i)) Then Continue For
                Dim k = Pola(i, 1)
                kol.Add(k)
                If k = "Twr_KV7ID" OrElse k = "Twr_KntId" Then
                    prm.Add(Login.PrmId("@" & k, CInt(teraz(i))))
                Else
                    prm.Add(Login.Prm("@" & k, teraz(i)))
                End If
            Next
            If ID = 0 Then
                _ID = CInt(db.Scalar("INSERT INTO CDN.Towary (" & String.Join(", ", kol) & ") VALUES (@" & String.Join(", @", kol) &
                                     "); SELECT CAST(SCOPE_IDENTITY() AS int)", prm.ToArray()))
            ElseIf kol.Count > 0 Then
                prm.Add(Login.Prm("@Twr_TwrId", ID))
                db.Scalar("UPDATE CDN.Towary SET " & String.Join(", ", kol.Select(Function(k) k & " = @" & k)) &
                          " WHERE Twr_TwrId = @Twr_TwrId", prm.ToArray())
            End If
            _stare = teraz

            ' The EAN is also listed in CDN.TwrEan, once per goods.
            If (EAN & "").Trim <> "" AndAlso CInt(db.Scalar("SELECT COUNT(*) FROM CDN.TwrEan WHERE TwE_TwrId = @TwrId AND TwE_EAN = @EAN",
                                                              Login.Prm("@TwrId", ID), Login.Prm("@EAN", EAN))) = 0 Then
                db.Scalar("INSERT INTO CDN.TwrEan (TwE_TwrId, TwE_EAN, TwE_JM) VALUES (@TwrId, @EAN, @JM)",
                          Login.Prm("@TwrId", ID), Login.Prm("@EAN", EAN), Login.Prm("@JM", JM & ""))
            End If
            Ceny.Zapisz(db)
            Atrybuty.Zapisz(db, ID)
            Zalaczniki.Zapisz(db)
        End Sub
    End Class

    ''' <summary>The goods' prices (CDN.TwrCeny).</summary>
    Public Class TwrCeny
        Private ReadOnly _t As Towar
        Private ReadOnly _pobrane As New Dictionary(Of Integer, CenaClass)

        Friend Sub New(towar As Towar)
            _t = towar
        End Sub

        ''' <summary>The price selected by filter (" TwC_TwCNumer = 1 "); a new one when the goods has none.</summary>
        Default Public ReadOnly Property Item(filter As String) As CenaClass
            Get
                Dim m = Regex.Match(filter & "", "TwC_TwCNumer\s*=\s*(\d+)", RegexOptions.IgnoreCase)
                Dim numer = If(m.Success, CInt(m.Groups(1).Value), 1)
                If _pobrane.ContainsKey(numer) Then Return _pobrane(numer)
                Dim c As New CenaClass With {.Numer = numer}
                If _t.ID > 0 Then
                    Dim r = _t.Session.Db.Rows("SELECT TwC_TwCID, TwC_Wartosc FROM CDN.TwrCeny WHERE TwC_TwrID = @TwrId AND (" & filter & ")",
                                               Login.Prm("@TwrId", _t.ID))
                    If r.Count > 0 Then
                        c.ID = CInt(r(0)(0))
                        c.Wartosc = CDec(If(r(0)(1), 0D))
                        c.Zmieniona = False
                    End If
                End If
                _pobrane(numer) = c
                Return c
            End Get
        End Property

        Friend Sub Zapisz(db As Login)
            For Each c In _pobrane.Values
                If c.ID = 0 Then
                    c.ID = CInt(db.Scalar("INSERT INTO CDN.TwrCeny (TwC_TwrID, TwC_TwCNumer, TwC_Wartosc) VALUES (@TwrId, @Numer, @Wartosc); SELECT CAST(SCOPE_IDENTITY() AS int)",
                                          Login.Prm("@TwrId", _t.ID), Login.Prm("@Numer", c.Numer), Login.Prm("@Wartosc", c.Wartosc)))
                ElseIf c.Zmieniona Then
                    db.Scalar("UPDATE CDN.TwrCeny SET TwC_Wartosc = @Wartosc WHERE TwC_TwCID = @Id", Login.Prm("@Wartosc", c.Wartosc), Login.Prm("@Id", c.ID))
                End If
                c.Zmieniona = False
            Next
        End Sub
    End Class

    Public Class CenaClass
        Friend ID As Integer
        Friend Numer As Integer
        Friend Zmieniona As Boolean
        Private _wartosc As Decimal
        Public Property Wartosc As Decimal
            Get
                Return _wartosc
            End Get
            Set(value As Decimal)
                _wartosc = value
                Zmieniona = True
            End Set
        End Property
    End Class

End Namespace
