<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectUpdatesForm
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
        Me.lblhdgMaintEnd = New System.Windows.Forms.Label()
        Me.lblHdgDescription = New System.Windows.Forms.Label()
        Me.lblHdgSelected = New System.Windows.Forms.Label()
        Me.lblHdgStatus = New System.Windows.Forms.Label()
        Me.lblHdgInstVersion = New System.Windows.Forms.Label()
        Me.lblHdgRelVersion = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.lblUtilVer = New System.Windows.Forms.Label()
        Me.cmdPermissions = New System.Windows.Forms.Button()
        Me.btnOptions = New System.Windows.Forms.Button()
        Me.fraAnnouncements = New System.Windows.Forms.GroupBox()
        Me.cmdRenew = New System.Windows.Forms.Button()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblDBver = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.AutoScroll = True
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.White
        Me.TableLayoutPanel1.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.TableLayoutPanel1.ColumnCount = 6
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.lblhdgMaintEnd, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblHdgDescription, 5, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblHdgSelected, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblHdgStatus, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblHdgInstVersion, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblHdgRelVersion, 4, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 6)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.Padding = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(920, 391)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'lblhdgMaintEnd
        '
        Me.lblhdgMaintEnd.AutoSize = True
        Me.lblhdgMaintEnd.BackColor = System.Drawing.SystemColors.Control
        Me.lblhdgMaintEnd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblhdgMaintEnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblhdgMaintEnd.Location = New System.Drawing.Point(170, 9)
        Me.lblhdgMaintEnd.Margin = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.lblhdgMaintEnd.Name = "lblhdgMaintEnd"
        Me.lblhdgMaintEnd.Padding = New System.Windows.Forms.Padding(0, 10, 0, 10)
        Me.lblhdgMaintEnd.Size = New System.Drawing.Size(98, 373)
        Me.lblhdgMaintEnd.TabIndex = 16
        Me.lblhdgMaintEnd.Text = "Expires on"
        Me.lblhdgMaintEnd.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblHdgDescription
        '
        Me.lblHdgDescription.AutoSize = True
        Me.lblHdgDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblHdgDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHdgDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHdgDescription.Location = New System.Drawing.Point(586, 9)
        Me.lblHdgDescription.Margin = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.lblHdgDescription.Name = "lblHdgDescription"
        Me.lblHdgDescription.Padding = New System.Windows.Forms.Padding(0, 10, 0, 10)
        Me.lblHdgDescription.Size = New System.Drawing.Size(325, 373)
        Me.lblHdgDescription.TabIndex = 15
        Me.lblHdgDescription.Text = "Notes"
        Me.lblHdgDescription.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblHdgSelected
        '
        Me.lblHdgSelected.AutoSize = True
        Me.lblHdgSelected.BackColor = System.Drawing.SystemColors.Control
        Me.lblHdgSelected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHdgSelected.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHdgSelected.Location = New System.Drawing.Point(9, 9)
        Me.lblHdgSelected.Margin = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.lblHdgSelected.Name = "lblHdgSelected"
        Me.lblHdgSelected.Padding = New System.Windows.Forms.Padding(0, 10, 0, 10)
        Me.lblHdgSelected.Size = New System.Drawing.Size(154, 373)
        Me.lblHdgSelected.TabIndex = 13
        Me.lblHdgSelected.Text = "Install Update for"
        Me.lblHdgSelected.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblHdgStatus
        '
        Me.lblHdgStatus.AutoSize = True
        Me.lblHdgStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblHdgStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHdgStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHdgStatus.Location = New System.Drawing.Point(275, 9)
        Me.lblHdgStatus.Margin = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.lblHdgStatus.Name = "lblHdgStatus"
        Me.lblHdgStatus.Padding = New System.Windows.Forms.Padding(0, 10, 0, 10)
        Me.lblHdgStatus.Size = New System.Drawing.Size(63, 373)
        Me.lblHdgStatus.TabIndex = 10
        Me.lblHdgStatus.Text = "Status"
        Me.lblHdgStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblHdgInstVersion
        '
        Me.lblHdgInstVersion.AutoSize = True
        Me.lblHdgInstVersion.BackColor = System.Drawing.SystemColors.Control
        Me.lblHdgInstVersion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHdgInstVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHdgInstVersion.Location = New System.Drawing.Point(345, 9)
        Me.lblHdgInstVersion.Margin = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.lblHdgInstVersion.Name = "lblHdgInstVersion"
        Me.lblHdgInstVersion.Padding = New System.Windows.Forms.Padding(0, 10, 0, 10)
        Me.lblHdgInstVersion.Size = New System.Drawing.Size(80, 373)
        Me.lblHdgInstVersion.TabIndex = 11
        Me.lblHdgInstVersion.Text = "Installed"
        Me.lblHdgInstVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblHdgRelVersion
        '
        Me.lblHdgRelVersion.AutoSize = True
        Me.lblHdgRelVersion.BackColor = System.Drawing.SystemColors.Control
        Me.lblHdgRelVersion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHdgRelVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHdgRelVersion.Location = New System.Drawing.Point(432, 9)
        Me.lblHdgRelVersion.Margin = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.lblHdgRelVersion.Name = "lblHdgRelVersion"
        Me.lblHdgRelVersion.Padding = New System.Windows.Forms.Padding(0, 10, 0, 10)
        Me.lblHdgRelVersion.Size = New System.Drawing.Size(147, 373)
        Me.lblHdgRelVersion.TabIndex = 12
        Me.lblHdgRelVersion.Text = "Release Version"
        Me.lblHdgRelVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(805, 33)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(107, 23)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "Install Updates"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(805, 62)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(107, 23)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblMessage
        '
        Me.lblMessage.AutoSize = True
        Me.lblMessage.BackColor = System.Drawing.Color.White
        Me.lblMessage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanel2.SetColumnSpan(Me.lblMessage, 4)
        Me.lblMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMessage.ForeColor = System.Drawing.Color.Red
        Me.lblMessage.Location = New System.Drawing.Point(3, 0)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Padding = New System.Windows.Forms.Padding(5, 5, 15, 5)
        Me.lblMessage.Size = New System.Drawing.Size(909, 30)
        Me.lblMessage.TabIndex = 7
        Me.lblMessage.Text = "Footnotes: Updates are Available/All Up To Date/Renew Footnotes"
        '
        'lblUtilVer
        '
        Me.lblUtilVer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblUtilVer.AutoSize = True
        Me.lblUtilVer.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblUtilVer.Location = New System.Drawing.Point(116, 41)
        Me.lblUtilVer.Margin = New System.Windows.Forms.Padding(3)
        Me.lblUtilVer.Name = "lblUtilVer"
        Me.lblUtilVer.Size = New System.Drawing.Size(83, 15)
        Me.lblUtilVer.TabIndex = 8
        Me.lblUtilVer.Text = "Utility Version:"
        '
        'cmdPermissions
        '
        Me.cmdPermissions.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPermissions.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPermissions.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdPermissions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPermissions.Location = New System.Drawing.Point(3, 33)
        Me.cmdPermissions.Name = "cmdPermissions"
        Me.cmdPermissions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPermissions.Size = New System.Drawing.Size(107, 23)
        Me.cmdPermissions.TabIndex = 9
        Me.cmdPermissions.TabStop = False
        Me.cmdPermissions.Text = "Set Permissions"
        Me.cmdPermissions.UseVisualStyleBackColor = True
        '
        'btnOptions
        '
        Me.btnOptions.BackColor = System.Drawing.SystemColors.Control
        Me.btnOptions.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnOptions.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOptions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOptions.Location = New System.Drawing.Point(3, 62)
        Me.btnOptions.Name = "btnOptions"
        Me.btnOptions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnOptions.Size = New System.Drawing.Size(107, 23)
        Me.btnOptions.TabIndex = 11
        Me.btnOptions.TabStop = False
        Me.btnOptions.Text = "Options..."
        Me.btnOptions.UseVisualStyleBackColor = True
        '
        'fraAnnouncements
        '
        Me.fraAnnouncements.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraAnnouncements.BackColor = System.Drawing.Color.White
        Me.fraAnnouncements.ForeColor = System.Drawing.Color.Red
        Me.fraAnnouncements.Location = New System.Drawing.Point(6, 6)
        Me.fraAnnouncements.Name = "fraAnnouncements"
        Me.fraAnnouncements.Size = New System.Drawing.Size(910, 63)
        Me.fraAnnouncements.TabIndex = 12
        Me.fraAnnouncements.TabStop = False
        Me.fraAnnouncements.Text = "Announcements"
        Me.fraAnnouncements.Visible = False
        '
        'cmdRenew
        '
        Me.cmdRenew.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRenew.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRenew.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdRenew.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRenew.Location = New System.Drawing.Point(212, 33)
        Me.cmdRenew.Name = "cmdRenew"
        Me.cmdRenew.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRenew.Size = New System.Drawing.Size(153, 23)
        Me.cmdRenew.TabIndex = 13
        Me.cmdRenew.TabStop = False
        Me.cmdRenew.Text = "Request ARM Renewal"
        Me.cmdRenew.UseVisualStyleBackColor = True
        Me.cmdRenew.Visible = False
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.ColumnCount = 4
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.Controls.Add(Me.lblDBver, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.lblMessage, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cmdRenew, 2, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.btnOptions, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.cmdOK, 3, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.cmdCancel, 3, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.lblUtilVer, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.cmdPermissions, 0, 1)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(5, 400)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(915, 93)
        Me.TableLayoutPanel2.TabIndex = 15
        '
        'lblDBver
        '
        Me.lblDBver.AutoSize = True
        Me.lblDBver.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblDBver.Location = New System.Drawing.Point(116, 59)
        Me.lblDBver.Name = "lblDBver"
        Me.lblDBver.Padding = New System.Windows.Forms.Padding(0, 4, 0, 0)
        Me.lblDBver.Size = New System.Drawing.Size(90, 19)
        Me.lblDBver.TabIndex = 14
        Me.lblDBver.Text = "Lic DB Version:"
        '
        'SelectUpdatesForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(924, 488)
        Me.ControlBox = False
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Controls.Add(Me.fraAnnouncements)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.MinimizeBox = False
        Me.Name = "SelectUpdatesForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ARM Update Status"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents lblHdgStatus As Label
    Friend WithEvents lblHdgInstVersion As Label
    Friend WithEvents lblHdgRelVersion As System.Windows.Forms.Label
    Friend WithEvents lblHdgSelected As System.Windows.Forms.Label
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents lblUtilVer As System.Windows.Forms.Label
    Public WithEvents cmdPermissions As System.Windows.Forms.Button
    Public WithEvents btnOptions As System.Windows.Forms.Button
    Friend WithEvents lblHdgDescription As Label
    Friend WithEvents lblhdgMaintEnd As Label
    Friend WithEvents fraAnnouncements As GroupBox
    Public WithEvents cmdRenew As Button
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents lblDBver As Label
End Class
