<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me._BGWt = New System.ComponentModel.BackgroundWorker
        Me._LV = New OzTNLV.OzTNLV
        Me._PB = New OzPB
        Me._SC1 = New System.Windows.Forms.SplitContainer
        Me._B1 = New System.Windows.Forms.Button
        Me._B2 = New System.Windows.Forms.Button
        Me._ChkB_Multi = New System.Windows.Forms.CheckBox
        Me._ChkB_ChkB = New System.Windows.Forms.CheckBox
        Me._SC2 = New System.Windows.Forms.SplitContainer
        Me._TV = New OzDirTV.OzDirTreeView
        Me._Sts = New System.Windows.Forms.StatusStrip
        Me._StsMsg = New System.Windows.Forms.ToolStripStatusLabel
        Me._ChkB_Virt = New System.Windows.Forms.CheckBox
        CType(Me._PB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._SC1.Panel1.SuspendLayout()
        Me._SC1.Panel2.SuspendLayout()
        Me._SC1.SuspendLayout()
        Me._SC2.Panel1.SuspendLayout()
        Me._SC2.Panel2.SuspendLayout()
        Me._SC2.SuspendLayout()
        Me._Sts.SuspendLayout()
        Me.SuspendLayout()
        '
        '_LV
        '
        Me._LV.Alignment = System.Windows.Forms.ListViewAlignment.Left
        Me._LV.AllowDrop = True
        Me._LV.BackColor = System.Drawing.Color.White
        Me._LV.CheckBoxes = True
        Me._LV.Dock = System.Windows.Forms.DockStyle.Fill
        Me._LV.HideSelection = False
        Me._LV.Location = New System.Drawing.Point(0, 0)
        Me._LV.MultiSelect = False
        Me._LV.Name = "_LV"
        Me._LV.OwnerDraw = True
        Me._LV.OzAutoSaveThumbnail = False
        Me._LV.OzBackColor = System.Drawing.Color.White
        Me._LV.OzCheckBox = False
        Me._LV.OzColorDeapth = System.Windows.Forms.ColorDepth.Depth16Bit
        Me._LV.OzDirectory = Nothing
        Me._LV.OzEnableZip = True
        Me._LV.OzMultiSelect = False
        Me._LV.OzSelectedColor = System.Drawing.Color.Red
        Me._LV.OzSelectedFile = Nothing
        Me._LV.OzThumbnailSize = New System.Drawing.Size(64, 64)
        Me._LV.ShowItemToolTips = True
        Me._LV.Size = New System.Drawing.Size(547, 123)
        Me._LV.TabIndex = 0
        Me._LV.UseCompatibleStateImageBehavior = False
        Me._LV.VirtualMode = True
        '
        '_PB
        '
        Me._PB.AllowDrop = True
        Me._PB.BackColor = System.Drawing.SystemColors.Control
        Me._PB.Dock = System.Windows.Forms.DockStyle.Fill
        Me._PB.Location = New System.Drawing.Point(0, 0)
        Me._PB.Name = "_PB"
        Me._PB.OzAlignBottom = False
        Me._PB.OzAlignHightCenter = False
        Me._PB.OzAlignLeft = False
        Me._PB.OzAlignRight = False
        Me._PB.OzAlignTop = False
        Me._PB.OzAlignWidthCenter = False
        Me._PB.OzAllowClear = False
        Me._PB.OzAllowKeyMove = False
        Me._PB.OzAllowMenu = False
        Me._PB.OzAllowReset = False
        Me._PB.OzAllowSelect = False
        Me._PB.OzAllowWheel = False
        Me._PB.OzAllowZip = True
        Me._PB.OzAlpha = 1.0!
        Me._PB.OzAspectRatio = 0.0!
        Me._PB.OzCommentColor = System.Drawing.Color.Empty
        Me._PB.OzCommentFont = Nothing
        Me._PB.OzCommentText = ""
        Me._PB.OzCurrentScale = 1.0!
        Me._PB.OzDisplayRectangle = New System.Drawing.Rectangle(0, 0, 0, 0)
        Me._PB.OzDotLine = False
        Me._PB.OzEnableComment = False
        Me._PB.OzEnableTooltip = False
        Me._PB.OzFlipHorizontal = False
        Me._PB.OzFlipVertical = False
        Me._PB.OzGripHandleColor = System.Drawing.Color.Empty
        Me._PB.OzImageFile = ""
        Me._PB.OzInnerFit = False
        Me._PB.OzMaximumHeight = 0
        Me._PB.OzMaximumWidth = 0
        Me._PB.OzMinimumHeight = 0
        Me._PB.OzMinimumWidth = 0
        Me._PB.OzNormalDrop = False
        Me._PB.OzOuterFit = True
        Me._PB.OzRotateLeft = False
        Me._PB.OzRotateRight = False
        Me._PB.OzSelectedRectangle = New System.Drawing.Rectangle(0, 0, 0, 0)
        Me._PB.OzSrcBitmap = Nothing
        Me._PB.Size = New System.Drawing.Size(547, 310)
        Me._PB.TabIndex = 1
        Me._PB.TabStop = False
        '
        '_SC1
        '
        Me._SC1.BackColor = System.Drawing.SystemColors.Control
        Me._SC1.Dock = System.Windows.Forms.DockStyle.Fill
        Me._SC1.Location = New System.Drawing.Point(0, 0)
        Me._SC1.Name = "_SC1"
        Me._SC1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        '_SC1.Panel1
        '
        Me._SC1.Panel1.BackColor = System.Drawing.Color.LightGray
        Me._SC1.Panel1.Controls.Add(Me._LV)
        '
        '_SC1.Panel2
        '
        Me._SC1.Panel2.BackColor = System.Drawing.Color.LightGray
        Me._SC1.Panel2.Controls.Add(Me._ChkB_Virt)
        Me._SC1.Panel2.Controls.Add(Me._B1)
        Me._SC1.Panel2.Controls.Add(Me._B2)
        Me._SC1.Panel2.Controls.Add(Me._ChkB_Multi)
        Me._SC1.Panel2.Controls.Add(Me._ChkB_ChkB)
        Me._SC1.Panel2.Controls.Add(Me._PB)
        Me._SC1.Size = New System.Drawing.Size(547, 437)
        Me._SC1.SplitterDistance = 123
        Me._SC1.TabIndex = 2
        '
        '_B1
        '
        Me._B1.AccessibleDescription = ""
        Me._B1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._B1.Location = New System.Drawing.Point(422, 282)
        Me._B1.Name = "_B1"
        Me._B1.Size = New System.Drawing.Size(57, 24)
        Me._B1.TabIndex = 5
        Me._B1.Text = "test1"
        Me._B1.UseVisualStyleBackColor = True
        Me._B1.Visible = False
        '
        '_B2
        '
        Me._B2.AccessibleDescription = ""
        Me._B2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._B2.Location = New System.Drawing.Point(485, 282)
        Me._B2.Name = "_B2"
        Me._B2.Size = New System.Drawing.Size(57, 24)
        Me._B2.TabIndex = 4
        Me._B2.Text = "test2"
        Me._B2.UseVisualStyleBackColor = True
        Me._B2.Visible = False
        '
        '_ChkB_Multi
        '
        Me._ChkB_Multi.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._ChkB_Multi.AutoSize = True
        Me._ChkB_Multi.Location = New System.Drawing.Point(97, 286)
        Me._ChkB_Multi.Name = "_ChkB_Multi"
        Me._ChkB_Multi.Size = New System.Drawing.Size(87, 16)
        Me._ChkB_Multi.TabIndex = 3
        Me._ChkB_Multi.Text = "マルチセレクト"
        Me._ChkB_Multi.UseVisualStyleBackColor = True
        '
        '_ChkB_ChkB
        '
        Me._ChkB_ChkB.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._ChkB_ChkB.AutoSize = True
        Me._ChkB_ChkB.Location = New System.Drawing.Point(8, 286)
        Me._ChkB_ChkB.Name = "_ChkB_ChkB"
        Me._ChkB_ChkB.Size = New System.Drawing.Size(89, 16)
        Me._ChkB_ChkB.TabIndex = 2
        Me._ChkB_ChkB.Text = "チェックボックス"
        Me._ChkB_ChkB.UseVisualStyleBackColor = True
        '
        '_SC2
        '
        Me._SC2.Dock = System.Windows.Forms.DockStyle.Fill
        Me._SC2.Location = New System.Drawing.Point(0, 0)
        Me._SC2.Name = "_SC2"
        '
        '_SC2.Panel1
        '
        Me._SC2.Panel1.Controls.Add(Me._TV)
        '
        '_SC2.Panel2
        '
        Me._SC2.Panel2.Controls.Add(Me._SC1)
        Me._SC2.Size = New System.Drawing.Size(691, 437)
        Me._SC2.SplitterDistance = 140
        Me._SC2.TabIndex = 4
        '
        '_TV
        '
        Me._TV.AllowDrop = True
        Me._TV.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me._TV.CheckBoxes = False
        Me._TV.Dock = System.Windows.Forms.DockStyle.Fill
        Me._TV.FullRowSelect = False
        Me._TV.HideSelection = False
        Me._TV.ImageIndex = 0
        Me._TV.ImageKey = ""
        Me._TV.Indent = 19
        Me._TV.ItemHeight = 16
        Me._TV.LabelEdit = False
        Me._TV.LineColor = System.Drawing.Color.Black
        Me._TV.Location = New System.Drawing.Point(0, 0)
        Me._TV.Name = "_TV"
        Me._TV.OzEnableHover = False
        Me._TV.OzEnableThumb = False
        Me._TV.OzEnableZip = True
        Me._TV.OzSelectedDirectory = "C:\"
        Me._TV.OzSelectedDrive = "C:"
        Me._TV.PathSeparator = "\"
        Me._TV.Scrollable = True
        Me._TV.SelectedImageIndex = 0
        Me._TV.SelectedImageKey = ""
        Me._TV.SelectedNode = Nothing
        Me._TV.ShowLines = True
        Me._TV.ShowNodeToolTips = True
        Me._TV.ShowPlusMinus = True
        Me._TV.ShowRootLines = True
        Me._TV.Size = New System.Drawing.Size(140, 437)
        Me._TV.StateImageList = Nothing
        Me._TV.TabIndex = 0
        Me._TV.TreeViewNodeSorter = Nothing
        '
        '_Sts
        '
        Me._Sts.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._StsMsg})
        Me._Sts.Location = New System.Drawing.Point(0, 437)
        Me._Sts.Name = "_Sts"
        Me._Sts.Size = New System.Drawing.Size(691, 22)
        Me._Sts.TabIndex = 3
        Me._Sts.Text = "StatusStrip1"
        '
        '_StsMsg
        '
        Me._StsMsg.BackColor = System.Drawing.SystemColors.Control
        Me._StsMsg.Name = "_StsMsg"
        Me._StsMsg.Size = New System.Drawing.Size(676, 17)
        Me._StsMsg.Spring = True
        Me._StsMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_ChkB_Virt
        '
        Me._ChkB_Virt.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._ChkB_Virt.AutoSize = True
        Me._ChkB_Virt.Location = New System.Drawing.Point(188, 286)
        Me._ChkB_Virt.Name = "_ChkB_Virt"
        Me._ChkB_Virt.Size = New System.Drawing.Size(60, 16)
        Me._ChkB_Virt.TabIndex = 6
        Me._ChkB_Virt.Text = "縦方向"
        Me._ChkB_Virt.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(691, 459)
        Me.Controls.Add(Me._SC2)
        Me.Controls.Add(Me._Sts)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.Fuchsia
        CType(Me._PB, System.ComponentModel.ISupportInitialize).EndInit()
        Me._SC1.Panel1.ResumeLayout(False)
        Me._SC1.Panel2.ResumeLayout(False)
        Me._SC1.Panel2.PerformLayout()
        Me._SC1.ResumeLayout(False)
        Me._SC2.Panel1.ResumeLayout(False)
        Me._SC2.Panel2.ResumeLayout(False)
        Me._SC2.ResumeLayout(False)
        Me._Sts.ResumeLayout(False)
        Me._Sts.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents _BGWt As System.ComponentModel.BackgroundWorker
    Friend WithEvents _LV As OzTNLV.OzTNLV
    Friend WithEvents _PB As OzPB
    Friend WithEvents _SC1 As System.Windows.Forms.SplitContainer
    Friend WithEvents _SC2 As System.Windows.Forms.SplitContainer
    Friend WithEvents _Sts As System.Windows.Forms.StatusStrip
    Friend WithEvents _StsMsg As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _TV As OzDirTV.OzDirTreeView
    Friend WithEvents _ChkB_Multi As System.Windows.Forms.CheckBox
    Friend WithEvents _ChkB_ChkB As System.Windows.Forms.CheckBox
    Friend WithEvents _B1 As System.Windows.Forms.Button
    Friend WithEvents _B2 As System.Windows.Forms.Button
    Friend WithEvents _ChkB_Virt As System.Windows.Forms.CheckBox

End Class
