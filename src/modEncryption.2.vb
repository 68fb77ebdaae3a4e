Module modEncryption

  Private Const mcMODULE_NAME As String = "modEncryption"
  
  Private Declare Ansi Sub VB_blockEncrypt Lib "cbx_enc" Alias "_VB_blockEncrypt@20" (ByRef VBcipher As Byte, ByVal VBkey As String, ByVal VBbytes As Integer, ByRef VBtext As Byte, ByVal VBRijndael As Byte)
  
  Private Const MAX_DATA_SIZE As Short = 1024
    
End Module
