<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formColorSelect
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tbrRed = New System.Windows.Forms.TrackBar()
        Me.pic = New System.Windows.Forms.PictureBox()
        Me.tbrGreen = New System.Windows.Forms.TrackBar()
        Me.tbrBlue = New System.Windows.Forms.TrackBar()
        Me.lblRed = New System.Windows.Forms.Label()
        Me.lblGreen = New System.Windows.Forms.Label()
        Me.lblBlue = New System.Windows.Forms.Label()
        Me.btnAccept = New System.Windows.Forms.Button()
        Me.txtGreen = New System.Windows.Forms.TextBox()
        Me.txtRed = New System.Windows.Forms.TextBox()
        Me.txtBlue = New System.Windows.Forms.TextBox()
        CType(Me.tbrRed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbrGreen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbrBlue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tbrRed
        '
        Me.tbrRed.Location = New System.Drawing.Point(36, 146)
        Me.tbrRed.Maximum = 31
        Me.tbrRed.Name = "tbrRed"
        Me.tbrRed.Size = New System.Drawing.Size(110, 45)
        Me.tbrRed.TabIndex = 0
        '
        'pic
        '
        Me.pic.Location = New System.Drawing.Point(190, 27)
        Me.pic.Name = "pic"
        Me.pic.Size = New System.Drawing.Size(92, 76)
        Me.pic.TabIndex = 1
        Me.pic.TabStop = False
        '
        'tbrGreen
        '
        Me.tbrGreen.Location = New System.Drawing.Point(181, 146)
        Me.tbrGreen.Maximum = 31
        Me.tbrGreen.Name = "tbrGreen"
        Me.tbrGreen.Size = New System.Drawing.Size(110, 45)
        Me.tbrGreen.TabIndex = 2
        '
        'tbrBlue
        '
        Me.tbrBlue.Location = New System.Drawing.Point(334, 146)
        Me.tbrBlue.Maximum = 31
        Me.tbrBlue.Name = "tbrBlue"
        Me.tbrBlue.Size = New System.Drawing.Size(110, 45)
        Me.tbrBlue.TabIndex = 3
        '
        'lblRed
        '
        Me.lblRed.AutoSize = True
        Me.lblRed.Location = New System.Drawing.Point(80, 130)
        Me.lblRed.Name = "lblRed"
        Me.lblRed.Size = New System.Drawing.Size(27, 13)
        Me.lblRed.TabIndex = 4
        Me.lblRed.Text = "Red"
        '
        'lblGreen
        '
        Me.lblGreen.AutoSize = True
        Me.lblGreen.Location = New System.Drawing.Point(220, 130)
        Me.lblGreen.Name = "lblGreen"
        Me.lblGreen.Size = New System.Drawing.Size(36, 13)
        Me.lblGreen.TabIndex = 5
        Me.lblGreen.Text = "Green"
        '
        'lblBlue
        '
        Me.lblBlue.AutoSize = True
        Me.lblBlue.Location = New System.Drawing.Point(375, 130)
        Me.lblBlue.Name = "lblBlue"
        Me.lblBlue.Size = New System.Drawing.Size(28, 13)
        Me.lblBlue.TabIndex = 6
        Me.lblBlue.Text = "Blue"
        '
        'btnAccept
        '
        Me.btnAccept.BackColor = System.Drawing.Color.Silver
        Me.btnAccept.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAccept.Location = New System.Drawing.Point(190, 216)
        Me.btnAccept.Name = "btnAccept"
        Me.btnAccept.Size = New System.Drawing.Size(92, 66)
        Me.btnAccept.TabIndex = 7
        Me.btnAccept.Text = "Accept"
        Me.btnAccept.UseVisualStyleBackColor = False
        '
        'txtGreen
        '
        Me.txtGreen.Location = New System.Drawing.Point(218, 180)
        Me.txtGreen.MaxLength = 2
        Me.txtGreen.Name = "txtGreen"
        Me.txtGreen.Size = New System.Drawing.Size(40, 20)
        Me.txtGreen.TabIndex = 8
        '
        'txtRed
        '
        Me.txtRed.Location = New System.Drawing.Point(74, 180)
        Me.txtRed.MaxLength = 2
        Me.txtRed.Name = "txtRed"
        Me.txtRed.Size = New System.Drawing.Size(40, 20)
        Me.txtRed.TabIndex = 9
        '
        'txtBlue
        '
        Me.txtBlue.Location = New System.Drawing.Point(370, 180)
        Me.txtBlue.MaxLength = 2
        Me.txtBlue.Name = "txtBlue"
        Me.txtBlue.Size = New System.Drawing.Size(40, 20)
        Me.txtBlue.TabIndex = 10
        Me.txtBlue.WordWrap = False
        '
        'formColorSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(488, 303)
        Me.Controls.Add(Me.txtBlue)
        Me.Controls.Add(Me.txtRed)
        Me.Controls.Add(Me.txtGreen)
        Me.Controls.Add(Me.btnAccept)
        Me.Controls.Add(Me.lblBlue)
        Me.Controls.Add(Me.lblGreen)
        Me.Controls.Add(Me.lblRed)
        Me.Controls.Add(Me.tbrBlue)
        Me.Controls.Add(Me.tbrGreen)
        Me.Controls.Add(Me.pic)
        Me.Controls.Add(Me.tbrRed)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "formColorSelect"
        Me.Text = "Select A Color"
        CType(Me.tbrRed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbrGreen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbrBlue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbrRed As System.Windows.Forms.TrackBar
    Friend WithEvents pic As System.Windows.Forms.PictureBox
    Friend WithEvents tbrGreen As System.Windows.Forms.TrackBar
    Friend WithEvents tbrBlue As System.Windows.Forms.TrackBar
    Friend WithEvents lblRed As System.Windows.Forms.Label
    Friend WithEvents lblGreen As System.Windows.Forms.Label
    Friend WithEvents lblBlue As System.Windows.Forms.Label
    Friend WithEvents btnAccept As System.Windows.Forms.Button
    Friend WithEvents txtGreen As System.Windows.Forms.TextBox
    Friend WithEvents txtRed As System.Windows.Forms.TextBox
    Friend WithEvents txtBlue As System.Windows.Forms.TextBox
End Class
