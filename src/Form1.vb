' Links CANopen traffic handled through the I87123W library to local digital I/O: a 16-channel
' input module in slot 2 and a 16-channel output module in slot 1, both reached through the serial
' port opened at load. Btn_Initial_Click starts the master with the slot, baud index and node
' picked in the combo boxes, then installs four callbacks and two PDO list entries. The callbacks
' answer SDO reads and writes on indexes 0x6000 and 0x6200, apply received PDOs to the outputs and
' answer remote PDO requests with the inputs. Each callback leaves a one-line log in ISR_Str,
' which Timer1_Tick moves into List_Monitor and then clears.
Imports I87123W_Net.I87123W
Imports WinPacNet.WinPAC

Partial Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' SLOT and BAUD hold raw combo indexes and NODE the chosen node number; all three are read
    ''' when the master starts, and NODE also forms the PDO COB-IDs the callbacks compare against.
    ''' BlockMode is passed unchanged to every master call that takes it.
    ''' </summary>
    Private SLOT, BAUD, NODE As Byte
    Private BlockMode As Byte = 1
    Private ret As UInt16
    Private errstr As String
    ''' <summary>
    ''' Slot and channel counts used by every pac_ReadDI, pac_ReadDO and pac_WriteDO call; 16
    ''' channels give two 8-bit subindexes per object.
    ''' </summary>
    Private Const DI_MODULE_SLOT As Integer = 2
    Private Const DI_TOTAL_CH As Integer = 16
    Private Const DO_MODULE_SLOT As Integer = 1
    Private Const DO_TOTAL_CH As Integer = 16
#Region "WinPac Related PDO Callback Function"
    ''' <summary>
    ''' The delegates are kept in fields so the callbacks stay referenced by the form after the
    ''' install calls return.
    ''' </summary>
    Dim RSDOISR As ReadSDOISR
    Dim WSDOISR As WriteSDOISR
    Dim RXPDOISR As RxPDOISR
    Dim REMOTEPDOISR As RemotePDOISR
    ''' <summary>
    ''' Hand-off from the callbacks to Timer1_Tick: holds the latest log line, and an empty string
    ''' means nothing is pending. A line not yet shown is replaced if another callback runs before
    ''' the next tick.
    ''' </summary>
    Dim ISR_Str As String = ""
    ''' <summary>
    ''' Serial port handle opened in Form1_Load, used both to start the master and for every local
    ''' I/O call.
    ''' </summary>
    Dim HPORT As IntPtr
#End Region

#Region "User Callback Function"

    ''' <summary>
    ''' Answers an SDO read: index 0x6000 reports the digital inputs and 0x6200 the current outputs,
    ''' one byte per subindex, with subindex 0 giving the count 2. For example, inputs of 0x1234
    ''' return 0x34 on subindex 1 and 0x12 on subindex 2. Any other subindex or index sends an abort
    ''' instead; err is a fresh local, so it stays 0 unless a branch sets it.
    ''' </summary>
    Public Sub UserRSDOISR()
        Dim err As UInt32

        Dim data(4) As Byte
        Dim RETURN_ERR As UInt16
        Dim ST_NODE As Byte
        Dim IDX As UInt16
        Dim SIDX As Byte
        Dim size As Byte
        Dim di As UInt32
        Dim dout As Integer
        Dim text As String
        Dim i As UInt16
        ' A nonzero return means no event was fetched, so nothing is answered or logged.
        RETURN_ERR = I87123_GetMasterReadSDOEvent(ST_NODE, IDX, SIDX)
        If RETURN_ERR = 0 Then

            If IDX = &H6000 Then
                di = 0
                Select Case SIDX
                    Case 0
                        size = 1 : data(0) = 2
                    Case 1
                        size = 1 : pac_ReadDI(HPORT, DI_MODULE_SLOT, DI_TOTAL_CH, di)
                        data(0) = Convert.ToByte(di And &HFF&)
                    Case 2
                        size = 1 : pac_ReadDI(HPORT, DI_MODULE_SLOT, DI_TOTAL_CH, di)
                        data(0) = Convert.ToByte((di >> 8) And &HFF&)
                    Case Else
                        ' Error branches replace data with the bytes of the abort code and jump to
                        ' the shared reply, so the code also appears in the log line.
                        err = &H6090011UI : size = 4 : data = System.BitConverter.GetBytes(err) : GoTo Send_SDO
                End Select
            ElseIf IDX = &H6200 Then
                dout = 0
                Select Case SIDX
                    Case 0
                        size = 1 : data(0) = 2
                    Case 1
                        size = 1 : pac_ReadDO(HPORT, DO_MODULE_SLOT, DO_TOTAL_CH, dout)
                        data(0) = Convert.ToByte(dout And &HFF)
                    Case 2
                        size = 1 : pac_ReadDO(HPORT, DO_MODULE_SLOT, DO_TOTAL_CH, dout)
                        data(0) = Convert.ToByte((dout >> 8) And &HFF)
                    Case Else
                        err = &H6090011UI : size = 4 : data = System.BitConverter.GetBytes(err) : GoTo Send_SDO
                End Select
            Else
                err = &H6020000UI : size = 4 : data = System.BitConverter.GetBytes(err) : GoTo Send_SDO
            End If
