<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Settings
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.ScaleBox = New System.Windows.Forms.TextBox()
        Me.LayerNameLabel = New System.Windows.Forms.Label()
        Me.LayerNameBox = New System.Windows.Forms.TextBox()
        Me.BlockNameLabel = New System.Windows.Forms.Label()
        Me.BlockNameBox = New System.Windows.Forms.TextBox()
        Me.TableTitleLabel = New System.Windows.Forms.Label()
        Me.TableTitleBox = New System.Windows.Forms.TextBox()
        Me.IdHeaderLabel = New System.Windows.Forms.Label()
        Me.IdHeaderBox = New System.Windows.Forms.TextBox()
        Me.XHeaderLabel = New System.Windows.Forms.Label()
        Me.XHeaderBox = New System.Windows.Forms.TextBox()
        Me.YHeaderLabel = New System.Windows.Forms.Label()
        Me.YHeaderBox = New System.Windows.Forms.TextBox()
        Me.ZHeaderLabel = New System.Windows.Forms.Label()
        Me.ZHeaderBox = New System.Windows.Forms.TextBox()
        Me.TableStyleNameLabel = New System.Windows.Forms.Label()
        Me.TableStyleNameBox = New System.Windows.Forms.TextBox()
        Me.TableFileColumnsOrderLabel = New System.Windows.Forms.Label()
        Me.TableFileColumnsOrderBox = New System.Windows.Forms.TextBox()
        Me.TableColumnsWidthLabel = New System.Windows.Forms.Label()
        Me.TableColumnsWidthBox = New System.Windows.Forms.TextBox()
        Me.TableTextHeightLabel = New System.Windows.Forms.Label()
        Me.TableTextHeightBox = New System.Windows.Forms.TextBox()
        Me.DelimiterLabel = New System.Windows.Forms.Label()
        Me.DelimiterBox = New System.Windows.Forms.TextBox()
        Me.GSI16SwapXYLabel = New System.Windows.Forms.Label()
        Me.GSI16SwapXYBox = New System.Windows.Forms.CheckBox()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 190.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 190.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.ScaleLabel, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ScaleBox, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.LayerNameLabel, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.LayerNameBox, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.BlockNameLabel, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.BlockNameBox, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TableTitleLabel, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.TableTitleBox, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.IdHeaderLabel, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.IdHeaderBox, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.XHeaderLabel, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.XHeaderBox, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.YHeaderLabel, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.YHeaderBox, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.ZHeaderLabel, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.ZHeaderBox, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.TableStyleNameLabel, 0, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.TableStyleNameBox, 1, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.TableFileColumnsOrderLabel, 0, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.TableFileColumnsOrderBox, 1, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.TableColumnsWidthLabel, 0, 10)
        Me.TableLayoutPanel1.Controls.Add(Me.TableColumnsWidthBox, 1, 10)
        Me.TableLayoutPanel1.Controls.Add(Me.TableTextHeightLabel, 0, 11)
        Me.TableLayoutPanel1.Controls.Add(Me.TableTextHeightBox, 1, 11)
        Me.TableLayoutPanel1.Controls.Add(Me.DelimiterLabel, 0, 12)
        Me.TableLayoutPanel1.Controls.Add(Me.DelimiterBox, 1, 12)
        Me.TableLayoutPanel1.Controls.Add(Me.GSI16SwapXYLabel, 0, 13)
        Me.TableLayoutPanel1.Controls.Add(Me.GSI16SwapXYBox, 1, 13)
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 14)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 14)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(8, 8)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 15
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'ScaleLabel
        '
        Me.ScaleLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.TabIndex = 1
        Me.ScaleLabel.Text = "Scale"
        '
        'ScaleBox
        '
        Me.ScaleBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScaleBox.Name = "ScaleBox"
        Me.ScaleBox.TabIndex = 2
        '
        'LayerNameLabel
        '
        Me.LayerNameLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LayerNameLabel.AutoSize = True
        Me.LayerNameLabel.Name = "LayerNameLabel"
        Me.LayerNameLabel.TabIndex = 3
        Me.LayerNameLabel.Text = "Layer name"
        '
        'LayerNameBox
        '
        Me.LayerNameBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayerNameBox.Name = "LayerNameBox"
        Me.LayerNameBox.TabIndex = 4
        '
        'BlockNameLabel
        '
        Me.BlockNameLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.BlockNameLabel.AutoSize = True
        Me.BlockNameLabel.Name = "BlockNameLabel"
        Me.BlockNameLabel.TabIndex = 5
        Me.BlockNameLabel.Text = "Block name"
        '
        'BlockNameBox
        '
        Me.BlockNameBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BlockNameBox.Name = "BlockNameBox"
        Me.BlockNameBox.TabIndex = 6
        '
        'TableTitleLabel
        '
        Me.TableTitleLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TableTitleLabel.AutoSize = True
        Me.TableTitleLabel.Name = "TableTitleLabel"
        Me.TableTitleLabel.TabIndex = 7
        Me.TableTitleLabel.Text = "Table title"
        '
        'TableTitleBox
        '
        Me.TableTitleBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableTitleBox.Name = "TableTitleBox"
        Me.TableTitleBox.TabIndex = 8
        '
        'IdHeaderLabel
        '
        Me.IdHeaderLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.IdHeaderLabel.AutoSize = True
        Me.IdHeaderLabel.Name = "IdHeaderLabel"
        Me.IdHeaderLabel.TabIndex = 9
        Me.IdHeaderLabel.Text = "ID header"
        '
        'IdHeaderBox
        '
        Me.IdHeaderBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IdHeaderBox.Name = "IdHeaderBox"
        Me.IdHeaderBox.TabIndex = 10
        '
        'XHeaderLabel
        '
        Me.XHeaderLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.XHeaderLabel.AutoSize = True
        Me.XHeaderLabel.Name = "XHeaderLabel"
        Me.XHeaderLabel.TabIndex = 11
        Me.XHeaderLabel.Text = "X header"
        '
        'XHeaderBox
        '
        Me.XHeaderBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XHeaderBox.Name = "XHeaderBox"
        Me.XHeaderBox.TabIndex = 12
        '
        'YHeaderLabel
        '
        Me.YHeaderLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.YHeaderLabel.AutoSize = True
        Me.YHeaderLabel.Name = "YHeaderLabel"
        Me.YHeaderLabel.TabIndex = 13
        Me.YHeaderLabel.Text = "Y header"
        '
        'YHeaderBox
        '
        Me.YHeaderBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.YHeaderBox.Name = "YHeaderBox"
        Me.YHeaderBox.TabIndex = 14
        '
        'ZHeaderLabel
        '
        Me.ZHeaderLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ZHeaderLabel.AutoSize = True
        Me.ZHeaderLabel.Name = "ZHeaderLabel"
        Me.ZHeaderLabel.TabIndex = 15
        Me.ZHeaderLabel.Text = "Z header"
        '
        'ZHeaderBox
        '
        Me.ZHeaderBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ZHeaderBox.Name = "ZHeaderBox"
        Me.ZHeaderBox.TabIndex = 16
        '
        'TableStyleNameLabel
        '
        Me.TableStyleNameLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TableStyleNameLabel.AutoSize = True
        Me.TableStyleNameLabel.Name = "TableStyleNameLabel"
        Me.TableStyleNameLabel.TabIndex = 17
        Me.TableStyleNameLabel.Text = "Table style name"
        '
        'TableStyleNameBox
        '
        Me.TableStyleNameBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableStyleNameBox.Name = "TableStyleNameBox"
        Me.TableStyleNameBox.TabIndex = 18
        '
        'TableFileColumnsOrderLabel
        '
        Me.TableFileColumnsOrderLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TableFileColumnsOrderLabel.AutoSize = True
        Me.TableFileColumnsOrderLabel.Name = "TableFileColumnsOrderLabel"
        Me.TableFileColumnsOrderLabel.TabIndex = 19
        Me.TableFileColumnsOrderLabel.Text = "Columns order (table and file)"
        '
        'TableFileColumnsOrderBox
        '
        Me.TableFileColumnsOrderBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableFileColumnsOrderBox.Name = "TableFileColumnsOrderBox"
        Me.TableFileColumnsOrderBox.TabIndex = 20
        '
        'TableColumnsWidthLabel
        '
        Me.TableColumnsWidthLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TableColumnsWidthLabel.AutoSize = True
        Me.TableColumnsWidthLabel.Name = "TableColumnsWidthLabel"
        Me.TableColumnsWidthLabel.TabIndex = 21
        Me.TableColumnsWidthLabel.Text = "Columns width"
        '
        'TableColumnsWidthBox
        '
        Me.TableColumnsWidthBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableColumnsWidthBox.Name = "TableColumnsWidthBox"
        Me.TableColumnsWidthBox.TabIndex = 22
        '
        'TableTextHeightLabel
        '
        Me.TableTextHeightLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TableTextHeightLabel.AutoSize = True
        Me.TableTextHeightLabel.Name = "TableTextHeightLabel"
        Me.TableTextHeightLabel.TabIndex = 23
        Me.TableTextHeightLabel.Text = "Table text height"
        '
        'TableTextHeightBox
        '
        Me.TableTextHeightBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableTextHeightBox.Name = "TableTextHeightBox"
        Me.TableTextHeightBox.TabIndex = 24
        '
        'DelimiterLabel
        '
        Me.DelimiterLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.DelimiterLabel.AutoSize = True
        Me.DelimiterLabel.Name = "DelimiterLabel"
        Me.DelimiterLabel.TabIndex = 25
        Me.DelimiterLabel.Text = "Text file delimiter"
        '
        'DelimiterBox
        '
        Me.DelimiterBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DelimiterBox.Name = "DelimiterBox"
        Me.DelimiterBox.TabIndex = 26
        '
        'GSI16SwapXYLabel
        '
        Me.GSI16SwapXYLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.GSI16SwapXYLabel.AutoSize = True
        Me.GSI16SwapXYLabel.Name = "GSI16SwapXYLabel"
        Me.GSI16SwapXYLabel.TabIndex = 27
        Me.GSI16SwapXYLabel.Text = "Swap X and Y in GSI16"
        '
        'GSI16SwapXYBox
        '
        Me.GSI16SwapXYBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GSI16SwapXYBox.Name = "GSI16SwapXYBox"
        Me.GSI16SwapXYBox.TabIndex = 28
        '
        'OK_Button
        '
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.TabIndex = 29
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.TabIndex = 30
        Me.Cancel_Button.Text = "Cancel"
        '
        'Settings
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Settings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CoordinateExtractor2 settings"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents ScaleLabel As Label
    Friend WithEvents ScaleBox As TextBox
    Friend WithEvents LayerNameLabel As Label
    Friend WithEvents LayerNameBox As TextBox
    Friend WithEvents BlockNameLabel As Label
    Friend WithEvents BlockNameBox As TextBox
    Friend WithEvents TableTitleLabel As Label
    Friend WithEvents TableTitleBox As TextBox
    Friend WithEvents IdHeaderLabel As Label
    Friend WithEvents IdHeaderBox As TextBox
    Friend WithEvents XHeaderLabel As Label
    Friend WithEvents XHeaderBox As TextBox
    Friend WithEvents YHeaderLabel As Label
    Friend WithEvents YHeaderBox As TextBox
    Friend WithEvents ZHeaderLabel As Label
    Friend WithEvents ZHeaderBox As TextBox
    Friend WithEvents TableStyleNameLabel As Label
    Friend WithEvents TableStyleNameBox As TextBox
    Friend WithEvents TableFileColumnsOrderLabel As Label
    Friend WithEvents TableFileColumnsOrderBox As TextBox
    Friend WithEvents TableColumnsWidthLabel As Label
    Friend WithEvents TableColumnsWidthBox As TextBox
    Friend WithEvents TableTextHeightLabel As Label
    Friend WithEvents TableTextHeightBox As TextBox
    Friend WithEvents DelimiterLabel As Label
    Friend WithEvents DelimiterBox As TextBox
    Friend WithEvents GSI16SwapXYLabel As Label
    Friend WithEvents GSI16SwapXYBox As CheckBox
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
End Class
