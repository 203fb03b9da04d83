<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmQCal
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmQCal))
        Me.dgDosis = New System.Windows.Forms.DataGridView
        Me.graphPanel = New ZedGraph.ZedGraphControl
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnModeling = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtLX90 = New System.Windows.Forms.TextBox
        Me.txtLX50 = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.txtLX90ConfIntUL = New System.Windows.Forms.TextBox
        Me.txtLX50ConIntUL = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Estimate = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtLX90ConfIntLL = New System.Windows.Forms.TextBox
        Me.txtLX50ConIntLL = New System.Windows.Forms.TextBox
        Me.txtSlopePval = New System.Windows.Forms.TextBox
        Me.txtInterceptPval = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtSlopeZvalue = New System.Windows.Forms.TextBox
        Me.txtInterceptZValue = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtSlopeStdError = New System.Windows.Forms.TextBox
        Me.txtInterceptStdError = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtLogLX90 = New System.Windows.Forms.TextBox
        Me.txtLogLX50 = New System.Windows.Forms.TextBox
        Me.lblX90 = New System.Windows.Forms.Label
        Me.lblX50 = New System.Windows.Forms.Label
        Me.txtSlope = New System.Windows.Forms.TextBox
        Me.txtIntercept = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.ToolStripContData = New System.Windows.Forms.ToolStripContainer
        Me.toolstripData = New System.Windows.Forms.ToolStrip
        Me.tsbGridEdit = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbGridCopy = New System.Windows.Forms.ToolStripButton
        Me.tsbPaste = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripContainer2 = New System.Windows.Forms.ToolStripContainer
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.tstripQcal = New System.Windows.Forms.ToolStrip
        Me.tsbDoseResponse = New System.Windows.Forms.ToolStripButton
        Me.tsbTimeResponse = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbExcelCreate = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbErase = New System.Windows.Forms.ToolStripButton
        Me.dgTxtXvalues = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgTxtDead = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgTxtTotal = New System.Windows.Forms.DataGridViewTextBoxColumn
        CType(Me.dgDosis, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.ToolStripContData.ContentPanel.SuspendLayout()
        Me.ToolStripContData.TopToolStripPanel.SuspendLayout()
        Me.ToolStripContData.SuspendLayout()
        Me.toolstripData.SuspendLayout()
        Me.ToolStripContainer2.ContentPanel.SuspendLayout()
        Me.ToolStripContainer2.TopToolStripPanel.SuspendLayout()
        Me.ToolStripContainer2.SuspendLayout()
        Me.tstripQcal.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgDosis
        '
        Me.dgDosis.AllowUserToAddRows = False
        Me.dgDosis.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgDosis.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgTxtXvalues, Me.dgTxtDead, Me.dgTxtTotal})
        Me.dgDosis.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgDosis.Location = New System.Drawing.Point(0, 0)
        Me.dgDosis.Name = "dgDosis"
        Me.dgDosis.ReadOnly = True
        Me.dgDosis.Size = New System.Drawing.Size(249, 269)
        Me.dgDosis.TabIndex = 1
        '
        'graphPanel
        '
        Me.graphPanel.Location = New System.Drawing.Point(253, 3)
        Me.graphPanel.Name = "graphPanel"
        Me.graphPanel.ScrollGrace = 0
        Me.graphPanel.ScrollMaxX = 0
        Me.graphPanel.ScrollMaxY = 0
        Me.graphPanel.ScrollMaxY2 = 0
        Me.graphPanel.ScrollMinX = 0
        Me.graphPanel.ScrollMinY = 0
        Me.graphPanel.ScrollMinY2 = 0
        Me.graphPanel.Size = New System.Drawing.Size(627, 373)
        Me.graphPanel.TabIndex = 2
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnModeling)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtLX90)
        Me.GroupBox1.Controls.Add(Me.txtLX50)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.txtLX90ConfIntUL)
        Me.GroupBox1.Controls.Add(Me.txtLX50ConIntUL)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.Estimate)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.txtLX90ConfIntLL)
        Me.GroupBox1.Controls.Add(Me.txtLX50ConIntLL)
        Me.GroupBox1.Controls.Add(Me.txtSlopePval)
        Me.GroupBox1.Controls.Add(Me.txtInterceptPval)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.txtSlopeZvalue)
        Me.GroupBox1.Controls.Add(Me.txtInterceptZValue)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.txtSlopeStdError)
        Me.GroupBox1.Controls.Add(Me.txtInterceptStdError)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.txtLogLX90)
        Me.GroupBox1.Controls.Add(Me.txtLogLX50)
        Me.GroupBox1.Controls.Add(Me.lblX90)
        Me.GroupBox1.Controls.Add(Me.lblX50)
        Me.GroupBox1.Controls.Add(Me.txtSlope)
        Me.GroupBox1.Controls.Add(Me.txtIntercept)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 382)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(706, 92)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Model"
        '
        'btnModeling
        '
        Me.btnModeling.Location = New System.Drawing.Point(556, 32)
        Me.btnModeling.Name = "btnModeling"
        Me.btnModeling.Size = New System.Drawing.Size(75, 44)
        Me.btnModeling.TabIndex = 34
        Me.btnModeling.Text = "Custom Values"
        Me.btnModeling.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(415, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(15, 13)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "Y"
        '
        'txtLX90
        '
        Me.txtLX90.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLX90.Location = New System.Drawing.Point(401, 58)
        Me.txtLX90.Name = "txtLX90"
        Me.txtLX90.ReadOnly = True
        Me.txtLX90.Size = New System.Drawing.Size(47, 20)
        Me.txtLX90.TabIndex = 32
        '
        'txtLX50
        '
        Me.txtLX50.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLX50.Location = New System.Drawing.Point(401, 32)
        Me.txtLX50.Name = "txtLX50"
        Me.txtLX50.ReadOnly = True
        Me.txtLX50.Size = New System.Drawing.Size(47, 20)
        Me.txtLX50.TabIndex = 31
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(517, 16)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(21, 13)
        Me.Label13.TabIndex = 30
        Me.Label13.Text = "UL"
        '
        'txtLX90ConfIntUL
        '
        Me.txtLX90ConfIntUL.Location = New System.Drawing.Point(505, 58)
        Me.txtLX90ConfIntUL.Name = "txtLX90ConfIntUL"
        Me.txtLX90ConfIntUL.ReadOnly = True
        Me.txtLX90ConfIntUL.Size = New System.Drawing.Size(45, 20)
        Me.txtLX90ConfIntUL.TabIndex = 29
        '
        'txtLX50ConIntUL
        '
        Me.txtLX50ConIntUL.Location = New System.Drawing.Point(505, 32)
        Me.txtLX50ConIntUL.Name = "txtLX50ConIntUL"
        Me.txtLX50ConIntUL.ReadOnly = True
        Me.txtLX50ConIntUL.Size = New System.Drawing.Size(45, 20)
        Me.txtLX50ConIntUL.TabIndex = 28
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(55, 16)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(55, 13)
        Me.Label12.TabIndex = 27
        Me.Label12.Text = "Estimate"
        '
        'Estimate
        '
        Me.Estimate.AutoSize = True
        Me.Estimate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Estimate.Location = New System.Drawing.Point(351, 16)
        Me.Estimate.Name = "Estimate"
        Me.Estimate.Size = New System.Drawing.Size(44, 13)
        Me.Estimate.TabIndex = 26
        Me.Estimate.Text = "Log(Y)"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(467, 16)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(19, 13)
        Me.Label11.TabIndex = 25
        Me.Label11.Text = "LL"
        '
        'txtLX90ConfIntLL
        '
        Me.txtLX90ConfIntLL.Location = New System.Drawing.Point(454, 58)
        Me.txtLX90ConfIntLL.Name = "txtLX90ConfIntLL"
        Me.txtLX90ConfIntLL.ReadOnly = True
        Me.txtLX90ConfIntLL.Size = New System.Drawing.Size(45, 20)
        Me.txtLX90ConfIntLL.TabIndex = 24
        '
        'txtLX50ConIntLL
        '
        Me.txtLX50ConIntLL.Location = New System.Drawing.Point(454, 32)
        Me.txtLX50ConIntLL.Name = "txtLX50ConIntLL"
        Me.txtLX50ConIntLL.ReadOnly = True
        Me.txtLX50ConIntLL.Size = New System.Drawing.Size(45, 20)
        Me.txtLX50ConIntLL.TabIndex = 23
        '
        'txtSlopePval
        '
        Me.txtSlopePval.Location = New System.Drawing.Point(218, 58)
        Me.txtSlopePval.Name = "txtSlopePval"
        Me.txtSlopePval.ReadOnly = True
        Me.txtSlopePval.Size = New System.Drawing.Size(60, 20)
        Me.txtSlopePval.TabIndex = 22
        '
        'txtInterceptPval
        '
        Me.txtInterceptPval.Location = New System.Drawing.Point(218, 32)
        Me.txtInterceptPval.Name = "txtInterceptPval"
        Me.txtInterceptPval.ReadOnly = True
        Me.txtInterceptPval.Size = New System.Drawing.Size(60, 20)
        Me.txtInterceptPval.TabIndex = 21
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(219, 16)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(49, 13)
        Me.Label10.TabIndex = 20
        Me.Label10.Text = "Pval(>|z|)"
        '
        'txtSlopeZvalue
        '
        Me.txtSlopeZvalue.Location = New System.Drawing.Point(167, 58)
        Me.txtSlopeZvalue.Name = "txtSlopeZvalue"
        Me.txtSlopeZvalue.ReadOnly = True
        Me.txtSlopeZvalue.Size = New System.Drawing.Size(45, 20)
        Me.txtSlopeZvalue.TabIndex = 19
        '
        'txtInterceptZValue
        '
        Me.txtInterceptZValue.Location = New System.Drawing.Point(167, 32)
        Me.txtInterceptZValue.Name = "txtInterceptZValue"
        Me.txtInterceptZValue.ReadOnly = True
        Me.txtInterceptZValue.Size = New System.Drawing.Size(45, 20)
        Me.txtInterceptZValue.TabIndex = 18
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(170, 16)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(41, 13)
        Me.Label9.TabIndex = 17
        Me.Label9.Text = "z value"
        '
        'txtSlopeStdError
        '
        Me.txtSlopeStdError.Location = New System.Drawing.Point(116, 58)
        Me.txtSlopeStdError.Name = "txtSlopeStdError"
        Me.txtSlopeStdError.ReadOnly = True
        Me.txtSlopeStdError.Size = New System.Drawing.Size(45, 20)
        Me.txtSlopeStdError.TabIndex = 16
        '
        'txtInterceptStdError
        '
        Me.txtInterceptStdError.Location = New System.Drawing.Point(116, 32)
        Me.txtInterceptStdError.Name = "txtInterceptStdError"
        Me.txtInterceptStdError.ReadOnly = True
        Me.txtInterceptStdError.Size = New System.Drawing.Size(45, 20)
        Me.txtInterceptStdError.TabIndex = 15
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(113, 16)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(51, 13)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Std. Error"
        '
        'txtLogLX90
        '
        Me.txtLogLX90.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLogLX90.Location = New System.Drawing.Point(348, 58)
        Me.txtLogLX90.Name = "txtLogLX90"
        Me.txtLogLX90.ReadOnly = True
        Me.txtLogLX90.Size = New System.Drawing.Size(47, 20)
        Me.txtLogLX90.TabIndex = 13
        '
        'txtLogLX50
        '
        Me.txtLogLX50.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLogLX50.Location = New System.Drawing.Point(348, 32)
        Me.txtLogLX50.Name = "txtLogLX50"
        Me.txtLogLX50.ReadOnly = True
        Me.txtLogLX50.Size = New System.Drawing.Size(47, 20)
        Me.txtLogLX50.TabIndex = 12
        '
        'lblX90
        '
        Me.lblX90.AutoSize = True
        Me.lblX90.Location = New System.Drawing.Point(283, 61)
        Me.lblX90.Name = "lblX90"
        Me.lblX90.Size = New System.Drawing.Size(32, 13)
        Me.lblX90.TabIndex = 11
        Me.lblX90.Text = "LC90"
        '
        'lblX50
        '
        Me.lblX50.AutoSize = True
        Me.lblX50.Location = New System.Drawing.Point(283, 35)
        Me.lblX50.Name = "lblX50"
        Me.lblX50.Size = New System.Drawing.Size(32, 13)
        Me.lblX50.TabIndex = 10
        Me.lblX50.Text = "LC50"
        '
        'txtSlope
        '
        Me.txtSlope.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSlope.Location = New System.Drawing.Point(63, 58)
        Me.txtSlope.Name = "txtSlope"
        Me.txtSlope.ReadOnly = True
        Me.txtSlope.Size = New System.Drawing.Size(47, 20)
        Me.txtSlope.TabIndex = 3
        '
        'txtIntercept
        '
        Me.txtIntercept.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIntercept.Location = New System.Drawing.Point(63, 32)
        Me.txtIntercept.Name = "txtIntercept"
        Me.txtIntercept.ReadOnly = True
        Me.txtIntercept.Size = New System.Drawing.Size(47, 20)
        Me.txtIntercept.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(23, 61)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(34, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Slope"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(49, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Intercept"
        '
        'ToolStripContData
        '
        '
        'ToolStripContData.BottomToolStripPanel
        '
        Me.ToolStripContData.BottomToolStripPanelVisible = False
        '
        'ToolStripContData.ContentPanel
        '
        Me.ToolStripContData.ContentPanel.Controls.Add(Me.dgDosis)
        Me.ToolStripContData.ContentPanel.Size = New System.Drawing.Size(249, 269)
        '
        'ToolStripContData.LeftToolStripPanel
        '
        Me.ToolStripContData.LeftToolStripPanelVisible = False
        Me.ToolStripContData.Location = New System.Drawing.Point(0, 3)
        Me.ToolStripContData.Name = "ToolStripContData"
        Me.ToolStripContData.RightToolStripPanelVisible = False
        Me.ToolStripContData.Size = New System.Drawing.Size(249, 317)
        Me.ToolStripContData.TabIndex = 4
        Me.ToolStripContData.Text = "ToolStripContainer1"
        '
        'ToolStripContData.TopToolStripPanel
        '
        Me.ToolStripContData.TopToolStripPanel.Controls.Add(Me.toolstripData)
        '
        'toolstripData
        '
        Me.toolstripData.Dock = System.Windows.Forms.DockStyle.None
        Me.toolstripData.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolstripData.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbGridEdit, Me.tsbErase, Me.ToolStripSeparator2, Me.tsbGridCopy, Me.tsbPaste, Me.ToolStripSeparator1})
        Me.toolstripData.Location = New System.Drawing.Point(0, 0)
        Me.toolstripData.Name = "toolstripData"
        Me.toolstripData.Size = New System.Drawing.Size(249, 48)
        Me.toolstripData.Stretch = True
        Me.toolstripData.TabIndex = 0
        '
        'tsbGridEdit
        '
        Me.tsbGridEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbGridEdit.Image = My.Resources.Resources.page_edit_32x32
        Me.tsbGridEdit.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbGridEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbGridEdit.Name = "tsbGridEdit"
        Me.tsbGridEdit.Size = New System.Drawing.Size(36, 45)
        Me.tsbGridEdit.Text = "Edit"
        Me.tsbGridEdit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 48)
        '
        'tsbGridCopy
        '
        Me.tsbGridCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbGridCopy.Image = My.Resources.Resources.copy_32x32
        Me.tsbGridCopy.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbGridCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbGridCopy.Name = "tsbGridCopy"
        Me.tsbGridCopy.Size = New System.Drawing.Size(45, 45)
        Me.tsbGridCopy.Text = "tsbCopy"
        Me.tsbGridCopy.ToolTipText = "Copy"
        '
        'tsbPaste
        '
        Me.tsbPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPaste.Image = My.Resources.Resources.clipboard_32x32
        Me.tsbPaste.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbPaste.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPaste.Name = "tsbPaste"
        Me.tsbPaste.Size = New System.Drawing.Size(45, 45)
        Me.tsbPaste.Text = "tsbPaste"
        Me.tsbPaste.ToolTipText = "Paste"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 48)
        '
        'ToolStripContainer2
        '
        '
        'ToolStripContainer2.BottomToolStripPanel
        '
        Me.ToolStripContainer2.BottomToolStripPanelVisible = False
        '
        'ToolStripContainer2.ContentPanel
        '
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.btnCancel)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.btnOK)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.ToolStripContData)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.graphPanel)
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.GroupBox1)
        Me.ToolStripContainer2.ContentPanel.Size = New System.Drawing.Size(883, 477)
        Me.ToolStripContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStripContainer2.LeftToolStripPanelVisible = False
        Me.ToolStripContainer2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripContainer2.Name = "ToolStripContainer2"
        Me.ToolStripContainer2.RightToolStripPanelVisible = False
        Me.ToolStripContainer2.Size = New System.Drawing.Size(883, 516)
        Me.ToolStripContainer2.TabIndex = 5
        Me.ToolStripContainer2.Text = "ToolStripContainer2"
        '
        'ToolStripContainer2.TopToolStripPanel
        '
        Me.ToolStripContainer2.TopToolStripPanel.Controls.Add(Me.tstripQcal)
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Image = My.Resources.Resources.remove_16x16
        Me.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCancel.Location = New System.Drawing.Point(796, 443)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 51
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Image = My.Resources.Resources.accept_16x16
        Me.btnOK.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnOK.Location = New System.Drawing.Point(715, 443)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 50
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'tstripQcal
        '
        Me.tstripQcal.Dock = System.Windows.Forms.DockStyle.None
        Me.tstripQcal.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tstripQcal.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbDoseResponse, Me.tsbTimeResponse, Me.ToolStripSeparator4, Me.tsbExcelCreate, Me.ToolStripSeparator3})
        Me.tstripQcal.Location = New System.Drawing.Point(0, 0)
        Me.tstripQcal.Name = "tstripQcal"
        Me.tstripQcal.Size = New System.Drawing.Size(883, 39)
        Me.tstripQcal.Stretch = True
        Me.tstripQcal.TabIndex = 0
        '
        'tsbDoseResponse
        '
        Me.tsbDoseResponse.Checked = True
        Me.tsbDoseResponse.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbDoseResponse.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDoseResponse.Image = My.Resources.Resources.beaker_32x32
        Me.tsbDoseResponse.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbDoseResponse.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDoseResponse.Name = "tsbDoseResponse"
        Me.tsbDoseResponse.Size = New System.Drawing.Size(36, 36)
        Me.tsbDoseResponse.Text = "Dose Resp."
        Me.tsbDoseResponse.ToolTipText = "Dose Response"
        '
        'tsbTimeResponse
        '
        Me.tsbTimeResponse.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbTimeResponse.Image = My.Resources.Resources.clock_32x32
        Me.tsbTimeResponse.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbTimeResponse.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbTimeResponse.Name = "tsbTimeResponse"
        Me.tsbTimeResponse.Size = New System.Drawing.Size(36, 36)
        Me.tsbTimeResponse.Text = "Time Res."
        Me.tsbTimeResponse.ToolTipText = "Time Response"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 39)
        '
        'tsbExcelCreate
        '
        Me.tsbExcelCreate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbExcelCreate.Enabled = False
        Me.tsbExcelCreate.Image = My.Resources.Resources.Excel_Icon_32x32
        Me.tsbExcelCreate.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbExcelCreate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExcelCreate.Name = "tsbExcelCreate"
        Me.tsbExcelCreate.Size = New System.Drawing.Size(36, 36)
        Me.tsbExcelCreate.Text = "Save to excel"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 39)
        '
        'tsbErase
        '
        Me.tsbErase.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbErase.Image = My.Resources.Resources.page_eraser_32x32
        Me.tsbErase.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbErase.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbErase.Name = "tsbErase"
        Me.tsbErase.Size = New System.Drawing.Size(36, 45)
        Me.tsbErase.Text = "Erase"
        '
        'dgTxtXvalues
        '
        Me.dgTxtXvalues.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.dgTxtXvalues.HeaderText = "Dose [X]"
        Me.dgTxtXvalues.Name = "dgTxtXvalues"
        Me.dgTxtXvalues.Width = 73
        '
        'dgTxtDead
        '
        Me.dgTxtDead.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.dgTxtDead.HeaderText = "Inactive[Y]"
        Me.dgTxtDead.Name = "dgTxtDead"
        Me.dgTxtDead.Width = 83
        '
        'dgTxtTotal
        '
        Me.dgTxtTotal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.dgTxtTotal.HeaderText = "Total"
        Me.dgTxtTotal.Name = "dgTxtTotal"
        Me.dgTxtTotal.Width = 56
        '
        'frmQCal
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(883, 516)
        Me.Controls.Add(Me.ToolStripContainer2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmQCal"
        Me.Text = "Qcal"
        CType(Me.dgDosis, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ToolStripContData.ContentPanel.ResumeLayout(False)
        Me.ToolStripContData.TopToolStripPanel.ResumeLayout(False)
        Me.ToolStripContData.TopToolStripPanel.PerformLayout()
        Me.ToolStripContData.ResumeLayout(False)
        Me.ToolStripContData.PerformLayout()
        Me.toolstripData.ResumeLayout(False)
        Me.toolstripData.PerformLayout()
        Me.ToolStripContainer2.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainer2.TopToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainer2.TopToolStripPanel.PerformLayout()
        Me.ToolStripContainer2.ResumeLayout(False)
        Me.ToolStripContainer2.PerformLayout()
        Me.tstripQcal.ResumeLayout(False)
        Me.tstripQcal.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgDosis As System.Windows.Forms.DataGridView
    Friend WithEvents graphPanel As ZedGraph.ZedGraphControl
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtIntercept As System.Windows.Forms.TextBox
    Friend WithEvents txtSlope As System.Windows.Forms.TextBox
    Friend WithEvents ToolStripContData As System.Windows.Forms.ToolStripContainer
    Friend WithEvents toolstripData As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbGridEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblX50 As System.Windows.Forms.Label
    Friend WithEvents txtLogLX90 As System.Windows.Forms.TextBox
    Friend WithEvents txtLogLX50 As System.Windows.Forms.TextBox
    Friend WithEvents lblX90 As System.Windows.Forms.Label
    Friend WithEvents txtInterceptStdError As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtSlopeStdError As System.Windows.Forms.TextBox
    Friend WithEvents txtSlopePval As System.Windows.Forms.TextBox
    Friend WithEvents txtInterceptPval As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtSlopeZvalue As System.Windows.Forms.TextBox
    Friend WithEvents txtInterceptZValue As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtLX90ConfIntLL As System.Windows.Forms.TextBox
    Friend WithEvents txtLX50ConIntLL As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Estimate As System.Windows.Forms.Label
    Friend WithEvents ToolStripContainer2 As System.Windows.Forms.ToolStripContainer
    Friend WithEvents tstripQcal As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbExcelCreate As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtLX90ConfIntUL As System.Windows.Forms.TextBox
    Friend WithEvents txtLX50ConIntUL As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents tsbPaste As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbGridCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents tsbDoseResponse As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbTimeResponse As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtLX90 As System.Windows.Forms.TextBox
    Friend WithEvents txtLX50 As System.Windows.Forms.TextBox
    Friend WithEvents btnModeling As System.Windows.Forms.Button
    Friend WithEvents tsbErase As System.Windows.Forms.ToolStripButton
    Friend WithEvents dgTxtXvalues As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgTxtDead As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgTxtTotal As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
