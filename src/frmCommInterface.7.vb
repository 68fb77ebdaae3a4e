Option Strict Off
Option Explicit On

Partial Friend Class frmCommInterface
    Inherits System.Windows.Forms.Form

    Private Enum eControlType
        ctAutomatic = 0
        ctCallerID = 6
        ctManualDial = 1
        ctModemDial = 2
        ctDirect = 3
        ctVoicemail = 4
        ctNetwork = 5
    End Enum

    Private Enum eButtonType
        btDataAnswer = 0 'Data-answer radio button
        btNetAnswer = 1 'Receive-network connection button
        btDataConnect = 2 'Data-connect radio button
        btNetConnect = 3 'Connect-network radio button
        btDirect = 4
        btEnhancedDirect = 5 'Enhanced direct connect button
        btModemDialConnect = 6 'modem dial button
    End Enum

    Private Enum eBaudRate
        br1200 = 0
        br2400 = 1
        br300 = 2
        br4800 = 3
        br9600 = 4
        br14400 = 5
    End Enum

    ''' <summary>
    ''' Loads saved connection settings into the fields and fills both lists, so it must run before
    ''' either list's SelectedIndex is read.
    ''' </summary>
    Public Sub InitilizeControls()
        On Error GoTo CtlInitError

        Dim oSettings As NET_RpsTLB.ICommSettings
        oSettings = gSettings

        m_iModemBaud = eBaudRate.br2400
        m_iDirectBaud = eBaudRate.br9600

        txtComPort.Text = oSettings.CommPort
        txtInitString.Text = oSettings.InitString
        txtDataPhone.Text = oSettings.sDataPhone
        txtVoicePhone.Text = oSettings.sVoicePhone
        txtPassCode.Text = oSettings.sTempPasscode
        txtRemotePort.Text = oSettings.sRemotePort
        txtRemoteHost.Text = oSettings.sRemoteHost
        oSettings = Nothing

        ' Entries are inserted in index order; the selection below uses index 0 and index 5, so
        ' both must exist.
        cmbConnect.Items.Insert(0, GetMultiString(1827))
        cmbConnect.Items.Insert(1, GetMultiString(1829))
        cmbConnect.Items.Insert(2, GetMultiString(1830))
        cmbConnect.Items.Insert(3, GetMultiString(1831))
        cmbConnect.Items.Insert(4, GetMultiString(1832))
        cmbConnect.Items.Insert(5, GetMultiString(1356))

        cmbBaudRate.Items.Insert(0, "1200")
        cmbBaudRate.Items.Insert(1, "2400")
        If Not (gSettings.iUnattended = 2) Then
            ' Attended mode (iUnattended = 2) starts on the first entry; every other mode starts
            ' on the last.
            cmbConnect.SelectedIndex = 5
        Else
            cmbConnect.SelectedIndex = 0
        End If

        cmbBaudRate.SelectedIndex = 1
        ' Runs after the selection so the setting receives the chosen text, "2400".
        gSettings.BaudRate = cmbBaudRate.Text

        Exit Sub

