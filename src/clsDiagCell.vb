''' <summary>
''' Holds one cell's value, its display text, and dirty and disabled flags.
''' </summary>
Friend Class clsDiagCell
  
  Private Const mcMODULE_NAME As String = "clsDiagCell"
  
  Public Value As Object
  Public DisplayValue As String
  Public Dirty As Boolean
  Public Disabled As Boolean
  
End Class
