<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Combo_Node As System.Windows.Forms.ComboBox
    Friend WithEvents Combo_Baud As System.Windows.Forms.ComboBox
    Friend WithEvents Combo_Slot As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Btn_Initial As System.Windows.Forms.Button
    Friend WithEvents Btn_Shutdown As System.Windows.Forms.Button
    Friend WithEvents List_Monitor As System.Windows.Forms.ListBox
    Friend WithEvents Btn_Clear As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Combo_Node = New System.Windows.Forms.ComboBox
        Me.Combo_Baud = New System.Windows.Forms.ComboBox
        Me.Combo_Slot = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Btn_Initial = New System.Windows.Forms.Button
        Me.Btn_Shutdown = New System.Windows.Forms.Button
        Me.List_Monitor = New System.Windows.Forms.ListBox
        Me.Btn_Clear = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(24, 67)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(66, 19)
        Me.Label3.Text = "Master ID"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(24, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 19)
        Me.Label1.Text = "Slot No."
        '
        'Combo_Node
        '
        Me.Combo_Node.Items.Add("    1")
        Me.Combo_Node.Items.Add("    2")
        Me.Combo_Node.Items.Add("    3")
        Me.Combo_Node.Items.Add("    4")
        Me.Combo_Node.Items.Add("    5")
        Me.Combo_Node.Items.Add("    6")
        Me.Combo_Node.Items.Add("    7")
        Me.Combo_Node.Items.Add("    8")
        Me.Combo_Node.Items.Add("    9")
        Me.Combo_Node.Items.Add("  10")
        Me.Combo_Node.Items.Add("  11")
        Me.Combo_Node.Items.Add("  12")
        Me.Combo_Node.Items.Add("  13")
        Me.Combo_Node.Items.Add("  14")
        Me.Combo_Node.Items.Add("  15")
        Me.Combo_Node.Items.Add("  16")
        Me.Combo_Node.Items.Add("  17")
        Me.Combo_Node.Items.Add("  18")
        Me.Combo_Node.Items.Add("  19")
        Me.Combo_Node.Items.Add("  20")
        Me.Combo_Node.Items.Add("  21")
        Me.Combo_Node.Items.Add("  22")
        Me.Combo_Node.Items.Add("  23")
        Me.Combo_Node.Items.Add("  24")
        Me.Combo_Node.Items.Add("  25")
        Me.Combo_Node.Items.Add("  26")
        Me.Combo_Node.Items.Add("  27")
        Me.Combo_Node.Items.Add("  28")
        Me.Combo_Node.Items.Add("  29")
        Me.Combo_Node.Items.Add("  30")
        Me.Combo_Node.Items.Add("  31")
        Me.Combo_Node.Items.Add("  32")
        Me.Combo_Node.Items.Add("  33")
        Me.Combo_Node.Items.Add("  34")
        Me.Combo_Node.Items.Add("  35")
        Me.Combo_Node.Items.Add("  36")
        Me.Combo_Node.Items.Add("  37")
        Me.Combo_Node.Items.Add("  38")
        Me.Combo_Node.Items.Add("  39")
        Me.Combo_Node.Items.Add("  40")
        Me.Combo_Node.Items.Add("  41")
        Me.Combo_Node.Items.Add("  42")
        Me.Combo_Node.Items.Add("  43")
        Me.Combo_Node.Items.Add("  44")
        Me.Combo_Node.Items.Add("  45")
        Me.Combo_Node.Items.Add("  46")
        Me.Combo_Node.Items.Add("  47")
        Me.Combo_Node.Items.Add("  48")
        Me.Combo_Node.Items.Add("  49")
        Me.Combo_Node.Items.Add("  50")
        Me.Combo_Node.Items.Add("  51")
        Me.Combo_Node.Items.Add("  52")
        Me.Combo_Node.Items.Add("  53")
        Me.Combo_Node.Items.Add("  54")
        Me.Combo_Node.Items.Add("  55")
        Me.Combo_Node.Items.Add("  56")
        Me.Combo_Node.Items.Add("  57")
        Me.Combo_Node.Items.Add("  58")
        Me.Combo_Node.Items.Add("  59")
        Me.Combo_Node.Items.Add("  60")
        Me.Combo_Node.Items.Add("  61")
        Me.Combo_Node.Items.Add("  62")
        Me.Combo_Node.Items.Add("  63")
        Me.Combo_Node.Items.Add("  64")
        Me.Combo_Node.Items.Add("  65")
        Me.Combo_Node.Items.Add("  66")
        Me.Combo_Node.Items.Add("  67")
        Me.Combo_Node.Items.Add("  68")
        Me.Combo_Node.Items.Add("  69")
        Me.Combo_Node.Items.Add("  70")
        Me.Combo_Node.Items.Add("  71")
        Me.Combo_Node.Items.Add("  72")
        Me.Combo_Node.Items.Add("  73")
        Me.Combo_Node.Items.Add("  74")
        Me.Combo_Node.Items.Add("  75")
        Me.Combo_Node.Items.Add("  76")
        Me.Combo_Node.Items.Add("  77")
        Me.Combo_Node.Items.Add("  78")
        Me.Combo_Node.Items.Add("  79")
        Me.Combo_Node.Items.Add("  80")
        Me.Combo_Node.Items.Add("  81")
        Me.Combo_Node.Items.Add("  82")
        Me.Combo_Node.Items.Add("  83")
        Me.Combo_Node.Items.Add("  84")
        Me.Combo_Node.Items.Add("  85")
        Me.Combo_Node.Items.Add("  86")
        Me.Combo_Node.Items.Add("  87")
        Me.Combo_Node.Items.Add("  88")
        Me.Combo_Node.Items.Add("  89")
        Me.Combo_Node.Items.Add("  90")
        Me.Combo_Node.Items.Add("  91")
        Me.Combo_Node.Items.Add("  92")
        Me.Combo_Node.Items.Add("  93")
        Me.Combo_Node.Items.Add("  94")
        Me.Combo_Node.Items.Add("  95")
        Me.Combo_Node.Items.Add("  96")
        Me.Combo_Node.Items.Add("  97")
        Me.Combo_Node.Items.Add("  98")
        Me.Combo_Node.Items.Add("  99")
        Me.Combo_Node.Items.Add("100")
        Me.Combo_Node.Items.Add("101")
        Me.Combo_Node.Items.Add("102")
        Me.Combo_Node.Items.Add("103")
        Me.Combo_Node.Items.Add("104")
        Me.Combo_Node.Items.Add("105")
        Me.Combo_Node.Items.Add("106")
        Me.Combo_Node.Items.Add("107")
        Me.Combo_Node.Items.Add("108")
        Me.Combo_Node.Items.Add("109")
        Me.Combo_Node.Items.Add("110")
        Me.Combo_Node.Items.Add("111")
        Me.Combo_Node.Items.Add("112")
        Me.Combo_Node.Items.Add("113")
        Me.Combo_Node.Items.Add("114")
        Me.Combo_Node.Items.Add("115")
        Me.Combo_Node.Items.Add("116")
        Me.Combo_Node.Items.Add("117")
        Me.Combo_Node.Items.Add("118")
        Me.Combo_Node.Items.Add("119")
        Me.Combo_Node.Items.Add("120")
        Me.Combo_Node.Items.Add("121")
        Me.Combo_Node.Items.Add("122")
        Me.Combo_Node.Items.Add("123")
        Me.Combo_Node.Items.Add("124")
        Me.Combo_Node.Items.Add("125")
        Me.Combo_Node.Items.Add("126")
        Me.Combo_Node.Items.Add("127")
        Me.Combo_Node.Location = New System.Drawing.Point(89, 63)
        Me.Combo_Node.Name = "Combo_Node"
        Me.Combo_Node.Size = New System.Drawing.Size(126, 23)
        Me.Combo_Node.TabIndex = 41
        '
        'Combo_Baud
        '
        Me.Combo_Baud.Items.Add("    10 kbps")
        Me.Combo_Baud.Items.Add("    20 kbps")
        Me.Combo_Baud.Items.Add("    50 kbps")
        Me.Combo_Baud.Items.Add("  125 kbps")
        Me.Combo_Baud.Items.Add("  250 kbps")
        Me.Combo_Baud.Items.Add("  500 kbps")
        Me.Combo_Baud.Items.Add("  800 kbps")
        Me.Combo_Baud.Items.Add("1000 kbps")
        Me.Combo_Baud.Location = New System.Drawing.Point(89, 34)
        Me.Combo_Baud.Name = "Combo_Baud"
        Me.Combo_Baud.Size = New System.Drawing.Size(126, 23)
        Me.Combo_Baud.TabIndex = 42
        '
        'Combo_Slot
        '
        Me.Combo_Slot.Items.Add("0")
        Me.Combo_Slot.Items.Add("1")
        Me.Combo_Slot.Items.Add("2")
        Me.Combo_Slot.Items.Add("3")
        Me.Combo_Slot.Items.Add("4")
        Me.Combo_Slot.Items.Add("5")
        Me.Combo_Slot.Items.Add("6")
        Me.Combo_Slot.Items.Add("7")
        Me.Combo_Slot.Location = New System.Drawing.Point(89, 5)
        Me.Combo_Slot.Name = "Combo_Slot"
        Me.Combo_Slot.Size = New System.Drawing.Size(126, 23)
        Me.Combo_Slot.TabIndex = 43
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(24, 38)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 19)
        Me.Label2.Text = "Baud Rate"
        '
        'Btn_Initial
        '
        Me.Btn_Initial.Location = New System.Drawing.Point(230, 63)
        Me.Btn_Initial.Name = "Btn_Initial"
        Me.Btn_Initial.Size = New System.Drawing.Size(106, 23)
        Me.Btn_Initial.TabIndex = 45
        Me.Btn_Initial.Text = "Initial Master"
        '
        'Btn_Shutdown
        '
        Me.Btn_Shutdown.Location = New System.Drawing.Point(230, 63)
        Me.Btn_Shutdown.Name = "Btn_Shutdown"
        Me.Btn_Shutdown.Size = New System.Drawing.Size(106, 23)
        Me.Btn_Shutdown.TabIndex = 46
        Me.Btn_Shutdown.Text = "Shutdown"
        '
        'List_Monitor
        '
        Me.List_Monitor.Location = New System.Drawing.Point(7, 95)
        Me.List_Monitor.Name = "List_Monitor"
        Me.List_Monitor.Size = New System.Drawing.Size(344, 178)
        Me.List_Monitor.TabIndex = 49
        '
        'Btn_Clear
        '
        Me.Btn_Clear.Location = New System.Drawing.Point(245, 281)
        Me.Btn_Clear.Name = "Btn_Clear"
        Me.Btn_Clear.Size = New System.Drawing.Size(106, 23)
        Me.Btn_Clear.TabIndex = 45
        Me.Btn_Clear.Text = "Clear"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(354, 307)
        Me.Controls.Add(Me.List_Monitor)
        Me.Controls.Add(Me.Btn_Clear)
        Me.Controls.Add(Me.Btn_Initial)
        Me.Controls.Add(Me.Btn_Shutdown)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Combo_Node)
        Me.Controls.Add(Me.Combo_Baud)
        Me.Controls.Add(Me.Combo_Slot)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Name = "Form1"
        Me.Text = "SDO/PDO ISR"
        Me.ResumeLayout(False)

    End Sub

End Class
