' Stand-in for the calendar ActiveX control on frmDateTime: a WinForms date picker (Value).
Public Class Calendar
    Inherits System.Windows.Forms.DateTimePicker
End Class
