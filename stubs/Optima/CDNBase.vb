' Stands in for the ERP's COM objects (CDNBase): login, session and the SQL they share.
' Written from what the program calls; it keeps the program's data in the company database
' through System.Data.SqlClient.
Option Strict Off
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices

Namespace CDNBase

    Public Class ApplicationClass
        ''' <summary>Logs in to the company database; throws when it cannot be opened.</summary>
        Public Function Login(operatorName As String, password As String, database As String) As ILogin
            Return New Login(operatorName, password, database)
        End Function
    End Class

    Public Interface ILogin
        Function CreateSession() As AdoSession
        Sub Logout()
    End Interface

    Public Class Login
        Implements ILogin

        Public ReadOnly Property OperatorName As String
        Public ReadOnly Property Database As String
        Private _conn As SqlConnection

        Friend Sub New(operatorName As String, password As String, database As String)
            Me.OperatorName = operatorName
            Me.Database = database
            Dim b As New SqlConnectionStringBuilder()
            b.DataSource = ConfigurationManager.AppSettings("_Serwer") & ""
            b.InitialCatalog = database & ""
            b.UserID = ConfigurationManager.AppSettings("_Serwer_User") & ""
            b.Password = ConfigurationManager.AppSettings("_Serwer_Haslo") & ""
            _conn = New SqlConnection(b.ConnectionString)
            Try
                _conn.Open()
            Catch ex As Exception
                Throw New COMException("Nie można otworzyć bazy firmy [" & database & "]: " & ex.Message, ex)
            End Try
        End Sub

        Public Function CreateSession() As AdoSession Implements ILogin.CreateSession
            Return New AdoSession(Me)
        End Function

        Public Sub Logout() Implements ILogin.Logout
            If _conn IsNot Nothing Then _conn.Dispose()
            _conn = Nothing
        End Sub

        ''' <summary>The open connection to the company database (opened again if it was closed).</summary>
        Friend Function Connection() As SqlConnection
            If _conn Is Nothing Then Throw New COMException("Operator jest wylogowany.")
            If _conn.State <> ConnectionState.Open Then
                _conn.Close()
                _conn.Open()
            End If
            Return _conn
        End Function

        ''' <summary>Runs sql with the parameters; returns every row as an array of column values (NULL = Nothing).</summary>
        Friend Function Rows(sql As String, ParamArray prm() As SqlParameter) As List(Of Object())
            Dim result As New List(Of Object())
            Using cmd = NewCommand(sql, prm), rd = cmd.ExecuteReader()
                While rd.Read()
                    Dim r(rd.FieldCount - 1) As Object
                    rd.GetValues(r)
                    For i = 0 To r.Length - 1
                        If IsDBNull(r(i)) Then r(i) = Nothing
                    Next
                    result.Add(r)
                End While
            End Using
            Return result
        End Function

        ''' <summary>Runs sql with the parameters; returns the first column of the first row.</summary>
        Friend Function Scalar(sql As String, ParamArray prm() As SqlParameter) As Object
            Using cmd = NewCommand(sql, prm)
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Private Function NewCommand(sql As String, prm() As SqlParameter) As SqlCommand
            Dim cmd As New SqlCommand(sql, Connection())
            cmd.Parameters.AddRange(prm)
            Return cmd
        End Function

        ''' <summary>A parameter; Nothing goes as a NULL of the given type.</summary>
        Friend Shared Function Prm(name As String, value As Object, Optional nullType As SqlDbType = SqlDbType.NVarChar) As SqlParameter
            If value Is Nothing OrElse IsDBNull(value) Then Return New SqlParameter(name, nullType) With {.Value = DBNull.Value}
            Return New SqlParameter() With {.ParameterName = name, .Value = value}
        End Function

        ''' <summary>An int parameter that goes as NULL when 0.</summary>
        Friend Shared Function PrmId(name As String, value As Integer) As SqlParameter
            Return Prm(name, If(value = 0, Nothing, CObj(value)), SqlDbType.Int)
        End Function
    End Class

    ''' <summary>
    ''' A unit of work: the objects it hands out are written to the database by Save.
    ''' </summary>
    Public Class AdoSession
        Public ReadOnly Property Login As ILogin
        Friend ReadOnly Property Db As Login
        Friend ReadOnly Towary As New List(Of CDNTwrb1.Towar)
        Friend ReadOnly NoweDane As New List(Of CDNTwrb1.DanaBinarna)

        Friend Sub New(login As Login)
            Me.Login = login
            Me.Db = login
        End Sub

        ''' <summary>"CDN.Towary", "CDN.DefAtrybuty", "CDN.DaneBinarne": the collection, or with a
        ''' filter (a WHERE fragment) the one object it selects.</summary>
        Public Function CreateObject(progId As String, Optional filter As Object = Nothing) As Object
            Dim coll As Object
            Select Case (progId & "").Trim.ToUpperInvariant
                Case "CDN.TOWARY" : coll = New CDNTwrb1.Towary(Me)
                Case "CDN.DEFATRYBUTY" : coll = New CDNTwrb1.DefAtrybuty(Me)
                Case "CDN.DANEBINARNE" : coll = New CDNTwrb1.DaneBinarne(Me)
                Case Else : Throw New COMException("Nieznany obiekt: " & progId)
            End Select
            If filter Is Nothing OrElse IsDBNull(filter) OrElse CStr(filter).Trim = "" Then Return coll
            Return coll.Item(CStr(filter))
        End Function

        ''' <summary>Writes everything created or changed in this session.</summary>
        Public Sub Save()
            For Each d In NoweDane
                d.Zapisz(Db)
            Next
            NoweDane.Clear()
            For Each t In Towary
                t.Zapisz(Db)
            Next
        End Sub
    End Class

End Namespace
