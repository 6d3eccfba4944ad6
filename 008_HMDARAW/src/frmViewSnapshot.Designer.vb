Partial Class frmViewSnapshot
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lbxSnapshots As System.Windows.Forms.ListBox
    Friend WithEvents lblSnapshotName As System.Windows.Forms.Label
    Friend WithEvents lblSearchCriteria As System.Windows.Forms.Label
    Friend WithEvents pnlAdvancedSearchCriteria As System.Windows.Forms.Panel
    Friend WithEvents pnlMainSearchCriteria As System.Windows.Forms.Panel
    Friend WithEvents btnClearMSA As System.Windows.Forms.Button
    Friend WithEvents btnClearCounty As System.Windows.Forms.Button
    Friend WithEvents btnClearRID As System.Windows.Forms.Button
    Friend WithEvents btnClearState As System.Windows.Forms.Button
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmViewSnapshot))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.pnlMainSearchCriteria = New System.Windows.Forms.Panel
        Me.btnClearMSA = New System.Windows.Forms.Button
        Me.btnClearCounty = New System.Windows.Forms.Button
        Me.btnClearRID = New System.Windows.Forms.Button
        Me.btnClearState = New System.Windows.Forms.Button
        Me.lblTitle = New System.Windows.Forms.Label
        Me.pnlAdvancedSearchCriteria = New System.Windows.Forms.Panel
        Me.lblSearchCriteria = New System.Windows.Forms.Label
        Me.lblSnapshotName = New System.Windows.Forms.Label
        Me.lbxSnapshots = New System.Windows.Forms.ListBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.pnlMainSearchCriteria.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.AccessibleDescription = "Snapshot Details Group Box"
        Me.GroupBox1.AccessibleName = "Snapshot Details Group Box"
        Me.GroupBox1.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me.GroupBox1.Controls.Add(Me.pnlMainSearchCriteria)
        Me.GroupBox1.Controls.Add(Me.lblTitle)
        Me.GroupBox1.Controls.Add(Me.pnlAdvancedSearchCriteria)
        Me.GroupBox1.Controls.Add(Me.lblSearchCriteria)
        Me.GroupBox1.Controls.Add(Me.lblSnapshotName)
        Me.GroupBox1.Controls.Add(Me.lbxSnapshots)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(733, 320)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Snapshot Details"
        '
        'pnlMainSearchCriteria
        '
        Me.pnlMainSearchCriteria.AccessibleDescription = "Main Search Criteria Panel contains main search criteria controls"
        Me.pnlMainSearchCriteria.AccessibleName = "Main Search Criteria Panel"
        Me.pnlMainSearchCriteria.BackColor = System.Drawing.Color.Silver
        Me.pnlMainSearchCriteria.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlMainSearchCriteria.Controls.Add(Me.btnClearMSA)
        Me.pnlMainSearchCriteria.Controls.Add(Me.btnClearCounty)
        Me.pnlMainSearchCriteria.Controls.Add(Me.btnClearRID)
        Me.pnlMainSearchCriteria.Controls.Add(Me.btnClearState)
        Me.pnlMainSearchCriteria.Location = New System.Drawing.Point(269, 45)
        Me.pnlMainSearchCriteria.Name = "pnlMainSearchCriteria"
        Me.pnlMainSearchCriteria.Size = New System.Drawing.Size(458, 114)
        Me.pnlMainSearchCriteria.TabIndex = 4
        '
        'btnClearMSA
        '
        Me.btnClearMSA.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearMSA.ForeColor = System.Drawing.Color.Red
        Me.btnClearMSA.Location = New System.Drawing.Point(464, 64)
        Me.btnClearMSA.Name = "btnClearMSA"
        Me.btnClearMSA.Size = New System.Drawing.Size(16, 22)
        Me.btnClearMSA.TabIndex = 29
        Me.btnClearMSA.Text = "X"
        '
        'btnClearCounty
        '
        Me.btnClearCounty.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearCounty.ForeColor = System.Drawing.Color.Red
        Me.btnClearCounty.Location = New System.Drawing.Point(464, 88)
        Me.btnClearCounty.Name = "btnClearCounty"
        Me.btnClearCounty.Size = New System.Drawing.Size(16, 22)
        Me.btnClearCounty.TabIndex = 31
        Me.btnClearCounty.Text = "X"
        Me.btnClearCounty.Visible = False
        '
        'btnClearRID
        '
        Me.btnClearRID.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearRID.ForeColor = System.Drawing.Color.Red
        Me.btnClearRID.Location = New System.Drawing.Point(464, 16)
        Me.btnClearRID.Name = "btnClearRID"
        Me.btnClearRID.Size = New System.Drawing.Size(16, 22)
        Me.btnClearRID.TabIndex = 25
        Me.btnClearRID.Text = "X"
        '
        'btnClearState
        '
        Me.btnClearState.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearState.ForeColor = System.Drawing.Color.Red
        Me.btnClearState.Location = New System.Drawing.Point(464, 40)
        Me.btnClearState.Name = "btnClearState"
        Me.btnClearState.Size = New System.Drawing.Size(16, 22)
        Me.btnClearState.TabIndex = 27
        Me.btnClearState.Text = "X"
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Red
        Me.lblTitle.Location = New System.Drawing.Point(377, 26)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(324, 14)
        Me.lblTitle.TabIndex = 3
        '
        'pnlAdvancedSearchCriteria
        '
        Me.pnlAdvancedSearchCriteria.AccessibleDescription = "Advanced Search Criteria Panel contains advanced search criteria controls"
        Me.pnlAdvancedSearchCriteria.AccessibleName = "Advanced Search Criteria Panel contains main search criteria controls"
        Me.pnlAdvancedSearchCriteria.AutoScroll = True
        Me.pnlAdvancedSearchCriteria.BackColor = System.Drawing.Color.Silver
        Me.pnlAdvancedSearchCriteria.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlAdvancedSearchCriteria.Location = New System.Drawing.Point(269, 160)
        Me.pnlAdvancedSearchCriteria.Name = "pnlAdvancedSearchCriteria"
        Me.pnlAdvancedSearchCriteria.Size = New System.Drawing.Size(458, 152)
        Me.pnlAdvancedSearchCriteria.TabIndex = 5
        '
        'lblSearchCriteria
        '
        Me.lblSearchCriteria.AccessibleDescription = "Snapshot search criteria label"
        Me.lblSearchCriteria.AccessibleName = "Snapshot search criteria label"
        Me.lblSearchCriteria.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblSearchCriteria.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSearchCriteria.Location = New System.Drawing.Point(256, 26)
        Me.lblSearchCriteria.Name = "lblSearchCriteria"
        Me.lblSearchCriteria.Size = New System.Drawing.Size(113, 16)
        Me.lblSearchCriteria.TabIndex = 2
        Me.lblSearchCriteria.Text = "Search Criteria for:"
        Me.lblSearchCriteria.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSnapshotName
        '
        Me.lblSnapshotName.AccessibleDescription = "Snapshot Name label"
        Me.lblSnapshotName.AccessibleName = "Snapshot Name label"
        Me.lblSnapshotName.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblSnapshotName.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSnapshotName.Location = New System.Drawing.Point(8, 27)
        Me.lblSnapshotName.Name = "lblSnapshotName"
        Me.lblSnapshotName.Size = New System.Drawing.Size(100, 16)
        Me.lblSnapshotName.TabIndex = 0
        Me.lblSnapshotName.Text = "Snapshot Name:"
        '
        'lbxSnapshots
        '
        Me.lbxSnapshots.AccessibleDescription = "Snapshot list box displays a list of existing snapshots"
        Me.lbxSnapshots.AccessibleName = "Snapshot list box"
        Me.lbxSnapshots.AccessibleRole = System.Windows.Forms.AccessibleRole.List
        Me.lbxSnapshots.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbxSnapshots.ItemHeight = 14
        Me.lbxSnapshots.Location = New System.Drawing.Point(6, 44)
        Me.lbxSnapshots.Name = "lbxSnapshots"
        Me.lbxSnapshots.Size = New System.Drawing.Size(257, 270)
        Me.lbxSnapshots.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.AccessibleDescription = "Cancel Button"
        Me.btnCancel.AccessibleName = "Cancel Button"
        Me.btnCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(448, 336)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(112, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "&Cancel"
        '
        'btnOK
        '
        Me.btnOK.AccessibleDescription = "OK Button"
        Me.btnOK.AccessibleName = "OK Button"
        Me.btnOK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnOK.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(328, 336)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(112, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "&OK"
        '
        'btnDelete
        '
        Me.btnDelete.AccessibleDescription = "Delete Button"
        Me.btnDelete.AccessibleName = "Delete Button"
        Me.btnDelete.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnDelete.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelete.Location = New System.Drawing.Point(568, 336)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(112, 23)
        Me.btnDelete.TabIndex = 3
        Me.btnDelete.Text = "&Delete"
        '
        'frmViewSnapshot
        '
        Me.AcceptButton = Me.btnOK
        Me.AccessibleDescription = "View Snapshot window lists the previously saved snapshots"
        Me.AccessibleName = "View Snapshot window"
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(747, 365)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmViewSnapshot"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.GroupBox1.ResumeLayout(False)
        Me.pnlMainSearchCriteria.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