CtlInitError:
        With gErrObj
            .Add(Err.Number, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME,
                 "Reinitilize", "", 0, "", "", gWarningLevel, "")

            .AddlText = ""
            .LogError() ' pass in the error object
        End With
        ' Logs the error and continues with the statement after the one that failed, so the
        ' remaining fields still load.
        Resume Next
        Resume
    End Sub

    ''' <summary>
    ''' Returns 0 only when validation and lock-and-load both return 0; any non-zero result becomes
    ''' -1.
    ''' </summary>
    Public Function ForACK() As Integer
        On Error GoTo bUConnectERR
        ' Starts at 0, so when iUnattended is neither 1 nor 2 no service is called and the result
        ' is 0.
        Dim lRetValue As Integer

        '-----------Unattended-------------

        If gSettings.iUnattended = 1 Then
            ' The text box gets UPanelIP before UIP is rebuilt below.
            txtRemoteHost.Text = UPanelIP

            'This was done to incorporate the new input data method into the UON component.
            If gSettings.lPanelType = 66 Or gSettings.lPanelType = 67 Or gSettings.lPanelType = 68 Or gSettings.lPanelType = 71 Or gSettings.lPanelType = 70 Or gSettings.lPanelType = 69 Then
                ' Panel types 66 to 71 become "phone,ip,port", e.g. "A", "B", "C" gives "A,B,C";
                ' types 72 to 82 also add the CRC before the port. Each call appends to UIP again.
                UIP = UPhone & "," & UIP & "," & UPort
            ElseIf gSettings.lPanelType = 72 Or gSettings.lPanelType = 73 Or gSettings.lPanelType = 74 Or gSettings.lPanelType = 75 Or gSettings.lPanelType = 76 Or gSettings.lPanelType = 77 Or
                   gSettings.lPanelType = 78 Or gSettings.lPanelType = 79 Or gSettings.lPanelType = 80 Or gSettings.lPanelType = 81 Or gSettings.lPanelType = 82 Then
                UIP = UPhone & "," & UIP & "," & UIPCRC & "," & UPort
            End If

            lRetValue = ClientCallback.DSValidateAccountUON(UAcctNoNet, UIP, UPanelIP, CStr(gSettings.lPanelType))
            '-------------------------------------------
            '-----------Attended-------------
        ElseIf gSettings.iUnattended = 2 Then
            ' Here only types 72 to 81 get the CRC form, and UPhone is overwritten in place.
            If gSettings.lPanelType = 66 Or gSettings.lPanelType = 67 Or gSettings.lPanelType = 68 Or gSettings.lPanelType = 71 Or gSettings.lPanelType = 70 Or gSettings.lPanelType = 69 Then
                UPhone = UPhone & "," & UIP & "," & UPort
            ElseIf gSettings.lPanelType = 72 Or gSettings.lPanelType = 73 Or gSettings.lPanelType = 74 Or gSettings.lPanelType = 75 Or gSettings.lPanelType = 76 Or gSettings.lPanelType = 77 Or
                   gSettings.lPanelType = 78 Or gSettings.lPanelType = 79 Or gSettings.lPanelType = 80 Or gSettings.lPanelType = 81 Then
                UPhone = UPhone & "," & UIP & "," & UIPCRC & "," & UPort
            End If
            lRetValue = ClientCallback.DSValidateAccount(UAcctNoNet, UPhone, CStr(gPanelType))
        End If

        '-----------------------------------
        If lRetValue = 0 Then
            '-----------Retrived success from DS Validate Account---
            If gSettings.iUnattended = 1 Then
                lRetValue = ClientCallback.DSLockAndLoadPanelUON(UAcctNoNet, UIP)
                ' Only panel type 59 reloads the controls and opens a connection; that
                ' connection's result becomes the return value.
                If lRetValue = 0 And gSettings.lPanelType = 59 Then
                    InitilizeControls()
                    lRetValue = CommConnection(False, False, False, True)
                End If
            ElseIf gSettings.iUnattended = 2 Then
                lRetValue = ClientCallback.DSLockAndLoadPanel(UAcctNoNet, UPhone)
            End If
            If lRetValue = 0 Then
                ForACK = 0
            Else
                ForACK = -1
            End If
        Else
            ForACK = -1
        End If
        Exit Function

bUConnectERR:
        With gErrObj
            .Add(Err.Number, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME,
                 "Reinitilize", "", 0, "", "", gWarningLevel, "")

            .AddlText = ""
            .LogError() ' pass in the error object
        End With
        Resume Next
        Resume
    End Function

    Function UInitilize()
        On Error GoTo UCInitError

        On Error Resume Next

        Exit Function

UCInitError:
        With gErrObj
            .Add(Err.Number, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME,
                 "UInitilize", "", 0, "", "", gWarningLevel, "")

            .AddlText = ""
            .LogError() ' pass in the error object
        End With
        Resume Next
        Resume
    End Function

End Class
