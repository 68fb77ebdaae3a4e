''' <summary>
''' Holds one parameter's names, lookup text and help id; its constructor creates an empty
''' clsDiagCells list, so DiagCells starts empty rather than Nothing.
''' </summary>
Friend Class clsDiagParam
  
  Private Const mcMODULE_NAME As String = "clsDiagParam"
  
  Public Key As String
  Public Name As String
  Public DialogName As String
  Public ISPLookup As String
  Public HelpId As Short
  
  Public Dirty As Boolean
  Public DiagCells As clsDiagCells

  Private Sub Class_Initialize_Renamed()
    DiagCells = New clsDiagCells
  End Sub
  
  Public Sub New()
    MyBase.New()
    Class_Initialize_Renamed()
  End Sub
End Class
