''' <summary>
''' Exposes the module number as a property backed by the lb_MODULNUM label's text.
''' </summary>
Public Class MyConfigControl
    Property MODULNUM As String
        Set(value As String)
            lb_MODULNUM.Text = value
        End Set
        Get
            Return lb_MODULNUM.Text
        End Get
    End Property
End Class
