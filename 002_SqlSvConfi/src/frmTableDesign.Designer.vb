<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTableDesign
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTableDesign))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.dgvColumnData = New System.Windows.Forms.DataGridView()
        Me.PrimaryKey = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PermissionNull = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Comment = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        CType(Me.dgvColumnData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImageList
        '
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Magenta
        Me.ImageList.Images.SetKeyName(0, "PrimaryKey")
        '
        'dgvColumnData
        '
        Me.dgvColumnData.AllowUserToAddRows = False
        Me.dgvColumnData.AllowUserToDeleteRows = False
        Me.dgvColumnData.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvColumnData.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvColumnData.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvColumnData.ColumnHeadersHeight = 20
        Me.dgvColumnData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvColumnData.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.PrimaryKey, Me.ColumnName, Me.DataType, Me.PermissionNull, Me.Comment})
        Me.dgvColumnData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvColumnData.GridColor = System.Drawing.SystemColors.Control
        Me.dgvColumnData.Location = New System.Drawing.Point(0, 0)
        Me.dgvColumnData.Name = "dgvColumnData"
        Me.dgvColumnData.ReadOnly = True
        Me.dgvColumnData.RowHeadersWidth = 32
        Me.dgvColumnData.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgvColumnData.RowTemplate.Height = 21
        Me.dgvColumnData.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvColumnData.Size = New System.Drawing.Size(574, 290)
        Me.dgvColumnData.TabIndex = 0
        '
        'PrimaryKey
        '
        Me.PrimaryKey.HeaderText = "主キー区分"
        Me.PrimaryKey.Name = "PrimaryKey"
        Me.PrimaryKey.ReadOnly = True
        Me.PrimaryKey.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.PrimaryKey.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.PrimaryKey.Visible = False
        Me.PrimaryKey.Width = 20
        '
        'ColumnName
        '
        Me.ColumnName.HeaderText = "列名"
        Me.ColumnName.Name = "ColumnName"
        Me.ColumnName.ReadOnly = True
        Me.ColumnName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ColumnName.Width = 138
        '
        'DataType
        '
        Me.DataType.HeaderText = "データ型"
        Me.DataType.Name = "DataType"
        Me.DataType.ReadOnly = True
        Me.DataType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataType.Width = 108
        '
        'PermissionNull
        '
        Me.PermissionNull.HeaderText = "Null を許容"
        Me.PermissionNull.Name = "PermissionNull"
        Me.PermissionNull.ReadOnly = True
        Me.PermissionNull.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.PermissionNull.Width = 72
        '
        'Comment
        '
        Me.Comment.HeaderText = "説明"
        Me.Comment.Name = "Comment"
        Me.Comment.ReadOnly = True
        Me.Comment.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Comment.Width = 200
        '
        'ToolStrip
        '
        Me.ToolStrip.CanOverflow = False
        Me.ToolStrip.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.Location = New System.Drawing.Point(0, 290)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(574, 25)
        Me.ToolStrip.TabIndex = 1
        '
        'frmTableDesign
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(574, 315)
        Me.Controls.Add(Me.dgvColumnData)
        Me.Controls.Add(Me.ToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.MaximizeBox = False
        Me.Name = "frmTableDesign"
        Me.Text = "frmTableDesign"
        CType(Me.dgvColumnData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents dgvColumnData As System.Windows.Forms.DataGridView
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents PrimaryKey As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PermissionNull As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Comment As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