Send_SDO:
            ' err selects between a normal reply carrying size data bytes and an abort carrying
            ' err.
            If err = 0 Then
                I87123_ResponseMasterSDO(ST_NODE, 0, IDX, SIDX, size, data)
                text = "SDO Read"
            Else
                I87123_SDOAbortTransmit(ST_NODE, NODE, IDX, SIDX, err, BlockMode)
                text = "SDO Abort"
            End If

            ' Log format, e.g. "SDO Read 6000-01: 34".
            text = text & " " & IDX.ToString("X4") & "-" & SIDX.ToString("X2") & ":"
            If size <> 0 Then
                For i = 0 To size - 1
                    text &= " " & data(i).ToString("X2")
                Next i
            End If
            ISR_Str = text
        End If

    End Sub

    ''' <summary>
    ''' Handles an SDO write; only index 0x6200 subindexes 1 and 2 are writable, each replacing one
    ''' byte of the 16 outputs by read-modify-write so the other byte keeps its state. A write whose
    ''' size is not 1 aborts before the subindex is checked, and subindex 0 aborts with its own
    ''' code.
    ''' </summary>
    Public Sub UserWSDOISR()
        Dim err As UInt32
        Dim RETURN_ERR As UInt16
        Dim ST_NODE As Byte
        Dim IDX As UInt16
        Dim SIDX As Byte
        Dim data(4) As Byte
        Dim size As Byte
        Dim i As UInt16
        Dim text As String

        Dim dout As UInt32
        Dim s, d As UInteger

        RETURN_ERR = I87123_GetMasterWriteSDOEvent(ST_NODE, IDX, SIDX, size, data)

        If RETURN_ERR = 0 Then
            If IDX = &H6200 Then
                dout = 0
                If size <> 1 Then
                    err = &H6070010UI : size = 4 : data = System.BitConverter.GetBytes(err) : GoTo Write_SDO_Handler
                End If
                Select Case SIDX
                    Case 0
                        err = &H6010002UI : size = 4 : data = System.BitConverter.GetBytes(err) : GoTo Write_SDO_Handler
                    Case 1
                        pac_ReadDO(HPORT, DO_MODULE_SLOT, DO_TOTAL_CH, dout)
                        s = data(0)
                        ' Subindex 1 replaces the low byte: outputs 0x1234 with data 0xAB become
                        ' 0x12AB.
                        dout = dout And &HFFFFFF00 Or (s And &HFF)
                        pac_WriteDO(HPORT, DO_MODULE_SLOT, DO_TOTAL_CH, dout)
                    Case 2
                        pac_ReadDO(HPORT, DO_MODULE_SLOT, DO_TOTAL_CH, dout)
                        d = data(0)
                        ' Subindex 2 moves the byte into bits 8 to 15: outputs 0x1234 with data
                        ' 0xAB become 0xAB34.
                        dout = (dout And &HFFFF00FF) Or ((d << 8) And &HFF00)
                        pac_WriteDO(HPORT, DO_MODULE_SLOT, DO_TOTAL_CH, dout)
                    Case Else
                        err = &H6090011UI : size = 4 : data = System.BitConverter.GetBytes(err) : GoTo Write_SDO_Handler
                End Select
            Else
                err = &H6090011UI : size = 4 : data = System.BitConverter.GetBytes(err) : GoTo Write_SDO_Handler
            End If
