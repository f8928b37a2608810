Partial Class SoftwareSet
    Inherits System.Windows.Forms.UserControl

#Region "Windows Form Designer generated code "
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents TT_SoftwareSet As System.Windows.Forms.ToolTip

    Private WithEvents dataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents lb_personalUnit As System.Windows.Forms.Label
    Friend WithEvents lb_ParameterUnit As System.Windows.Forms.Label
    Private WithEvents DGV_personal As System.Windows.Forms.DataGridView
    Friend WithEvents PB_Save As System.Windows.Forms.PictureBox
    Friend WithEvents label1 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TT_SoftwareSet = New System.Windows.Forms.ToolTip(Me.components)
        Me.dataGridView1 = New System.Windows.Forms.DataGridView()
        Me.lb_personalUnit = New System.Windows.Forms.Label()
        Me.lb_ParameterUnit = New System.Windows.Forms.Label()
        Me.DGV_personal = New System.Windows.Forms.DataGridView()
        Me.PB_Save = New System.Windows.Forms.PictureBox()
        Me.label1 = New System.Windows.Forms.Label()
        CType(Me.dataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGV_personal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PB_Save, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dataGridView1
        '
        Me.dataGridView1.AllowUserToAddRows = False
        Me.dataGridView1.AllowUserToDeleteRows = False
        Me.dataGridView1.AllowUserToResizeColumns = False
        Me.dataGridView1.AllowUserToResizeRows = False
        Me.dataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGridView1.Location = New System.Drawing.Point(395, 177)
        Me.dataGridView1.Name = "dataGridView1"
        Me.dataGridView1.RowTemplate.Height = 24
        Me.dataGridView1.Size = New System.Drawing.Size(302, 292)
        Me.dataGridView1.TabIndex = 29
        '
        'lb_personalUnit
        '
        Me.lb_personalUnit.AutoSize = True
        Me.lb_personalUnit.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_personalUnit.ForeColor = System.Drawing.Color.White
        Me.lb_personalUnit.Location = New System.Drawing.Point(392, 15)
        Me.lb_personalUnit.Name = "lb_personalUnit"
        Me.lb_personalUnit.Size = New System.Drawing.Size(46, 16)
        Me.lb_personalUnit.TabIndex = 27
        Me.lb_personalUnit.Text = "Label1"
        Me.lb_personalUnit.Visible = False
        '
        'lb_ParameterUnit
        '
        Me.lb_ParameterUnit.AutoSize = True
        Me.lb_ParameterUnit.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_ParameterUnit.ForeColor = System.Drawing.Color.White
        Me.lb_ParameterUnit.Location = New System.Drawing.Point(392, 152)
        Me.lb_ParameterUnit.Name = "lb_ParameterUnit"
        Me.lb_ParameterUnit.Size = New System.Drawing.Size(46, 16)
        Me.lb_ParameterUnit.TabIndex = 27
        Me.lb_ParameterUnit.Text = "Label1"
        Me.lb_ParameterUnit.Visible = False
        '
        'DGV_personal
        '
        Me.DGV_personal.AllowUserToResizeColumns = False
        Me.DGV_personal.AllowUserToResizeRows = False
        Me.DGV_personal.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_personal.Location = New System.Drawing.Point(395, 40)
        Me.DGV_personal.Name = "DGV_personal"
        Me.DGV_personal.RowTemplate.Height = 24
        Me.DGV_personal.Size = New System.Drawing.Size(302, 99)
        Me.DGV_personal.TabIndex = 30
        '
        'PB_Save
        '
        Me.PB_Save.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PB_Save.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PB_Save.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PB_Save.Image = Global.Teldalor.My.Resources.Resources.Button_Save
        Me.PB_Save.Location = New System.Drawing.Point(585, 488)
        Me.PB_Save.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PB_Save.Name = "PB_Save"
        Me.PB_Save.Size = New System.Drawing.Size(106, 59)
        Me.PB_Save.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PB_Save.TabIndex = 13
        Me.PB_Save.TabStop = False
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label1.ForeColor = System.Drawing.Color.White
        Me.label1.Location = New System.Drawing.Point(596, 142)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(46, 16)
        Me.label1.TabIndex = 27
        Me.label1.Text = "Label1"
        '
        'SoftwareSet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.DGV_personal)
        Me.Controls.Add(Me.dataGridView1)
        Me.Controls.Add(Me.lb_ParameterUnit)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.lb_personalUnit)
        Me.Controls.Add(Me.PB_Save)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "SoftwareSet"
        Me.Size = New System.Drawing.Size(718, 555)
        CType(Me.dataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGV_personal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PB_Save, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
