' Stand-in for the RPSFont library: gives every control of a form one common font.
Imports System.Drawing
Imports System.Windows.Forms

Namespace RPSFont

    Public Class clsFont
        Public Sub SetFont(ByVal Controls As Control.ControlCollection)
            For Each c As Control In Controls
                c.Font = New Font("Arial", 8)
                SetFont(c.Controls)
            Next
        End Sub
    End Class

End Namespace
