' Stand-in for the controller vendor's I87123W_Net library and the CANopen slave module and bus
' behind it. The rack holds the module in slot 0. While the module is started, the CANopen
' master's frames are read as lines on standard input, the COB-ID and then the data bytes in hex
' or R for a remote request ("605 40 00 60 01 00 00 00 00", "185 R"), and the module's replies
' are written to standard output in the same form.
Imports System.Globalization
Imports System.Threading

Namespace I87123W_Net
    Public Class I87123W
        Public Delegate Sub ReadSDOISR()
        Public Delegate Sub WriteSDOISR()
        Public Delegate Sub RxPDOISR()
        Public Delegate Sub RemotePDOISR()

        Private Enum EventKind
            None
            ReadSdo
            WriteSdo
            RxPdo
            RemotePdo
        End Enum

        Private Const ModuleSlot As Byte = 0
        Private Const Failed As UInt16 = 1

        ' Keeps the form's calls apart from the frames served on the reader thread.
        Private Shared ReadOnly gate As New Object
        Private Shared reader As Thread
        Private Shared started As Boolean
        Private Shared node As Byte
        Private Shared readSdo As ReadSDOISR
        Private Shared writeSdo As WriteSDOISR
        Private Shared rxPdo As RxPDOISR
        Private Shared remotePdo As RemotePDOISR
        Private Shared ReadOnly receivePdos As New HashSet(Of UInt16)
        Private Shared ReadOnly transmitPdos As New HashSet(Of UInt16)
        ' The event whose ISR is running, and its frame.
        Private Shared serving As EventKind
        Private Shared eventCobId As UInt16
        Private Shared eventData As Byte()

        Public Shared Function I87123_InitMaster(ByVal slot As Byte, ByVal port As IntPtr, ByVal nodeId As Byte, ByVal baud As Byte, ByVal blockMode As Byte) As UInt16
            If slot <> ModuleSlot Then Return Failed
            SyncLock gate
                started = True
                node = nodeId
                If reader Is Nothing Then
                    reader = New Thread(AddressOf ReadFrames) With {.IsBackground = True}
                    reader.Start()
                End If
            End SyncLock
            Return 0
        End Function

        Public Shared Function I87123_ShutdownMaster(ByVal slot As Byte) As UInt16
            SyncLock gate
                If Not Ready(slot) Then Return Failed
                started = False
                readSdo = Nothing : writeSdo = Nothing : rxPdo = Nothing : remotePdo = Nothing
                receivePdos.Clear() : transmitPdos.Clear()
            End SyncLock
            Return 0
        End Function

        Public Shared Function I87123_InstallReadSDOISR(ByVal slot As Byte, ByVal isr As ReadSDOISR) As UInt16
            Return Install(slot, isr, readSdo)
        End Function

        Public Shared Function I87123_InstallWriteSDOISR(ByVal slot As Byte, ByVal isr As WriteSDOISR) As UInt16
            Return Install(slot, isr, writeSdo)
        End Function

        Public Shared Function I87123_InstallRxPDOISR(ByVal slot As Byte, ByVal isr As RxPDOISR) As UInt16
            Return Install(slot, isr, rxPdo)
        End Function

        Public Shared Function I87123_InstallRemotePDOISR(ByVal slot As Byte, ByVal isr As RemotePDOISR) As UInt16
            Return Install(slot, isr, remotePdo)
        End Function

        ' Direction 0 is a PDO that the module receives, 1 one that it transmits; the
        ' communication and mapping arguments are not used.
        Public Shared Function I87123_InstallPDO_List(ByVal slot As Byte, ByVal nodeId As Byte, ByVal cobId As UInt16, ByVal direction As Byte,
                                                      ByVal pdoNumber As Byte, ByVal transmissionType As Byte, ByVal inhibitTime As UInt16,
                                                      ByVal eventTimer As UInt16, ByVal mapping As UInt32(), ByVal blockMode As Byte) As UInt16
            If Not Ready(slot) OrElse direction > 1 Then Return Failed
            SyncLock gate
                If direction = 0 Then receivePdos.Add(cobId) Else transmitPdos.Add(cobId)
            End SyncLock
            Return 0
        End Function

        ' The event functions hand back the slot in their first argument.
        Public Shared Function I87123_GetMasterReadSDOEvent(ByRef slot As Byte, ByRef index As UInt16, ByRef subIndex As Byte) As UInt16
            If serving <> EventKind.ReadSdo Then Return Failed
            slot = ModuleSlot : index = BitConverter.ToUInt16(eventData, 1) : subIndex = eventData(3)
            Return 0
        End Function

        Public Shared Function I87123_GetMasterWriteSDOEvent(ByRef slot As Byte, ByRef index As UInt16, ByRef subIndex As Byte, ByRef size As Byte, ByVal data As Byte()) As UInt16
            If serving <> EventKind.WriteSdo Then Return Failed
            slot = ModuleSlot : index = BitConverter.ToUInt16(eventData, 1) : subIndex = eventData(3)
            ' Commands 2F, 2B, 27 and 23 carry 1, 2, 3 and 4 bytes.
            size = CByte(4 - ((eventData(0) >> 2) And 3))
            Array.Copy(eventData, 4, data, 0, size)
            Return 0
        End Function

        Public Shared Function I87123_GetMasterRxPDOEvent(ByRef slot As Byte, ByRef cobId As UInt16, ByRef size As Byte, ByVal data As Byte()) As UInt16
            If serving <> EventKind.RxPdo Then Return Failed
            slot = ModuleSlot : cobId = eventCobId : size = CByte(eventData.Length)
            eventData.CopyTo(data, 0)
            Return 0
        End Function

        Public Shared Function I87123_GetMasterRemotePDOEvent(ByRef slot As Byte, ByRef cobId As UInt16) As UInt16
            If serving <> EventKind.RemotePdo Then Return Failed
            slot = ModuleSlot : cobId = eventCobId
            Return 0
        End Function

        ' Answers the SDO request being served: a read with 1 to 4 bytes of data, a write with
        ' command 60.
        Public Shared Function I87123_ResponseMasterSDO(ByVal slot As Byte, ByVal mode As Byte, ByVal index As UInt16, ByVal subIndex As Byte, ByVal size As Byte, ByVal data As Byte()) As UInt16
            If Not Ready(slot) Then Return Failed
            If serving = EventKind.ReadSdo AndAlso size >= 1 AndAlso size <= 4 Then
                SendSdo(CByte(&H43 Or ((4 - size) << 2)), index, subIndex, data, size)
            ElseIf serving = EventKind.WriteSdo Then
                SendSdo(&H60, index, subIndex, data, 0)
            Else
                Return Failed
            End If
            Return 0
        End Function

        Public Shared Function I87123_SDOAbortTransmit(ByVal slot As Byte, ByVal nodeId As Byte, ByVal index As UInt16, ByVal subIndex As Byte, ByVal code As UInt32, ByVal blockMode As Byte) As UInt16
            If Not Ready(slot) OrElse (serving <> EventKind.ReadSdo AndAlso serving <> EventKind.WriteSdo) Then Return Failed
            SendSdo(&H80, index, subIndex, BitConverter.GetBytes(code), 4)
            Return 0
        End Function

        ' Answers the remote request being served with the PDO's data.
        Public Shared Function I87123_ResponseMasterPDO(ByVal slot As Byte, ByVal cobId As UInt16, ByVal size As Byte, ByVal data As Byte()) As UInt16
            If Not Ready(slot) OrElse serving <> EventKind.RemotePdo Then Return Failed
            Console.WriteLine(cobId.ToString("X3") & " " & BitConverter.ToString(data, 0, size).Replace("-", " "))
            Return 0
        End Function

        Private Shared Function Install(Of T)(ByVal slot As Byte, ByVal isr As T, ByRef installed As T) As UInt16
            If Not Ready(slot) Then Return Failed
            installed = isr
            Return 0
        End Function

        Private Shared Function Ready(ByVal slot As Byte) As Boolean
            Return slot = ModuleSlot AndAlso started
        End Function

        Private Shared Sub SendSdo(ByVal command As Byte, ByVal index As UInt16, ByVal subIndex As Byte, ByVal data As Byte(), ByVal size As Integer)
            Dim frame(7) As Byte
            frame(0) = command
            BitConverter.GetBytes(index).CopyTo(frame, 1)
            frame(3) = subIndex
            Array.Copy(data, 0, frame, 4, size)
            Console.WriteLine((&H580 + node).ToString("X3") & " " & BitConverter.ToString(frame).Replace("-", " "))
        End Sub

        ' Reads frames until the input ends, going on with a new input that has been set in the
        ' place of the one that ended.
        Private Shared Sub ReadFrames()
            Do
                Dim input = Console.In
                Dim line = input.ReadLine()
                If line IsNot Nothing Then
                    Serve(line)
                Else
                    SyncLock gate
                        If Console.In Is input Then
                            reader = Nothing
                            Return
                        End If
                    End SyncLock
                End If
            Loop
        End Sub

        Private Shared Sub Serve(ByVal line As String)
            Dim parts = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Dim cobId As UInt16
            If parts.Length < 2 OrElse parts.Length > 9 OrElse Not UInt16.TryParse(parts(0), NumberStyles.HexNumber, CultureInfo.InvariantCulture, cobId) Then Return
            Dim remote = parts.Length = 2 AndAlso parts(1) = "R"
            Dim data(parts.Length - 2) As Byte
            For i = 1 To parts.Length - 1
                If Not remote AndAlso Not Byte.TryParse(parts(i), NumberStyles.HexNumber, CultureInfo.InvariantCulture, data(i - 1)) Then Return
            Next
            SyncLock gate
                If Not started Then Return
                eventCobId = cobId : eventData = data
                If Not remote AndAlso cobId = &H600 + node AndAlso data.Length = 8 Then
                    Select Case data(0)
                        Case &H40 : Raise(EventKind.ReadSdo, readSdo)
                        Case &H2F, &H2B, &H27, &H23 : Raise(EventKind.WriteSdo, writeSdo)
                    End Select
                ElseIf Not remote AndAlso receivePdos.Contains(cobId) Then
                    Raise(EventKind.RxPdo, rxPdo)
                ElseIf remote AndAlso transmitPdos.Contains(cobId) Then
                    Raise(EventKind.RemotePdo, remotePdo)
                End If
            End SyncLock
        End Sub

        Private Shared Sub Raise(ByVal kind As EventKind, ByVal isr As [Delegate])
            If isr Is Nothing Then Return
            serving = kind
            Try
                isr.DynamicInvoke()
            Finally
                serving = EventKind.None
            End Try
        End Sub
    End Class
End Namespace
