' Replaces the maker's shared library JK_Bibliotekax_4 (login to the ERP).
Option Strict Off
Imports System.Configuration

Namespace JK_Bibliotekax_4

    Public Module JK_Module_Optima

        Public JK_OPT_Login As CDNBase.ILogin
        Public JK_OPT_Sesja As CDNBase.AdoSession

        ''' <summary>
        ''' Logs in to the company chosen in tscb as the operator of the settings (_Operator, _Operator_Haslo).
        ''' True on success (login and JK_OPT_Login hold the login); otherwise shows why and returns False.
        ''' </summary>
        Public Function JK_CDN_Logowanie_OPT(moduly As String, tscb As ToolStripComboBox, app As CDNBase.ApplicationClass,
                                             ByRef login As CDNBase.ILogin, b1 As Boolean, o As Object, b2 As Boolean) As Boolean
            Dim baza As String = ""
            Try
                If tscb Is Nothing OrElse tscb.SelectedItem Is Nothing Then Throw New InvalidOperationException("Nie wybrano firmy.")
                baza = tscb.SelectedItem.value & ""
                If app Is Nothing Then app = New CDNBase.ApplicationClass
                Dim l As CDNBase.ILogin = app.Login(ConfigurationManager.AppSettings("_Operator") & "",
                                                    ConfigurationManager.AppSettings("_Operator_Haslo") & "", baza)
                login = l
                JK_OPT_Login = l
                Return True
            Catch ex As Exception
                JK_Komunikat(_Tlo_Blad, _Ikona_Blad, "Błąd", "|Nie można zalogować się do Optimy (firma [" & baza & "]).||" & ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>Logs out of the ERP and forgets the login and the session.</summary>
        Public Sub Wylogowanie(o As Object, b As Boolean)
            Try
                If JK_OPT_Login IsNot Nothing Then JK_OPT_Login.Logout()
            Catch ex As Exception
            End Try
            JK_OPT_Login = Nothing
            JK_OPT_Sesja = Nothing
        End Sub

    End Module

End Namespace
