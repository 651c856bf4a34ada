<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HeaderControl
  Inherits System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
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
    Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
    Me.picHeaderLeft = New System.Windows.Forms.PictureBox
    Me.picHeaderRight = New System.Windows.Forms.PictureBox
    Me.TableLayoutPanel1.SuspendLayout()
    CType(Me.picHeaderLeft, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.picHeaderRight, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'TableLayoutPanel1
    '
    Me.TableLayoutPanel1.ColumnCount = 3
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
    Me.TableLayoutPanel1.Controls.Add(Me.picHeaderLeft, 0, 0)
    Me.TableLayoutPanel1.Controls.Add(Me.picHeaderRight, 2, 0)
    Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
    Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
    Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
    Me.TableLayoutPanel1.RowCount = 1
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel1.Size = New System.Drawing.Size(300, 70)
    Me.TableLayoutPanel1.TabIndex = 8
    '
    'picHeaderLeft
    '
    Me.picHeaderLeft.Anchor = System.Windows.Forms.AnchorStyles.Left
    Me.picHeaderLeft.ImeMode = System.Windows.Forms.ImeMode.NoControl
    Me.picHeaderLeft.Location = New System.Drawing.Point(0, 0)
    Me.picHeaderLeft.Margin = New System.Windows.Forms.Padding(0)
    Me.picHeaderLeft.Name = "picHeaderLeft"
    Me.picHeaderLeft.Size = New System.Drawing.Size(50, 70)
    Me.picHeaderLeft.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
    Me.picHeaderLeft.TabIndex = 5
    Me.picHeaderLeft.TabStop = False
    '
    'picHeaderRight
    '
    Me.picHeaderRight.Anchor = System.Windows.Forms.AnchorStyles.Right
    Me.picHeaderRight.ImeMode = System.Windows.Forms.ImeMode.NoControl
    Me.picHeaderRight.Location = New System.Drawing.Point(250, 0)
    Me.picHeaderRight.Margin = New System.Windows.Forms.Padding(0)
    Me.picHeaderRight.Name = "picHeaderRight"
    Me.picHeaderRight.Size = New System.Drawing.Size(50, 70)
    Me.picHeaderRight.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
    Me.picHeaderRight.TabIndex = 6
    Me.picHeaderRight.TabStop = False
    '
    'HeaderControl
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.TableLayoutPanel1)
    Me.MinimumSize = New System.Drawing.Size(20, 20)
    Me.Name = "HeaderControl"
    Me.Size = New System.Drawing.Size(300, 70)
    Me.TableLayoutPanel1.ResumeLayout(False)
    Me.TableLayoutPanel1.PerformLayout()
    CType(Me.picHeaderLeft, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.picHeaderRight, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents picHeaderLeft As System.Windows.Forms.PictureBox
  Friend WithEvents picHeaderRight As System.Windows.Forms.PictureBox

End Class
