''' <summary>
''' Holds a page's key, name, counts, offset and flags; its constructor builds an empty
''' clsDiagParams list, so DiagParams starts empty rather than Nothing.
''' </summary>
Friend Class clsDiagPage
  
  Private Const mcMODULE_NAME As String = "clsDiagPage"
  
  Public Key As String
  Public Name As String
  Public Index As Boolean
  Public NofParameters As Short
  Public NofCells As Short
  Public Pivot As Boolean
  Public ParmOffset As Short
   
  Public Dirty As Boolean
  Public DiagParams As clsDiagParams
  
  Private Sub Class_Initialize_Renamed()
    DiagParams = New clsDiagParams
  End Sub
  
  Public Sub New()
    MyBase.New()
    Class_Initialize_Renamed()
  End Sub
  
End Class
