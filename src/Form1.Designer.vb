<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.Tx1Number = New System.Windows.Forms.TextBox()
        Me.Tx1 = New System.Windows.Forms.TextBox()
        Me.Rx1 = New System.Windows.Forms.TextBox()
        Me.DetectedLabel = New System.Windows.Forms.Label()
        Me.BlinkTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer11 = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TimerCTI = New System.Windows.Forms.Timer(Me.components)
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'SerialPort1
        '
        Me.SerialPort1.DataBits = 7
        Me.SerialPort1.PortName = "COM9"
        '
        'Tx1Number
        '
        Me.Tx1Number.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Tx1Number.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.Tx1Number.Location = New System.Drawing.Point(10, 28)
        Me.Tx1Number.Name = "Tx1Number"
        Me.Tx1Number.Size = New System.Drawing.Size(192, 26)
        Me.Tx1Number.TabIndex = 1
        '
        'Tx1
        '
        Me.Tx1.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Tx1.Location = New System.Drawing.Point(10, 56)
        Me.Tx1.Multiline = True
        Me.Tx1.Name = "Tx1"
        Me.Tx1.ReadOnly = True
        Me.Tx1.Size = New System.Drawing.Size(192, 42)
        Me.Tx1.TabIndex = 1
        Me.Tx1.TabStop = False
        '
        'Rx1
        '
        Me.Rx1.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Rx1.Location = New System.Drawing.Point(10, 116)
        Me.Rx1.Multiline = True
        Me.Rx1.Name = "Rx1"
        Me.Rx1.ReadOnly = True
        Me.Rx1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Rx1.Size = New System.Drawing.Size(192, 125)
        Me.Rx1.TabIndex = 3
        '
        'DetectedLabel
        '
        Me.DetectedLabel.BackColor = System.Drawing.Color.Yellow
        Me.DetectedLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DetectedLabel.Location = New System.Drawing.Point(68, 5)
        Me.DetectedLabel.Name = "DetectedLabel"
        Me.DetectedLabel.Padding = New System.Windows.Forms.Padding(1)
        Me.DetectedLabel.Size = New System.Drawing.Size(64, 20)
        Me.DetectedLabel.TabIndex = 4
        Me.DetectedLabel.Text = "着信"
        Me.DetectedLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.DetectedLabel.Visible = False
        '
        'BlinkTimer
        '
        Me.BlinkTimer.Interval = 500
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(9, 243)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(39, 21)
        Me.Button3.TabIndex = 6
        Me.Button3.Text = "test"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 2000
        '
        'Timer2
        '
        Me.Timer2.Interval = 1000
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(10, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 12)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "電話番号"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 101)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 12)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "着信履歴"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label3.Location = New System.Drawing.Point(57, 247)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(96, 12)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "ポート番号　COM9"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TimerCTI
        '
        Me.TimerCTI.Interval = 5000
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(160, 243)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(42, 21)
        Me.Button4.TabIndex = 10
        Me.Button4.Text = "Open"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(163, 4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(39, 21)
        Me.Button1.TabIndex = 11
        Me.Button1.Text = "設定"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(212, 266)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Rx1)
        Me.Controls.Add(Me.Tx1Number)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.DetectedLabel)
        Me.Controls.Add(Me.Tx1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.ShowIcon = False
        Me.Text = "FM-CTIv3"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Tx1Number As System.Windows.Forms.TextBox
    Friend WithEvents Tx1 As System.Windows.Forms.TextBox
    Public WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents Rx1 As System.Windows.Forms.TextBox
    Friend WithEvents DetectedLabel As System.Windows.Forms.Label
    Public WithEvents BlinkTimer As System.Windows.Forms.Timer
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Timer11 As System.Windows.Forms.Timer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents TimerCTI As System.Windows.Forms.Timer
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button

End Class
