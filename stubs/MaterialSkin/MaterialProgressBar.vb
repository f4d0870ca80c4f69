' Stand-in for the MaterialSkin controls library, which no registry here serves: only what
' ZenlaRia uses. MaterialProgressBar is a plain WinForms progress bar with the skin's properties.
Imports System.Windows.Forms

Namespace MaterialSkin
    Public Enum MouseState
        HOVER
    End Enum
End Namespace

Namespace MaterialSkin.Controls
    Public Class MaterialProgressBar
        Inherits ProgressBar

        Public Property Depth As Integer
        Public Property MouseState As MaterialSkin.MouseState
    End Class
End Namespace