Write_SDO_Handler:
            ' The success reply echoes the received size and data; the abort log shows the code
            ' bytes.
            If err = 0 Then
                I87123_ResponseMasterSDO(ST_NODE, 0, IDX, SIDX, size, data)
                text = "SDO Write " & IDX.ToString("X4") & "-" & SIDX.ToString("X2") & ":  OK"
            Else
                I87123_SDOAbortTransmit(ST_NODE, NODE, IDX, SIDX, err, BlockMode)
                text = "SDO Abort " & IDX.ToString("X4") & "-" & SIDX.ToString("X2") & ":"
                If size <> 0 Then
                    For i = 0 To size - 1
                        text &= " " & data(i).ToString("X2")
                    Next i
                End If
            End If

            ISR_Str = text
        End If

    End Sub
    ''' <summary>
    ''' Applies a received PDO to the outputs when its COB-ID is 0x200 plus NODE (0x201 for node 1)
    ''' and it carries at least two bytes. The first four buffer bytes are read as one value, so on
    ''' a little-endian machine data 34 12 sets outputs 0x1234; other COB-IDs are ignored without
    ''' logging.
    ''' </summary>
    Public Sub UserRXPDOISR()
        Dim ST_NODE As Byte
        Dim COBID As UInt16
        Dim i, RETURN_ERR As UInt16
        Dim data(8) As Byte
        Dim size As Byte
        Dim text As String
        Dim dout As UInt32

        RETURN_ERR = I87123_GetMasterRxPDOEvent(ST_NODE, COBID, size, data)
        If RETURN_ERR = 0 Then
            If COBID = &H200 + NODE AndAlso size >= 2 Then
                dout = BitConverter.ToUInt32(data, 0)
                pac_WriteDO(HPORT, DO_MODULE_SLOT, DO_TOTAL_CH, dout)
                text = "PDO " & COBID.ToString("X3") & " Output:"
                For i = 0 To size - 1
                    text &= " " & data(i).ToString("X2")
                Next i
                ISR_Str = text
            End If
        End If

    End Sub

    ''' <summary>
    ''' Answers a remote request for COB-ID 0x180 plus NODE by reading the inputs and sending their
    ''' low two bytes; inputs 0x1234 go out as 34 12 on a little-endian machine.
    ''' </summary>
    Public Sub UserREMOTEPDOISR()
        Dim ST_NODE, size As Byte
        Dim COBID, RETURN_ERR, i As UInt16
        Dim data(8) As Byte
        Dim Din As UInteger
        Dim text As String
        RETURN_ERR = I87123_GetMasterRemotePDOEvent(ST_NODE, COBID)
        If RETURN_ERR = 0 Then
            If COBID = &H180 + NODE Then
                Din = 0
                pac_ReadDI(HPORT, DI_MODULE_SLOT, DI_TOTAL_CH, Din)
                data = BitConverter.GetBytes(Din) : size = 2
                I87123_ResponseMasterPDO(ST_NODE, COBID, size, data)
                text = "PDO " & COBID.ToString("X3") & " Remote:"
                If size <> 0 Then
                    For i = 0 To size - 1
                        text &= " " & data(i).ToString("X2")
                    Next i
                End If
                ISR_Str = text
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Starts with slot 0, baud index 0 and node 1 to match the first combo entries, and opens COM0
    ''' at 115200 baud, 8N1, for the life of the form; the master is not started until Btn_Initial
    ''' is clicked.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SLOT = 0 : BAUD = 0 : NODE = 1 '' Default Values
        Combo_Slot.Enabled = True : Combo_Baud.Enabled = True : Combo_Node.Enabled = True
        Combo_Slot.SelectedIndex = 0 : Combo_Baud.SelectedIndex = 0 : Combo_Node.SelectedIndex = 0
        Btn_Clear.Enabled = False
        HPORT = uart_Open("COM0:,115200,N,8,1")
    End Sub

    ''' <summary>
    ''' Stops the master before closing the port it was started with.
    ''' </summary>
    Private Sub Form1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        I87123_ShutdownMaster(SLOT)
        uart_Close(HPORT)
    End Sub

    Private Sub Combo_Slot_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Combo_Slot.SelectedIndexChanged
        SLOT = Combo_Slot.SelectedIndex
    End Sub

    Private Sub Combo_Baud_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Combo_Baud.SelectedIndexChanged
        BAUD = Combo_Baud.SelectedIndex
    End Sub

    Private Sub Combo_Node_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Combo_Node.SelectedIndexChanged
        ' Combo index 0 maps to node 1, so node numbers start at 1.
        NODE = Combo_Node.SelectedIndex + 1
    End Sub

    ''' <summary>
    ''' Starting the master must succeed before anything else; on failure the settings stay
    ''' editable. Later install failures are only reported and setup continues, so a callback can be
    ''' absent while the form still runs.
    ''' </summary>
    Private Sub Btn_Initial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Initial.Click
        Dim pdo_list(8) As UInt32

        ret = I87123_InitMaster(SLOT, HPORT, NODE, BAUD, BlockMode)
        If ret <> 0 Then
            errstr = "Initial Error, = " + ret.ToString("D")
            MessageBox.Show(errstr)
            Return
        End If

        ' Settings are locked while the master runs, since every master call uses SLOT and the PDO
        ' entries depend on NODE.
        Combo_Slot.Enabled = False : Combo_Baud.Enabled = False : Combo_Node.Enabled = False
        Btn_Initial.Enabled = False : Btn_Initial.Visible = False : Btn_Shutdown.Enabled = True
        Btn_Clear.Enabled = True

        RSDOISR = New ReadSDOISR(AddressOf UserRSDOISR)
        ret = I87123_InstallReadSDOISR(SLOT, RSDOISR)
        If ret <> 0 Then
            errstr = "Install Read SDO ISR Error, = " + ret.ToString("D")
            MessageBox.Show(errstr)
        End If


        WSDOISR = New WriteSDOISR(AddressOf UserWSDOISR)
        ret = I87123_InstallWriteSDOISR(SLOT, WSDOISR)
        If ret <> 0 Then
            errstr = "Install Write SDO ISR Error, = " + ret.ToString("D")
            MessageBox.Show(errstr)
        End If

        RXPDOISR = New RxPDOISR(AddressOf UserRXPDOISR)
        ret = I87123_InstallRxPDOISR(SLOT, RXPDOISR)
        If ret <> 0 Then
            errstr = "Install output PDO ISR Error, = " + ret.ToString("D")
            MessageBox.Show(errstr)
        End If

        ' Registers COB-ID 0x200 plus NODE, the ID UserRXPDOISR accepts.
        I87123_InstallPDO_List(SLOT, NODE, &H200 + NODE, 0, 1, 255, 0, 0, pdo_list, BlockMode)

        REMOTEPDOISR = New RemotePDOISR(AddressOf UserREMOTEPDOISR)
        ret = I87123_InstallRemotePDOISR(SLOT, REMOTEPDOISR)
        If ret <> 0 Then
            errstr = "Install remote PDO ISR Error, = " + ret.ToString("D")
            MessageBox.Show(errstr)
        End If
        ' Registers COB-ID 0x180 plus NODE, the ID UserREMOTEPDOISR answers.
        I87123_InstallPDO_List(SLOT, NODE, &H180 + NODE, 1, 1, 255, 0, 0, pdo_list, BlockMode)

        ' Polling of ISR_Str starts only once the callbacks are installed.
        Timer1.Enabled = True

    End Sub

    ''' <summary>
    ''' If shutdown fails the form stays in its running state. On success the UI returns to setup
    ''' mode and the node combo goes back to its first entry, so NODE returns to 1.
    ''' </summary>
    Private Sub Btn_Shutdown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Shutdown.Click
        ret = I87123_ShutdownMaster(SLOT)
        If (ret <> 0) Then
            errstr = "Shutdown Error, = " + ret.ToString("D")
            MessageBox.Show(errstr)
            Return
        End If

        Combo_Slot.Enabled = True : Combo_Baud.Enabled = True : Combo_Node.Enabled = True
        Btn_Initial.Enabled = True : Btn_Initial.Visible = True : Btn_Shutdown.Enabled = False
        Btn_Clear.Enabled = False
        Combo_Node.SelectedIndex = 0
        List_Monitor.Items.Clear()
        Timer1.Enabled = False

    End Sub

    Private Sub Btn_Clear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Clear.Click
        List_Monitor.Items.Clear()
    End Sub

    ''' <summary>
    ''' Moves at most one pending line per tick into the list and clears the hand-off so the same
    ''' line is not added twice.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If ISR_Str <> "" Then
            List_Monitor.Items.Add(ISR_Str)
            ISR_Str = ""
        End If
    End Sub
End Class
