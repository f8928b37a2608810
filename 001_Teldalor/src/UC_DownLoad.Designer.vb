<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UC_DownLoad
    Inherits System.Windows.Forms.UserControl

    'UserControl 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.panel1 = New System.Windows.Forms.Panel()
        Me.PB_Next = New System.Windows.Forms.PictureBox()
        Me.PB_Back = New System.Windows.Forms.PictureBox()
        Me.toolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.panel1.SuspendLayout()
        CType(Me.PB_Next, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PB_Back, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panel1
        '
        Me.panel1.Controls.Add(Me.PB_Next)
        Me.panel1.Controls.Add(Me.PB_Back)
        Me.panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel1.Location = New System.Drawing.Point(0, 0)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(718, 555)
        Me.panel1.TabIndex = 0
        '
        'PB_Next
        '
        Me.PB_Next.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PB_Next.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PB_Next.Image = Global.Teldalor.My.Resources.Resources.Button_Next
        Me.PB_Next.Location = New System.Drawing.Point(599, 480)
        Me.PB_Next.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.PB_Next.Name = "PB_Next"
        Me.PB_Next.Size = New System.Drawing.Size(106, 59)
        Me.PB_Next.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PB_Next.TabIndex = 14
        Me.PB_Next.TabStop = False
        '
        'PB_Back
        '
        Me.PB_Back.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PB_Back.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PB_Back.Image = Global.Teldalor.My.Resources.Resources.Button_Back
        Me.PB_Back.Location = New System.Drawing.Point(487, 480)
        Me.PB_Back.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PB_Back.Name = "PB_Back"
        Me.PB_Back.Size = New System.Drawing.Size(106, 59)
        Me.PB_Back.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PB_Back.TabIndex = 15
        Me.PB_Back.TabStop = False
        Me.PB_Back.Visible = False
        '
        'UC_DownLoad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.panel1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "UC_DownLoad"
        Me.Size = New System.Drawing.Size(718, 555)
        Me.panel1.ResumeLayout(False)
        CType(Me.PB_Next, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PB_Back, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private panel1 As System.Windows.Forms.Panel
    Friend WithEvents PB_Next As System.Windows.Forms.PictureBox
    Friend WithEvents PB_Back As System.Windows.Forms.PictureBox
    Private toolTip1 As System.Windows.Forms.ToolTip

End Class
