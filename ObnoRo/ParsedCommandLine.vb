''' <summary>
''' Holds one parsed name/value argument, stamped with its creation time.
''' </summary>
Public Class ParsedCommandLine
    Public Property Name As String
    Public Property Value As String
    Public Property TimeReceived As DateTime

    Sub New()
        Me.TimeReceived = Now
    End Sub
End Class
