''' <summary>
''' Holds one shared, untyped list kept for the whole process.
''' </summary>
Public Class FormsCollection
    Public Shared FormsList As New ArrayList()
End Class  'FormsCollection
