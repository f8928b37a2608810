Partial Class UC_Step12
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.panel1 = New System.Windows.Forms.Panel()
        Me.PB_Next = New System.Windows.Forms.PictureBox()
        Me.label_err = New System.Windows.Forms.Label()
        Me.panel2 = New System.Windows.Forms.Panel()
        Me.Lab_Step2 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Lab_Step1 = New System.Windows.Forms.Label()
        Me.Label_Step2 = New System.Windows.Forms.Label()
        Me.Label_Step1 = New System.Windows.Forms.Label()
        Me.toolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.panel1.SuspendLayout()
        CType(Me.PB_Next, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panel1
        '
        Me.panel1.BackColor = System.Drawing.Color.Transparent
        Me.panel1.Controls.Add(Me.PB_Next)
        Me.panel1.Controls.Add(Me.label_err)
        Me.panel1.Controls.Add(Me.panel2)
        Me.panel1.Controls.Add(Me.Lab_Step2)
        Me.panel1.Controls.Add(Me.PictureBox1)
        Me.panel1.Controls.Add(Me.Lab_Step1)
        Me.panel1.Controls.Add(Me.Label_Step2)
        Me.panel1.Controls.Add(Me.Label_Step1)
        Me.panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel1.Location = New System.Drawing.Point(0, 0)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(704, 518)
        Me.panel1.TabIndex = 0
        '
        'PB_Next
        '
        Me.PB_Next.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PB_Next.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PB_Next.Image = Global.Teldalor.My.Resources.Resources.Button_Next
        Me.PB_Next.Location = New System.Drawing.Point(600, 455)
        Me.PB_Next.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.PB_Next.Name = "PB_Next"
        Me.PB_Next.Size = New System.Drawing.Size(106, 59)
        Me.PB_Next.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PB_Next.TabIndex = 13
        Me.PB_Next.TabStop = False
        AddHandler Me.PB_Next.MouseLeave, AddressOf Me.PB_Next_MouseLeave
        AddHandler Me.PB_Next.Click, AddressOf Me.PB_Next_Click
        AddHandler Me.PB_Next.MouseDown, AddressOf Me.PB_Next_MouseDown
        AddHandler Me.PB_Next.MouseUp, AddressOf Me.PB_Next_MouseUp
        AddHandler Me.PB_Next.MouseEnter, AddressOf Me.PB_Next_MouseEnter
        '
        'label_err
        '
        Me.label_err.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_err.ForeColor = System.Drawing.Color.Red
        Me.label_err.Location = New System.Drawing.Point(345, 354)
        Me.label_err.Name = "label_err"
        Me.label_err.Size = New System.Drawing.Size(316, 101)
        Me.label_err.TabIndex = 12
        Me.label_err.Text = "label8"
        Me.label_err.Visible = False
        '
        'panel2
        '
        Me.panel2.BackColor = System.Drawing.Color.Chartreuse
        Me.panel2.Location = New System.Drawing.Point(331, 139)
        Me.panel2.Name = "panel2"
        Me.panel2.Size = New System.Drawing.Size(364, 207)
        Me.panel2.TabIndex = 8
        Me.panel2.Visible = False
        '
        'Lab_Step2
        '
        Me.Lab_Step2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lab_Step2.ForeColor = System.Drawing.Color.Navy
        Me.Lab_Step2.Location = New System.Drawing.Point(345, 68)
        Me.Lab_Step2.Name = "Lab_Step2"
        Me.Lab_Step2.Size = New System.Drawing.Size(316, 68)
        Me.Lab_Step2.TabIndex = 7
        Me.Lab_Step2.Text = "Label5"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Location = New System.Drawing.Point(316, 15)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(5, 490)
        Me.PictureBox1.TabIndex = 6
        Me.PictureBox1.TabStop = False
        '
        'Lab_Step1
        '
        Me.Lab_Step1.BackColor = System.Drawing.Color.Transparent
        Me.Lab_Step1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lab_Step1.ForeColor = System.Drawing.Color.Navy
        Me.Lab_Step1.Location = New System.Drawing.Point(18, 68)
        Me.Lab_Step1.Name = "Lab_Step1"
        Me.Lab_Step1.Size = New System.Drawing.Size(292, 262)
        Me.Lab_Step1.TabIndex = 5
        Me.Lab_Step1.Text = "text4"
        '
        'Label_Step2
        '
        Me.Label_Step2.AutoSize = True
        Me.Label_Step2.BackColor = System.Drawing.Color.Transparent
        Me.Label_Step2.Font = New System.Drawing.Font("Arial", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Step2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label_Step2.Location = New System.Drawing.Point(337, 15)
        Me.Label_Step2.Name = "Label_Step2"
        Me.Label_Step2.Size = New System.Drawing.Size(113, 37)
        Me.Label_Step2.TabIndex = 1
        Me.Label_Step2.Text = "Step 2"
        '
        'Label_Step1
        '
        Me.Label_Step1.AutoSize = True
        Me.Label_Step1.BackColor = System.Drawing.Color.Transparent
        Me.Label_Step1.Font = New System.Drawing.Font("Arial", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Step1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label_Step1.Location = New System.Drawing.Point(14, 15)
        Me.Label_Step1.Name = "Label_Step1"
        Me.Label_Step1.Size = New System.Drawing.Size(113, 37)
        Me.Label_Step1.TabIndex = 1
        Me.Label_Step1.Text = "Step 1"
        '
        'UC_Step12
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.panel1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.Name = "UC_Step12"
        Me.Size = New System.Drawing.Size(704, 518)
        AddHandler Me.Load, AddressOf Me.UC_Step12_Load
        Me.panel1.ResumeLayout(False)
        Me.panel1.PerformLayout()
        CType(Me.PB_Next, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private panel1 As System.Windows.Forms.Panel
    Friend Label_Step1 As System.Windows.Forms.Label
    Friend Lab_Step1 As System.Windows.Forms.Label
    Friend PictureBox1 As System.Windows.Forms.PictureBox
    Friend Label_Step2 As System.Windows.Forms.Label
    Friend Lab_Step2 As System.Windows.Forms.Label
    Private panel2 As System.Windows.Forms.Panel
    Friend label_err As System.Windows.Forms.Label
    Friend PB_Next As System.Windows.Forms.PictureBox
    Friend toolTip1 As System.Windows.Forms.ToolTip

End Class
