Partial Class OzPB

    ''' <summary>
    ''' Ends the _BGW loop: the cancel request is seen once the loop is woken.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                _BGW.CancelAsync()
                SyncLock _LockObj1
                    System.Threading.Monitor.Pulse(_LockObj1)
                End SyncLock
                If components IsNot Nothing Then components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private Sub InitializeComponent()
        Try
            Me.components = New System.ComponentModel.Container()
            Me._BGW = New System.ComponentModel.BackgroundWorker()
            Me._CMS = New System.Windows.Forms.ContextMenuStrip(Me.components)
            Me._L_Comment = New System.Windows.Forms.Label()
            Me._MI_Clr = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_Flip_H = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_Flip_V = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_HorPos = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_HorPos_Cnt = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_HorPos_L = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_HorPos_R = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_InnerFit = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_OuterFit = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_Copy = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_Pst = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_Reset = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_Rot = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_Rot_L = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_Rot_R = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_Scale = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_Scl_M1 = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_Scl_M10 = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_Scl_M100 = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_Scl_Org = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_Scl_P1 = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_Scl_P10 = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_Scl_P100 = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_VirPos = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_VirPos_Btm = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_VirPos_Mid = New System.Windows.Forms.ToolStripMenuItem()
            Me._MI_VirPos_Top = New System.Windows.Forms.ToolStripMenuItem()
            Me._Sep1 = New System.Windows.Forms.ToolStripSeparator()
            Me._Sep2 = New System.Windows.Forms.ToolStripSeparator()
            Me._Sep3 = New System.Windows.Forms.ToolStripSeparator()
            Me._Sep4 = New System.Windows.Forms.ToolStripSeparator()
            Me._Sep5 = New System.Windows.Forms.ToolStripSeparator()
            Me._Sep6 = New System.Windows.Forms.ToolStripSeparator()
            Me._TT = New System.Windows.Forms.ToolTip(Me.components)
            Me._TimDrg = New System.Windows.Forms.Timer()
            Me._CMS.SuspendLayout()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            '_CMS
            '
            Me._CMS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._MI_InnerFit, Me._MI_OuterFit, Me._MI_Scale, Me._Sep1, Me._MI_VirPos, Me._MI_HorPos, Me._Sep5, Me._MI_Rot, Me._Sep2, Me._MI_Reset, Me._MI_Clr, Me._Sep6, Me._MI_Copy, Me._MI_Pst})
            Me._CMS.Name = "ContextMenuStrip1"
            Me._CMS.Size = New System.Drawing.Size(139, 148)
            '
            '_MI_InnerFit
            '
            Me._MI_InnerFit.Name = "_MI_InnerFit"
            Me._MI_InnerFit.Size = New System.Drawing.Size(138, 22)
            Me._MI_InnerFit.Text = "インナーフィット"
            '
            '_MI_OuterFit
            '
            Me._MI_OuterFit.Name = "_MI_OuterFit"
            Me._MI_OuterFit.Size = New System.Drawing.Size(138, 22)
            Me._MI_OuterFit.Text = "アウターフィット"
            '
            '_MI_Scale
            '
            Me._MI_Scale.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._MI_Scl_P100, Me._MI_Scl_P10, Me._MI_Scl_P1, Me._Sep4, Me._MI_Scl_Org, Me._Sep3, Me._MI_Scl_M1, Me._MI_Scl_M10, Me._MI_Scl_M100})
            Me._MI_Scale.Name = "_MI_Scale"
            Me._MI_Scale.Size = New System.Drawing.Size(138, 22)
            Me._MI_Scale.Text = "倍率変更"
            '
            '_MI_Scl_P100
            '
            Me._MI_Scl_P100.Name = "_MI_Scl_P100"
            Me._MI_Scl_P100.Size = New System.Drawing.Size(100, 22)
            Me._MI_Scl_P100.Text = "+100%"
            '
            '_MI_Scl_P10
            '
            Me._MI_Scl_P10.Name = "_MI_Scl_P10"
            Me._MI_Scl_P10.Size = New System.Drawing.Size(100, 22)
            Me._MI_Scl_P10.Text = "+10%"
            '
            '_MI_Scl_P1
            '
            Me._MI_Scl_P1.Name = "_MI_Scl_P1"
            Me._MI_Scl_P1.Size = New System.Drawing.Size(100, 22)
            Me._MI_Scl_P1.Text = "+1%"
            '
            '_MI_Scl_Org
            '
            Me._MI_Scl_Org.Name = "_MI_Scl_Org"
            Me._MI_Scl_Org.Size = New System.Drawing.Size(100, 22)
            Me._MI_Scl_Org.Text = "100%"
            '
            '_Sep1
            '
            Me._Sep1.Name = "_Sep1"
            Me._Sep1.Size = New System.Drawing.Size(135, 6)
            '
            '_Sep2
            '
            Me._Sep2.Name = "_Sep2"
            Me._Sep2.Size = New System.Drawing.Size(135, 6)
            '
            '_Sep3
            '
            Me._Sep3.Name = "_Sep3"
            Me._Sep3.Size = New System.Drawing.Size(135, 6)
            '
            '_Sep4
            '
            Me._Sep4.Name = "_Sep4"
            Me._Sep4.Size = New System.Drawing.Size(135, 6)
            '
            '_Sep5
            '
            Me._Sep5.Name = "_Sep5"
            Me._Sep5.Size = New System.Drawing.Size(135, 6)
            '
            '_Sep6
            '
            Me._Sep6.Name = "_Sep6"
            Me._Sep6.Size = New System.Drawing.Size(135, 6)
            '
            '_MI_Scl_M1
            '
            Me._MI_Scl_M1.Name = "_MI_Scl_M1"
            Me._MI_Scl_M1.Size = New System.Drawing.Size(100, 22)
            Me._MI_Scl_M1.Text = "-1%"
            '
            '_MI_Scl_M10
            '
            Me._MI_Scl_M10.Name = "_MI_Scl_M10"
            Me._MI_Scl_M10.Size = New System.Drawing.Size(100, 22)
            Me._MI_Scl_M10.Text = "-10%"
            '
            '_MI_Scl_M100
            '
            Me._MI_Scl_M100.Name = "_MI_Scl_M100"
            Me._MI_Scl_M100.Size = New System.Drawing.Size(100, 22)
            Me._MI_Scl_M100.Text = "-100%"
            '
            '_MI_VirPos
            '
            Me._MI_VirPos.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._MI_VirPos_Top, Me._MI_VirPos_Mid, Me._MI_VirPos_Btm})
            Me._MI_VirPos.Name = "_MI_VirPos"
            Me._MI_VirPos.Size = New System.Drawing.Size(138, 22)
            Me._MI_VirPos.Text = "縦位置"
            '
            '_MI_VirPos_Top
            '
            Me._MI_VirPos_Top.Name = "_MI_VirPos_Top"
            Me._MI_VirPos_Top.Size = New System.Drawing.Size(94, 22)
            Me._MI_VirPos_Top.Text = "上"
            '
            '_MI_VirPos_Mid
            '
            Me._MI_VirPos_Mid.Name = "_MI_VirPos_Mid"
            Me._MI_VirPos_Mid.Size = New System.Drawing.Size(94, 22)
            Me._MI_VirPos_Mid.Text = "中央"
            '
            '_MI_VirPos_Btm
            '
            Me._MI_VirPos_Btm.Name = "_MI_VirPos_Btm"
            Me._MI_VirPos_Btm.Size = New System.Drawing.Size(94, 22)
            Me._MI_VirPos_Btm.Text = "下"
            '
            '_MI_HorPos
            '
            Me._MI_HorPos.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._MI_HorPos_L, Me._MI_HorPos_Cnt, Me._MI_HorPos_R})
            Me._MI_HorPos.Name = "_MI_HorPos"
            Me._MI_HorPos.Size = New System.Drawing.Size(138, 22)
            Me._MI_HorPos.Text = "横位置"
            '
            '_MI_HorPos_L
            '
            Me._MI_HorPos_L.Name = "_MI_HorPos_L"
            Me._MI_HorPos_L.Size = New System.Drawing.Size(94, 22)
            Me._MI_HorPos_L.Text = "左"
            '
            '_MI_HorPos_Cnt
            '
            Me._MI_HorPos_Cnt.Name = "_MI_HorPos_Cnt"
            Me._MI_HorPos_Cnt.Size = New System.Drawing.Size(94, 22)
            Me._MI_HorPos_Cnt.Text = "中央"
            '
            '_MI_HorPos_R
            '
            Me._MI_HorPos_R.Name = "_MI_HorPos_R"
            Me._MI_HorPos_R.Size = New System.Drawing.Size(94, 22)
            Me._MI_HorPos_R.Text = "右"
            '
            '_MI_Copy
            '
            Me._MI_Copy.Name = "_MI_Copy"
            Me._MI_Copy.Size = New System.Drawing.Size(94, 22)
            Me._MI_Copy.Text = "クリップボードにコピー"
            '
            '_MI_Pst
            '
            Me._MI_Pst.Name = "_MI_Pst"
            Me._MI_Pst.Size = New System.Drawing.Size(94, 22)
            Me._MI_Pst.Text = "クリップボードから貼付け"
            '
            '_MI_Rot
            '
            Me._MI_Rot.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._MI_Rot_L, Me._MI_Rot_R, Me._MI_Flip_H, Me._MI_Flip_V})
            Me._MI_Rot.Name = "_MI_Rot"
            Me._MI_Rot.Size = New System.Drawing.Size(138, 22)
            Me._MI_Rot.Text = "回転"
            '
            '_MI_Rot_L
            '
            Me._MI_Rot_L.Name = "_MI_Rot_L"
            Me._MI_Rot_L.Size = New System.Drawing.Size(94, 22)
            Me._MI_Rot_L.Text = "左に回転"
            '
            '_MI_Rot_R
            '
            Me._MI_Rot_R.Name = "_MI_Rot_R"
            Me._MI_Rot_R.Size = New System.Drawing.Size(94, 22)
            Me._MI_Rot_R.Text = "右に回転"
            '
            '_MI_Flip_H
            '
            Me._MI_Flip_H.Name = "_MI_Flip_H"
            Me._MI_Flip_H.Size = New System.Drawing.Size(94, 22)
            Me._MI_Flip_H.Text = "水平反転"
            '
            '_MI_Flip_V
            '
            Me._MI_Flip_V.Name = "_MI_Flip_V"
            Me._MI_Flip_V.Size = New System.Drawing.Size(94, 22)
            Me._MI_Flip_V.Text = "垂直反転"
            '
            '_MI_Reset
            '
            Me._MI_Reset.Name = "_MI_Reset"
            Me._MI_Reset.Size = New System.Drawing.Size(138, 22)
            Me._MI_Reset.Text = "リセット"
            '
            '_MI_Clr
            '
            Me._MI_Clr.Name = "_MI_Clr"
            Me._MI_Clr.Size = New System.Drawing.Size(138, 22)
            Me._MI_Clr.Text = "クリア"
            '
            '_L_Comment
            '
            Me._L_Comment.AutoSize = True
            Me._L_Comment.BackColor = System.Drawing.Color.Transparent
            Me._L_Comment.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold)
            Me._L_Comment.ForeColor = System.Drawing.Color.Black
            Me._L_Comment.Location = New System.Drawing.Point(0, 0)
            Me._L_Comment.Name = "_L_Comment"
            Me._L_Comment.Size = New System.Drawing.Size(0, 12)
            Me._L_Comment.TabIndex = 1
            Me._L_Comment.Visible = False
            '
            '_BGW
            '
            Me._BGW.WorkerReportsProgress = True
            Me._BGW.WorkerSupportsCancellation = True
            '
            '_TimDrg
            '
            Me._TimDrg.Stop()
            '
            'OzPB
            '
            Me.AllowDrop = True
            Me.BackColor = System.Drawing.Color.Transparent
            Me.ContextMenuStrip = Me._CMS
            Me.Controls.Add(Me._L_Comment)
            Me._CMS.ResumeLayout(False)
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        Catch ex As Exception
            _LogOut(ex)
        End Try
    End Sub

    Friend WithEvents _CMS As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents _TT As System.Windows.Forms.ToolTip
    Friend WithEvents _L_Comment As System.Windows.Forms.Label
    Private components As System.ComponentModel.IContainer
    Friend WithEvents _MI_Clr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Pst As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Flip_H As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Flip_V As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_HorPos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_HorPos_Cnt As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_HorPos_L As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_HorPos_R As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_InnerFit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_OuterFit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Reset As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Rot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Rot_L As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Rot_R As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Scale As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Scl_M1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Scl_M10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Scl_M100 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Scl_Org As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Scl_P1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Scl_P10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_Scl_P100 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_VirPos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_VirPos_Btm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_VirPos_Mid As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _MI_VirPos_Top As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _Sep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _Sep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _Sep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _Sep4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _Sep5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _Sep6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _TimDrg As System.Windows.Forms.Timer

End Class
