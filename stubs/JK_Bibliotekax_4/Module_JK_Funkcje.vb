' Replaces the maker's shared library JK_Bibliotekax_4 (small helpers).
Option Strict Off

Namespace JK_Bibliotekax_4

    Public Module Module_JK_Funkcje

        ''' <summary>Does nothing; the program uses it as a marker.</summary>
        Public Sub oo()
        End Sub

        ''' <summary>tekst ending with znak (znak is appended when missing).</summary>
        Public Function JK_LastChar(tekst As String, znak As String) As String
            tekst = tekst & ""
            znak = znak & ""
            If znak = "" OrElse tekst.EndsWith(znak, StringComparison.Ordinal) Then Return tekst
            Return tekst & znak
        End Function

    End Module

    Public Module JK_Reduktor_Pamieci

        ''' <summary>A full garbage collection.</summary>
        Public Sub JK_Redukuj_Pamiec()
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
        End Sub

    End Module

    ''' <summary>Progress helper; the program creates it and does not use it.</summary>
    Public Class JK_Progress
    End Class

End Namespace
