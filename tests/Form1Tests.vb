Imports System.Collections.Concurrent
Imports System.IO
Imports System.Threading
Imports Xunit

' Drives Form1 as a user does: its combo boxes and buttons, the CANopen master's frames typed on
' standard input, and the replies and outputs read from standard output. The console and the
' stand-ins belong to the whole process, so all tests stand in this one class and run in turn.
Public Class Form1Tests
    Implements IDisposable

    ' Hands the stand-in one typed line at a time; its input ends when the test ends.
    Private Class Keyboard
        Inherits TextReader
        ''' <summary>
        ''' Send and the shutdown test add lines here, and the reader thread of I87123W takes them
        ''' in order. CompleteAdding in Dispose makes the blocked TryTake return with line still
        ''' Nothing, which ReadFrames treats as the end of input.
        ''' </summary>
        Public ReadOnly Lines As New BlockingCollection(Of String)
        Public Overrides Function ReadLine() As String
            Dim line As String = Nothing
            Lines.TryTake(line, Timeout.Infinite)
            Return line
        End Function
    End Class

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own keyboard, output buffer
    ''' and form.
    ''' </summary>
    Private ReadOnly keys As New Keyboard
    Private ReadOnly screen As New StringWriter
    Private ReadOnly form As New Form1

    Public Sub New()
        Console.SetIn(keys)
        Console.SetOut(screen)
        ' pac_ReadDI parses this as hex, so the inputs read as 0x1234. Object 6000-01 then gives
        ' the low byte 34, 6000-02 gives the high byte 12, and the remote PDO answer is "34 12".
        Environment.SetEnvironmentVariable("WINPAC_DI", "1234")
        form.Show()
    End Sub

    ''' <summary>
    ''' When input ends, ReadFrames goes on reading if Console.In already holds the next test's
    ''' keyboard. Otherwise its thread exits, and the next InitMaster starts another one.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
        keys.Lines.CompleteAdding()
    End Sub

    ''' <summary>
    ''' Only the form's direct children are searched. A name that is not found gives Nothing.
    ''' </summary>
    Private Function Find(Of T As Control)(ByVal name As String) As T
        Return DirectCast(form.Controls(name), T)
    End Function

    Private Function Monitor() As ListBox.ObjectCollection
        Return Find(Of ListBox)("List_Monitor").Items
    End Function

    ''' <summary>
    ''' Nodes are listed from 1, so node 5 is index 4. Requests to it then come on 605 (600 + node),
    ''' and its replies go out on 585 (580 + node).
    ''' </summary>
    Private Sub Start(ByVal node As Integer)
        Find(Of ComboBox)("Combo_Node").SelectedIndex = node - 1
        Find(Of Button)("Btn_Initial").PerformClick()
    End Sub

    ''' <summary>
    ''' Messages are pumped every 10 ms until done holds or 5 seconds pass. It returns either way,
    ''' so callers must check the outcome themselves.
    ''' </summary>
    Private Sub RunUntil(ByVal done As Func(Of Boolean))
        Dim deadline = Date.Now.AddSeconds(5)
        While Not done() AndAlso Date.Now < deadline
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    ' Types one frame and lets the form run until the monitor list shows a line for it.
    Private Function Send(ByVal frame As String) As String
        ' The count is taken before the frame is added, so the new line's index is known. If no
        ' line appears in time, "(no line)" is returned and the assertion fails with a readable
        ' value.
        Dim count = Monitor().Count
        keys.Lines.Add(frame)
        RunUntil(Function() Monitor().Count > count)
        Return If(Monitor().Count > count, CStr(Monitor()(count)), "(no line)")
    End Function

    ' The last lines written to standard output.
    Private Sub Shows(ByVal ParamArray lines As String())
        ' Only the tail of everything printed is checked. The given lines must be the last ones
        ' written, in this order, each followed by the platform newline.
        Assert.EndsWith(String.Join(Environment.NewLine, lines) & Environment.NewLine, screen.ToString())
    End Sub

    <Fact>
    Public Sub InitialMasterLocksTheSettingsAndAnswersTheChosenNode()
        Start(5)
        Assert.False(Find(Of ComboBox)("Combo_Slot").Enabled)
        Assert.False(Find(Of ComboBox)("Combo_Baud").Enabled)
        Assert.False(Find(Of ComboBox)("Combo_Node").Enabled)
        Assert.True(Find(Of Button)("Btn_Shutdown").Enabled)
        ' For a one-byte read reply the command is 43 Or ((4 - 1) << 2) = 4F, and 34 is the low
        ' byte of 0x1234.
        Assert.Equal("SDO Read 6000-01: 34", Send("605 40 00 60 01 00 00 00 00"))
        Shows("585 4F 00 60 01 34 00 00 00")
    End Sub

    <Fact>
    Public Sub SdoReadsAnswerTheInputsAndTheOutputCount()
        Start(5)
        Assert.Equal("SDO Read 6000-02: 12", Send("605 40 00 60 02 00 00 00 00"))
        Shows("585 4F 00 60 02 12 00 00 00")
        ' Sub-index 0 of 6200 is expected to answer 02, matching the two output sub-indices
        ' written below.
        Assert.Equal("SDO Read 6200-00: 02", Send("605 40 00 62 00 00 00 00 00"))
        Shows("585 4F 00 62 00 02 00 00 00")
    End Sub

    <Fact>
    Public Sub SdoWritesSetEachByteOfTheOutputs()
        Start(5)
        ' Command 2F carries 4 - ((2F >> 2) And 3) = 1 byte.
        Assert.Equal("SDO Write 6200-02:  OK", Send("605 2F 00 62 02 CD 00 00 00"))
        Shows("585 60 00 62 02 00 00 00 00")
        Assert.Equal("SDO Write 6200-01:  OK", Send("605 2F 00 62 01 AB 00 00 00"))
        ' The DO line printed before the reply holds both bytes: CD from sub-index 2 as the high
        ' byte and AB from sub-index 1 as the low byte.
        Shows("DO slot 1: CDAB", "585 60 00 62 01 00 00 00 00")
        Assert.Equal("SDO Read 6200-01: AB", Send("605 40 00 62 01 00 00 00 00"))
        Assert.Equal("SDO Read 6200-02: CD", Send("605 40 00 62 02 00 00 00 00"))
    End Sub

    <Fact>
    Public Sub AReceivePdoSetsTheOutputs()
        Start(5)
        ' Data bytes go low byte first, so 78 56 gives 5678.
        Assert.Equal("PDO 205 Output: 78 56", Send("205 78 56"))
        Shows("DO slot 1: 5678")
    End Sub

    <Fact>
    Public Sub ARemoteRequestIsAnsweredWithTheInputs()
        Start(5)
        Assert.Equal("PDO 185 Remote: 34 12", Send("185 R"))
        Shows("185 34 12")
    End Sub

    <Fact>
    Public Sub ShutdownFreesTheSettingsAndStopsAnswering()
        Start(5)
        ' A line is put in the monitor first, so the empty check below shows that shutdown clears
        ' the list.
        Send("185 R")
        Find(Of Button)("Btn_Shutdown").PerformClick()
        Assert.True(Find(Of ComboBox)("Combo_Slot").Enabled)
        Assert.True(Find(Of ComboBox)("Combo_Node").Enabled)
        Assert.True(Find(Of Button)("Btn_Initial").Visible)
        Assert.False(Find(Of Button)("Btn_Clear").Enabled)
        Assert.Empty(Monitor())
        Dim before = screen.ToString()
        ' Serve drops this frame because started is False. The test waits until the line is taken,
        ' then 300 ms more, and requires nothing new on standard output.
        keys.Lines.Add("605 40 00 60 01 00 00 00 00")
        RunUntil(Function() keys.Lines.Count = 0)
        Thread.Sleep(300)
        Assert.Equal(before, screen.ToString())
    End Sub

    <Fact>
    Public Sub ClearIsEnabledByInitialMasterAndEmptiesTheMonitorList()
        Start(5)
        Send("185 R")
        Find(Of Button)("Btn_Clear").PerformClick()
        Assert.Empty(Monitor())
    End Sub

    <Fact>
    Public Sub AnSdoWriteOfTheWrongSizeIsAbortedAndLeavesTheOutputs()
        Start(5)
        Send("605 2F 00 62 01 5A 00 00 00")
        ' Command 2B carries 4 - ((2B >> 2) And 3) = 2 bytes. The abort code appears low byte
        ' first, because SendSdo copies BitConverter.GetBytes(code).
        Assert.Equal("SDO Abort 6200-01: 10 00 07 06", Send("605 2B 00 62 01 11 22 00 00"))
        Shows("585 80 00 62 01 10 00 07 06")
        Assert.Equal("SDO Read 6200-01: 5A", Send("605 40 00 62 01 00 00 00 00"))
    End Sub

    <Fact>
    Public Sub SdoRequestsOutsideTheObjectsAreAborted()
        Start(5)
        Assert.Equal("SDO Abort 6100-00: 00 00 02 06", Send("605 40 00 61 00 00 00 00 00"))
        Shows("585 80 00 61 00 00 00 02 06")
        Assert.Equal("SDO Abort 6000-03: 11 00 09 06", Send("605 40 00 60 03 00 00 00 00"))
        Assert.Equal("SDO Abort 6200-03: 11 00 09 06", Send("605 40 00 62 03 00 00 00 00"))
        ' A write to sub-index 0 is expected to abort with a different code than a write to the
        ' unknown sub-index 03.
        Assert.Equal("SDO Abort 6200-00: 02 00 01 06", Send("605 2F 00 62 00 01 00 00 00"))
        Shows("585 80 00 62 00 02 00 01 06")
        Assert.Equal("SDO Abort 6200-03: 11 00 09 06", Send("605 2F 00 62 03 01 00 00 00"))
        Assert.Equal("SDO Abort 6000-01: 11 00 09 06", Send("605 2F 00 60 01 01 00 00 00"))
    End Sub
End Class
