<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSudoku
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
        Me.btnRead = New System.Windows.Forms.Button()
        Me.pbBoard = New System.Windows.Forms.PictureBox()
        Me.btnSolve = New System.Windows.Forms.Button()
        Me.btnFill = New System.Windows.Forms.Button()
        Me.btnAuto = New System.Windows.Forms.Button()
        Me.nudSpeed = New System.Windows.Forms.NumericUpDown()
        Me.lblSpeed = New System.Windows.Forms.Label()
        Me.cmbGame = New System.Windows.Forms.ComboBox()
        CType(Me.pbBoard, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudSpeed, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnRead
        '
        Me.btnRead.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRead.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRead.Location = New System.Drawing.Point(12, 469)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(75, 67)
        Me.btnRead.TabIndex = 0
        Me.btnRead.Text = "Read"
        Me.btnRead.UseVisualStyleBackColor = True
        '
        'pbBoard
        '
        Me.pbBoard.Location = New System.Drawing.Point(13, 12)
        Me.pbBoard.Name = "pbBoard"
        Me.pbBoard.Size = New System.Drawing.Size(451, 451)
        Me.pbBoard.TabIndex = 1
        Me.pbBoard.TabStop = False
        '
        'btnSolve
        '
        Me.btnSolve.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSolve.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSolve.Location = New System.Drawing.Point(93, 469)
        Me.btnSolve.Name = "btnSolve"
        Me.btnSolve.Size = New System.Drawing.Size(75, 67)
        Me.btnSolve.TabIndex = 7
        Me.btnSolve.Text = "Solve"
        Me.btnSolve.UseVisualStyleBackColor = True
        '
        'btnFill
        '
        Me.btnFill.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnFill.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFill.Location = New System.Drawing.Point(174, 469)
        Me.btnFill.Name = "btnFill"
        Me.btnFill.Size = New System.Drawing.Size(75, 67)
        Me.btnFill.TabIndex = 8
        Me.btnFill.Text = "Fill"
        Me.btnFill.UseVisualStyleBackColor = True
        '
        'btnAuto
        '
        Me.btnAuto.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAuto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAuto.Location = New System.Drawing.Point(255, 469)
        Me.btnAuto.Name = "btnAuto"
        Me.btnAuto.Size = New System.Drawing.Size(75, 67)
        Me.btnAuto.TabIndex = 9
        Me.btnAuto.Text = "Auto"
        Me.btnAuto.UseVisualStyleBackColor = True
        '
        'nudSpeed
        '
        Me.nudSpeed.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudSpeed.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudSpeed.Increment = New Decimal(New Integer() {25, 0, 0, 0})
        Me.nudSpeed.Location = New System.Drawing.Point(414, 469)
        Me.nudSpeed.Maximum = New Decimal(New Integer() {250, 0, 0, 0})
        Me.nudSpeed.Minimum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.nudSpeed.Name = "nudSpeed"
        Me.nudSpeed.Size = New System.Drawing.Size(50, 26)
        Me.nudSpeed.TabIndex = 11
        Me.nudSpeed.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'lblSpeed
        '
        Me.lblSpeed.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSpeed.AutoSize = True
        Me.lblSpeed.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSpeed.Location = New System.Drawing.Point(352, 471)
        Me.lblSpeed.Name = "lblSpeed"
        Me.lblSpeed.Size = New System.Drawing.Size(56, 20)
        Me.lblSpeed.TabIndex = 12
        Me.lblSpeed.Text = "Speed"
        '
        'cmbGame
        '
        Me.cmbGame.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbGame.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGame.FormattingEnabled = True
        Me.cmbGame.Items.AddRange(New Object() {"Sudoku", "# Puzzle"})
        Me.cmbGame.Location = New System.Drawing.Point(403, 515)
        Me.cmbGame.Name = "cmbGame"
        Me.cmbGame.Size = New System.Drawing.Size(62, 21)
        Me.cmbGame.TabIndex = 14
        '
        'frmSudoku
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(477, 541)
        Me.Controls.Add(Me.cmbGame)
        Me.Controls.Add(Me.lblSpeed)
        Me.Controls.Add(Me.nudSpeed)
        Me.Controls.Add(Me.btnAuto)
        Me.Controls.Add(Me.btnFill)
        Me.Controls.Add(Me.btnSolve)
        Me.Controls.Add(Me.pbBoard)
        Me.Controls.Add(Me.btnRead)
        Me.Name = "frmSudoku"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "MS Sudoku Solver Win10"
        Me.TopMost = True
        CType(Me.pbBoard, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudSpeed, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnRead As System.Windows.Forms.Button
    Friend WithEvents pbBoard As System.Windows.Forms.PictureBox
    Friend WithEvents btnSolve As System.Windows.Forms.Button
    Friend WithEvents btnFill As System.Windows.Forms.Button
    Friend WithEvents btnAuto As System.Windows.Forms.Button
    Friend WithEvents nudSpeed As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblSpeed As System.Windows.Forms.Label
    Friend WithEvents cmbGame As System.Windows.Forms.ComboBox

End Class
