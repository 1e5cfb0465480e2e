Namespace Spooky
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.btnYes = New System.Windows.Forms.Button()
        Me.btnHellYes = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tmrRattle = New System.Windows.Forms.Timer(Me.components)
        Me.picHellYes = New System.Windows.Forms.PictureBox()
        Me.picSkull = New System.Windows.Forms.PictureBox()
        Me.picX = New System.Windows.Forms.PictureBox()
        Me.picTopBar = New System.Windows.Forms.PictureBox()
        CType(Me.picHellYes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSkull, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTopBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        'lblTitle
        Me.lblTitle.AutoSize = True
        Me.lblTitle.BackColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Font = New System.Drawing.Font("Berlin Sans FB", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblTitle.Location = New System.Drawing.Point(1, 2)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(122, 17)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "It's Nearly October"
        'btnYes
        Me.btnYes.Font = New System.Drawing.Font("Berlin Sans FB", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnYes.Location = New System.Drawing.Point(29, 98)
        Me.btnYes.Name = "btnYes"
        Me.btnYes.Size = New System.Drawing.Size(64, 23)
        Me.btnYes.TabIndex = 4
        Me.btnYes.Text = "Yes"
        Me.btnYes.UseVisualStyleBackColor = True
        'btnHellYes
        Me.btnHellYes.Font = New System.Drawing.Font("Berlin Sans FB", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHellYes.Location = New System.Drawing.Point(141, 98)
        Me.btnHellYes.Name = "btnHellYes"
        Me.btnHellYes.Size = New System.Drawing.Size(75, 23)
        Me.btnHellYes.TabIndex = 5
        Me.btnHellYes.Text = "Hell Yes"
        Me.btnHellYes.UseVisualStyleBackColor = True
        'Label1
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Berlin Sans FB", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(69, 51)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(130, 17)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Time to get spooky!"
        'tmrRattle
        Me.tmrRattle.Interval = 2000
        'picHellYes
        Me.picHellYes.Image = Global.My.Resources.Resource1.HellYes
        Me.picHellYes.Location = New System.Drawing.Point(0, 0)
        Me.picHellYes.Name = "picHellYes"
        Me.picHellYes.Size = New System.Drawing.Size(1280, 720)
        Me.picHellYes.TabIndex = 7
        Me.picHellYes.TabStop = False
        Me.picHellYes.Visible = False
        'picSkull
        Me.picSkull.Image = Global.My.Resources.Resource1.spoopy
        Me.picSkull.Location = New System.Drawing.Point(10, 38)
        Me.picSkull.Name = "picSkull"
        Me.picSkull.Size = New System.Drawing.Size(55, 50)
        Me.picSkull.TabIndex = 3
        Me.picSkull.TabStop = False
        'picX
        Me.picX.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picX.Image = Global.My.Resources.Resource1.X1
        Me.picX.Location = New System.Drawing.Point(224, 4)
        Me.picX.Name = "picX"
        Me.picX.Size = New System.Drawing.Size(15, 13)
        Me.picX.TabIndex = 2
        Me.picX.TabStop = False
        'picTopBar
        Me.picTopBar.BackColor = System.Drawing.SystemColors.ControlText
        Me.picTopBar.Location = New System.Drawing.Point(-9, -5)
        Me.picTopBar.Name = "picTopBar"
        Me.picTopBar.Size = New System.Drawing.Size(300, 29)
        Me.picTopBar.TabIndex = 0
        Me.picTopBar.TabStop = False
        'frmMain
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(245, 134)
        Me.Controls.Add(Me.picHellYes)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnHellYes)
        Me.Controls.Add(Me.btnYes)
        Me.Controls.Add(Me.picSkull)
        Me.Controls.Add(Me.picX)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.picTopBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        CType(Me.picHellYes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSkull, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTopBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents picTopBar As PictureBox
    Friend WithEvents lblTitle As Label
    Friend WithEvents picX As PictureBox
    Friend WithEvents picSkull As PictureBox
    Friend WithEvents btnYes As Button
    Friend WithEvents btnHellYes As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents picHellYes As PictureBox
    Friend WithEvents tmrRattle As Timer
End Class
End Namespace
