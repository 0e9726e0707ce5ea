' Stand-in for the controller vendor's WinPacNet library and the backplane I/O behind it. The
' DO modules' outputs are kept in memory and each write is printed on standard output; the DI
' module's inputs are read from the environment variable WINPAC_DI in hex (0 when unset).
Imports System.Globalization

Namespace WinPacNet
    Public Class WinPAC
        Private Shared ReadOnly outputs As New Dictionary(Of Integer, UInt32)

        Public Shared Function uart_Open(ByVal settings As String) As IntPtr
            Return New IntPtr(1)
        End Function

        Public Shared Function uart_Close(ByVal port As IntPtr) As Boolean
            Return True
        End Function

        Public Shared Sub pac_ReadDI(ByVal port As IntPtr, ByVal slot As Integer, ByVal channels As Integer, ByRef value As UInt32)
            UInt32.TryParse(Environment.GetEnvironmentVariable("WINPAC_DI"), NumberStyles.HexNumber, CultureInfo.InvariantCulture, value)
            value = value And ChannelMask(channels)
        End Sub

        Public Shared Sub pac_ReadDO(ByVal port As IntPtr, ByVal slot As Integer, ByVal channels As Integer, ByRef value As UInt32)
            SyncLock outputs
                outputs.TryGetValue(slot, value)
            End SyncLock
        End Sub

        Public Shared Sub pac_WriteDO(ByVal port As IntPtr, ByVal slot As Integer, ByVal channels As Integer, ByVal value As UInt32)
            value = value And ChannelMask(channels)
            SyncLock outputs
                outputs(slot) = value
            End SyncLock
            Console.WriteLine("DO slot {0}: {1:X4}", slot, value)
        End Sub

        Private Shared Function ChannelMask(ByVal channels As Integer) As UInt32
            Return If(channels >= 32, UInt32.MaxValue, (1UI << channels) - 1UI)
        End Function
    End Class
End Namespace
