Friend Class clsDiagParams
  Implements System.Collections.IEnumerable

  Private Const mcMODULE_NAME As String = "clsDiagParams"
  
  Private mCol As Collection
  
  ' Functions that provide the 'outside world' with access to
  ' collection values/items.
  Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    ' The VB Collection enumerator returns parameters in the order they were added.
    GetEnumerator = mCol.GetEnumerator
  End Function

  Public ReadOnly Property Count() As Integer
    Get
      Count = mCol.Count()
    End Get
  End Property
  
  ' Appends an item; enumeration returns items in this order.
  Public Sub Add(ByVal item As clsDiagParam)
    mCol.Add(item)
  End Sub
  
  ' Load the collection initializing the
  ' enclosed variables.
  Private Sub Class_Initialize_Renamed()
    ' This is created in the constructor, so Count returns 0 on an empty list and enumeration
    ' yields no items.
    mCol = New Collection
  End Sub
  
  Public Sub New()
    MyBase.New()
    Class_Initialize_Renamed()
  End Sub
  
  ' Delete all the variables within the
  ' collection.
  Private Sub Class_Terminate_Renamed()
    mCol = Nothing
  End Sub
  
End Class
