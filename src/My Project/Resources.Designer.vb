Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The program's pictures. The original artwork is not part of this repository, so each
    ''' picture is a blank placeholder of the size the program uses.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Friend ReadOnly Property KONFIGURACJA_16x16() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property
    End Module
End Namespace
