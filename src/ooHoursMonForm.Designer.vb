<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ooHoursMonForm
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ooHoursMonForm))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbMonFolder = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdAbort = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbScript = New System.Windows.Forms.TextBox()
        Me.cmdDisable = New System.Windows.Forms.Button()
        Me.tbLog = New System.Windows.Forms.TextBox()
        Me.dgScripts = New System.Windows.Forms.DataGridView()
        Me.colStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPriority = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOwner = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSubmitted = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStart = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colActStart = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEndTime = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRunTime = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cms = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DeleteItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RunNow = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.dgScripts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cms.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(86, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Monitored Folder"
        '
        'tbMonFolder
        '
        Me.tbMonFolder.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.tbMonFolder.Location = New System.Drawing.Point(29, 50)
        Me.tbMonFolder.Name = "tbMonFolder"
        Me.tbMonFolder.Size = New System.Drawing.Size(301, 20)
        Me.tbMonFolder.TabIndex = 1
        Me.tbMonFolder.Text = "Not Set"
        Me.ToolTip1.SetToolTip(Me.tbMonFolder, "Dbl Click to open explorer")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 76)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(117, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Script Being Processed"
        '
        'cmdAbort
        '
        Me.cmdAbort.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAbort.Location = New System.Drawing.Point(276, 17)
        Me.cmdAbort.Name = "cmdAbort"
        Me.cmdAbort.Size = New System.Drawing.Size(54, 23)
        Me.cmdAbort.TabIndex = 5
        Me.cmdAbort.Text = "Abort"
        Me.ToolTip1.SetToolTip(Me.cmdAbort, "Abort Out of Hours Monitoring" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "and return Revit to use" & _
        "r control")
        Me.cmdAbort.UseVisualStyleBackColor = False
        '
        'tbScript
        '
        Me.tbScript.BackColor = System.Drawing.Color.White
        Me.tbScript.Location = New System.Drawing.Point(29, 95)
        Me.tbScript.Name = "tbScript"
        Me.tbScript.Size = New System.Drawing.Size(301, 20)
        Me.tbScript.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.tbScript, "Current script being processed")
        '
        'cmdDisable
        '
        Me.cmdDisable.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDisable.Location = New System.Drawing.Point(216, 17)
        Me.cmdDisable.Name = "cmdDisable"
        Me.cmdDisable.Size = New System.Drawing.Size(54, 23)
        Me.cmdDisable.TabIndex = 9
        Me.cmdDisable.Text = "Disable"
        Me.ToolTip1.SetToolTip(Me.cmdDisable, "Disable future monitoring on start up" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "The autooutofhours.txt file " & _
        "will be renamed")
        Me.cmdDisable.UseVisualStyleBackColor = False
        '
        'tbLog
        '
        Me.tbLog.Location = New System.Drawing.Point(29, 297)
        Me.tbLog.Multiline = True
        Me.tbLog.Name = "tbLog"
        Me.tbLog.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbLog.Size = New System.Drawing.Size(941, 183)
        Me.tbLog.TabIndex = 7
        '
        'dgScripts
        '
        Me.dgScripts.AllowUserToAddRows = False
        Me.dgScripts.AllowUserToOrderColumns = True
        Me.dgScripts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgScripts.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colStatus, Me.colName, Me.colPriority, Me.colOwner, Me.colSubmitted, Me.colStart, Me.colActStart, Me.colEndTime, Me.colRunTime})
        Me.dgScripts.ContextMenuStrip = Me.cms
        Me.dgScripts.Location = New System.Drawing.Point(29, 121)
        Me.dgScripts.Name = "dgScripts"
        Me.dgScripts.ShowEditingIcon = False
        Me.dgScripts.ShowRowErrors = False
        Me.dgScripts.Size = New System.Drawing.Size(941, 150)
        Me.dgScripts.TabIndex = 10
        '
        'colStatus
        '
        Me.colStatus.HeaderText = "Status"
        Me.colStatus.Name = "colStatus"
        Me.colStatus.Width = 50
        '
        'colName
        '
        Me.colName.HeaderText = "Script Name"
        Me.colName.Name = "colName"
        '
        'colPriority
        '
        Me.colPriority.HeaderText = "Priority"
        Me.colPriority.Name = "colPriority"
        Me.colPriority.Width = 50
        '
        'colOwner
        '
        Me.colOwner.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colOwner.HeaderText = "Owner"
        Me.colOwner.Name = "colOwner"
        '
        'colSubmitted
        '
        Me.colSubmitted.HeaderText = "Submitted"
        Me.colSubmitted.Name = "colSubmitted"
        '
        'colStart
        '
        Me.colStart.HeaderText = "Start Time"
        Me.colStart.Name = "colStart"
        '
        'colActStart
        '
        Me.colActStart.HeaderText = "Started"
        Me.colActStart.Name = "colActStart"
        '
        'colEndTime
        '
        Me.colEndTime.HeaderText = "Ended"
        Me.colEndTime.Name = "colEndTime"
        '
        'colRunTime
        '
        Me.colRunTime.HeaderText = "Run Time"
        Me.colRunTime.Name = "colRunTime"
        '
        'cms
        '
        Me.cms.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteItem, Me.RunNow})
        Me.cms.Name = "ContextMenuStrip1"
        Me.cms.Size = New System.Drawing.Size(124, 48)
        '
        'DeleteItem
        '
        Me.DeleteItem.Name = "DeleteItem"
        Me.DeleteItem.Size = New System.Drawing.Size(123, 22)
        Me.DeleteItem.Text = "Delete"
        '
        'RunNow
        '
        Me.RunNow.Name = "RunNow"
        Me.RunNow.Size = New System.Drawing.Size(123, 22)
        Me.RunNow.Text = "Run Now"
        '
        'ooHoursMonForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(982, 492)
        Me.Controls.Add(Me.dgScripts)
        Me.Controls.Add(Me.cmdDisable)
        Me.Controls.Add(Me.tbScript)
        Me.Controls.Add(Me.tbLog)
        Me.Controls.Add(Me.cmdAbort)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tbMonFolder)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ooHoursMonForm"
        Me.Text = "OutOfHours Monitor"
        CType(Me.dgScripts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cms.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbMonFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdAbort As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tbLog As System.Windows.Forms.TextBox
    Friend WithEvents tbScript As System.Windows.Forms.TextBox
    Friend WithEvents cmdDisable As System.Windows.Forms.Button
    Friend WithEvents dgScripts As System.Windows.Forms.DataGridView
    Friend WithEvents cms As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DeleteItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RunNow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents colStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPriority As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colOwner As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSubmitted As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStart As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colActStart As DataGridViewTextBoxColumn
    Friend WithEvents colEndTime As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRunTime As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
