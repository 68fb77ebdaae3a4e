' Stand-in for the host's type library NET_RpsTLB: the IDSComm base class that a plug-in
' inherits, the settings the host fills (ICommSettings) and the panel parameter file (IPifDef).
Imports System.Collections.Generic
Imports System.IO
Imports System.Text

Namespace NET_RpsTLB

    Public MustInherit Class IDSComm

        <Flags>
        Public Enum eUnattendedActions
            eUACNONE = 0
            eUACPANELRECV = 1
            eUACPANELSEND = 2
            eUACAUTOSYNC = 4
            eUACHISTORYALL = 8
            eUACHISTORYLASTARM = 16
            eUACUOMARM = 32
            eUACUOMPASSIVEARM = 64
            eUACUOMPARTIALARM = 128
            eActionRecvPanel = eUACPANELRECV
            eActionSendPanel = eUACPANELSEND
            eActionSyncAutoMode = eUACAUTOSYNC
            eActionHistAll = eUACHISTORYALL
            eActionHistCurrent = eUACHISTORYLASTARM
            eActionArmAway = eUACUOMARM
            eArmStayInstant = eUACUOMPASSIVEARM
            eActionArmOff = eUACUOMPARTIALARM
        End Enum

        Public Enum eEventCodes
            EventConnected = 0
            EventDisconnected = 1
            ecShowingForm = 2
            ecHidingForm = 3
            ecCommError = 4
            ecCommStatus = 5
        End Enum

        Public Enum eCommTypes
            ctModem = 0
            ctNetwork = 1
        End Enum

        Public MustOverride Property CommControl() As Object
        Public MustOverride Property Description() As String
        Public MustOverride Property Name() As String
        Public MustOverride Property Pif() As IPifDef
        Public MustOverride Property Settings() As ICommSettings

        Public MustOverride Function CommSendReceive() As Integer
        Public MustOverride Function CommShutdown(Optional ByRef Force As Boolean = False) As Integer
        Public MustOverride Function CommStartup() As Integer
        Public MustOverride Function DiagStartup() As Integer
        Public MustOverride Function DoUnattended(ByRef Actions As eUnattendedActions) As Integer
        Public MustOverride Function HistoryStartup() As Integer
        Public MustOverride Sub DataArrival(ByRef Data() As Byte)
        Public MustOverride Sub SetCallBack(ByRef Obj As Object)
    End Class

    Public Class ICommSettings

        Public Enum eEncryptionTypes
            EncryptionNone = 0
        End Enum

        Public Property szPanelGUID As String
        Public Property sEncryptionKey As String
        Public Property EncryptionType As eEncryptionTypes
        Public Property sRemoteHost As String
        Public Property sRemotePort As String
        Public Property iUnattended As Integer
        Public Property CommPort As Short
        Public Property InitString As String
        Public Property sDataPhone As String
        Public Property sVoicePhone As String
        Public Property sTempPasscode As String
        Public Property BaudRate As String
        Public Property lPanelType As Integer
        Public Property ProductID As Integer
        Public Property Remote As Boolean
        Public Property sPanelName As String
        Public Property sOneTimeCode As String
        Public Property DataBits As Short
        Public Property Parity As String
        Public Property sPostDialString As String
        Public Property ResetString As String
    End Class

    ' The panel's parameter file: parameters keyed by (category, sub-category, index) and the
    ' panel's configuration blocks (PifContents). Saved as text: "cat,sub,idx=value" lines and
    ' one "blocks=<hex>" line.
    Public Class IPifDef
        Private m_Params As New Dictionary(Of String, String)

        Public Property Datfile As String
        Public Property PifContents As Byte() = New Byte(21 * 64 - 1) {}

        Private Shared Function Key(ByVal lCat As Integer, ByVal lSub As Integer, ByVal lIdx As Integer) As String
            Return lCat & "," & lSub & "," & lIdx
        End Function

        ' 0 and sets Value when the parameter exists; 1 and leaves Value as it was otherwise.
        Public Function GetParam(ByVal lCat As Integer, ByVal lSub As Integer, ByVal lIdx As Integer, ByRef Value As Object) As Integer
            Dim s As String = Nothing
            If Not m_Params.TryGetValue(Key(lCat, lSub, lIdx), s) Then Return 1
            Value = s
            Return 0
        End Function

        Public Function SetParam(ByVal lCat As Integer, ByVal lSub As Integer, ByVal lIdx As Integer, ByVal Value As Object) As Integer
            m_Params(Key(lCat, lSub, lIdx)) = CStr(Value)
            Return 0
        End Function

        Public Sub SavePIF(ByVal sPath As String)
            Dim sb As New StringBuilder
            For Each kv As KeyValuePair(Of String, String) In m_Params
                sb.Append(kv.Key).Append("=").Append(kv.Value).AppendLine()
            Next
            sb.Append("blocks=").Append(BitConverter.ToString(PifContents).Replace("-", "")).AppendLine()
            File.WriteAllText(sPath, sb.ToString())
        End Sub

        Public Sub LoadPIF(ByVal sPath As String)
            m_Params.Clear()
            For Each sLine As String In File.ReadAllLines(sPath)
                Dim i As Integer = sLine.IndexOf("="c)
                If i < 0 Then Continue For
                Dim sName As String = sLine.Substring(0, i)
                Dim sValue As String = sLine.Substring(i + 1)
                If sName = "blocks" Then
                    Dim b(sValue.Length \ 2 - 1) As Byte
                    For j As Integer = 0 To b.Length - 1
                        b(j) = Convert.ToByte(sValue.Substring(2 * j, 2), 16)
                    Next
                    PifContents = b
                Else
                    m_Params(sName) = sValue
                End If
            Next
        End Sub
    End Class

End Namespace
