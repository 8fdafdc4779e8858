<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PointReaderDialog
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
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblUniqueName = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ckbAutoNumber = New System.Windows.Forms.CheckBox()
        Me.cmbFieldName = New System.Windows.Forms.ComboBox()
        Me.cmbFieldCode = New System.Windows.Forms.ComboBox()
        Me.cmbFieldZ = New System.Windows.Forms.ComboBox()
        Me.lblFieldName = New System.Windows.Forms.Label()
        Me.lblFieldCode = New System.Windows.Forms.Label()
        Me.lblFieldZ = New System.Windows.Forms.Label()
        Me.cmbFieldY = New System.Windows.Forms.ComboBox()
        Me.cmbFieldX = New System.Windows.Forms.ComboBox()
        Me.lblFieldY = New System.Windows.Forms.Label()
        Me.lblFieldX = New System.Windows.Forms.Label()
        Me.txbDefaultZ = New System.Windows.Forms.TextBox()
        Me.txbDefaultCode = New System.Windows.Forms.TextBox()
        Me.lblDefaultZ = New System.Windows.Forms.Label()
        Me.lblDefaultCode = New System.Windows.Forms.Label()
        Me.ckbHeader = New System.Windows.Forms.CheckBox()
        Me.txbUserDefinedDelimeter = New System.Windows.Forms.TextBox()
        Me.cmbDelimeter = New System.Windows.Forms.ComboBox()
        Me.lblDelimeter = New System.Windows.Forms.Label()
        Me.nudLinesToOmit = New System.Windows.Forms.NumericUpDown()
        Me.lblRowToOmmit = New System.Windows.Forms.Label()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.txbFileName = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnBrowseFile = New System.Windows.Forms.Button()
        Me.lblFileName = New System.Windows.Forms.Label()
        Me.gridPrimary = New System.Windows.Forms.DataGridView()
        Me.gridSecondary = New System.Windows.Forms.DataGridView()
        Me.gridSecondaryColName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gridSecondaryColX = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gridSecondaryColY = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gridSecondaryColZ = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gridSecondaryColCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.nudLinesToOmit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.gridPrimary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridSecondary, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.btnCancel)
        Me.Panel3.Controls.Add(Me.lblUniqueName)
        Me.Panel3.Controls.Add(Me.btnOK)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 1003)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(1106, 82)
        Me.Panel3.TabIndex = 22
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(987, 27)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(109, 43)
        Me.btnCancel.TabIndex = 21
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblUniqueName
        '
        Me.lblUniqueName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUniqueName.AutoSize = True
        Me.lblUniqueName.Location = New System.Drawing.Point(8, 12)
        Me.lblUniqueName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblUniqueName.Name = "lblUniqueName"
        Me.lblUniqueName.Size = New System.Drawing.Size(338, 20)
        Me.lblUniqueName.TabIndex = 20
        Me.lblUniqueName.Text = "Οι τιμές του πεδίου όνομα δεν είναι μοναδικές"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(872, 27)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(109, 43)
        Me.btnOK.TabIndex = 20
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.ckbAutoNumber)
        Me.Panel2.Controls.Add(Me.cmbFieldName)
        Me.Panel2.Controls.Add(Me.cmbFieldCode)
        Me.Panel2.Controls.Add(Me.cmbFieldZ)
        Me.Panel2.Controls.Add(Me.lblFieldName)
        Me.Panel2.Controls.Add(Me.lblFieldCode)
        Me.Panel2.Controls.Add(Me.lblFieldZ)
        Me.Panel2.Controls.Add(Me.cmbFieldY)
        Me.Panel2.Controls.Add(Me.cmbFieldX)
        Me.Panel2.Controls.Add(Me.lblFieldY)
        Me.Panel2.Controls.Add(Me.lblFieldX)
        Me.Panel2.Controls.Add(Me.txbDefaultZ)
        Me.Panel2.Controls.Add(Me.txbDefaultCode)
        Me.Panel2.Controls.Add(Me.lblDefaultZ)
        Me.Panel2.Controls.Add(Me.lblDefaultCode)
        Me.Panel2.Controls.Add(Me.ckbHeader)
        Me.Panel2.Controls.Add(Me.txbUserDefinedDelimeter)
        Me.Panel2.Controls.Add(Me.cmbDelimeter)
        Me.Panel2.Controls.Add(Me.lblDelimeter)
        Me.Panel2.Controls.Add(Me.nudLinesToOmit)
        Me.Panel2.Controls.Add(Me.lblRowToOmmit)
        Me.Panel2.Location = New System.Drawing.Point(12, 111)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1083, 348)
        Me.Panel2.TabIndex = 17
        '
        'ckbAutoNumber
        '
        Me.ckbAutoNumber.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ckbAutoNumber.AutoSize = True
        Me.ckbAutoNumber.Location = New System.Drawing.Point(811, 142)
        Me.ckbAutoNumber.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ckbAutoNumber.Name = "ckbAutoNumber"
        Me.ckbAutoNumber.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ckbAutoNumber.Size = New System.Drawing.Size(182, 24)
        Me.ckbAutoNumber.TabIndex = 10
        Me.ckbAutoNumber.Text = "Αυτόματη Αρίθμηση"
        Me.ckbAutoNumber.UseVisualStyleBackColor = True
        '
        'cmbFieldName
        '
        Me.cmbFieldName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbFieldName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFieldName.FormattingEnabled = True
        Me.cmbFieldName.Location = New System.Drawing.Point(146, 142)
        Me.cmbFieldName.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmbFieldName.Name = "cmbFieldName"
        Me.cmbFieldName.Size = New System.Drawing.Size(630, 28)
        Me.cmbFieldName.TabIndex = 5
        '
        'cmbFieldCode
        '
        Me.cmbFieldCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbFieldCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFieldCode.FormattingEnabled = True
        Me.cmbFieldCode.Location = New System.Drawing.Point(146, 298)
        Me.cmbFieldCode.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmbFieldCode.Name = "cmbFieldCode"
        Me.cmbFieldCode.Size = New System.Drawing.Size(630, 28)
        Me.cmbFieldCode.TabIndex = 9
        '
        'cmbFieldZ
        '
        Me.cmbFieldZ.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbFieldZ.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFieldZ.FormattingEnabled = True
        Me.cmbFieldZ.Location = New System.Drawing.Point(146, 258)
        Me.cmbFieldZ.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmbFieldZ.Name = "cmbFieldZ"
        Me.cmbFieldZ.Size = New System.Drawing.Size(630, 28)
        Me.cmbFieldZ.TabIndex = 8
        '
        'lblFieldName
        '
        Me.lblFieldName.AutoSize = True
        Me.lblFieldName.Location = New System.Drawing.Point(4, 145)
        Me.lblFieldName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFieldName.Name = "lblFieldName"
        Me.lblFieldName.Size = New System.Drawing.Size(128, 20)
        Me.lblFieldName.TabIndex = 17
        Me.lblFieldName.Text = "Πεδίο Ονόματος"
        '
        'lblFieldCode
        '
        Me.lblFieldCode.AutoSize = True
        Me.lblFieldCode.Location = New System.Drawing.Point(4, 303)
        Me.lblFieldCode.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFieldCode.Name = "lblFieldCode"
        Me.lblFieldCode.Size = New System.Drawing.Size(113, 20)
        Me.lblFieldCode.TabIndex = 16
        Me.lblFieldCode.Text = "Πεδίο Κωδικού"
        '
        'lblFieldZ
        '
        Me.lblFieldZ.AutoSize = True
        Me.lblFieldZ.Location = New System.Drawing.Point(4, 263)
        Me.lblFieldZ.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFieldZ.Name = "lblFieldZ"
        Me.lblFieldZ.Size = New System.Drawing.Size(65, 20)
        Me.lblFieldZ.TabIndex = 15
        Me.lblFieldZ.Text = "Πεδίο Z"
        '
        'cmbFieldY
        '
        Me.cmbFieldY.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbFieldY.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFieldY.FormattingEnabled = True
        Me.cmbFieldY.Location = New System.Drawing.Point(146, 218)
        Me.cmbFieldY.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmbFieldY.Name = "cmbFieldY"
        Me.cmbFieldY.Size = New System.Drawing.Size(920, 28)
        Me.cmbFieldY.TabIndex = 7
        '
        'cmbFieldX
        '
        Me.cmbFieldX.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbFieldX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFieldX.FormattingEnabled = True
        Me.cmbFieldX.Location = New System.Drawing.Point(144, 180)
        Me.cmbFieldX.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmbFieldX.Name = "cmbFieldX"
        Me.cmbFieldX.Size = New System.Drawing.Size(922, 28)
        Me.cmbFieldX.TabIndex = 6
        '
        'lblFieldY
        '
        Me.lblFieldY.AutoSize = True
        Me.lblFieldY.Location = New System.Drawing.Point(3, 223)
        Me.lblFieldY.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFieldY.Name = "lblFieldY"
        Me.lblFieldY.Size = New System.Drawing.Size(66, 20)
        Me.lblFieldY.TabIndex = 12
        Me.lblFieldY.Text = "Πεδίο Υ"
        '
        'lblFieldX
        '
        Me.lblFieldX.AutoSize = True
        Me.lblFieldX.Location = New System.Drawing.Point(4, 183)
        Me.lblFieldX.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFieldX.Name = "lblFieldX"
        Me.lblFieldX.Size = New System.Drawing.Size(66, 20)
        Me.lblFieldX.TabIndex = 11
        Me.lblFieldX.Text = "Πεδίο Χ"
        '
        'txbDefaultZ
        '
        Me.txbDefaultZ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbDefaultZ.Location = New System.Drawing.Point(1004, 257)
        Me.txbDefaultZ.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txbDefaultZ.Name = "txbDefaultZ"
        Me.txbDefaultZ.Size = New System.Drawing.Size(62, 26)
        Me.txbDefaultZ.TabIndex = 11
        '
        'txbDefaultCode
        '
        Me.txbDefaultCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbDefaultCode.Location = New System.Drawing.Point(1004, 300)
        Me.txbDefaultCode.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txbDefaultCode.Name = "txbDefaultCode"
        Me.txbDefaultCode.Size = New System.Drawing.Size(62, 26)
        Me.txbDefaultCode.TabIndex = 12
        '
        'lblDefaultZ
        '
        Me.lblDefaultZ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDefaultZ.AutoSize = True
        Me.lblDefaultZ.Location = New System.Drawing.Point(800, 262)
        Me.lblDefaultZ.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDefaultZ.Name = "lblDefaultZ"
        Me.lblDefaultZ.Size = New System.Drawing.Size(131, 20)
        Me.lblDefaultZ.TabIndex = 8
        Me.lblDefaultZ.Text = "Προεπιλεγμένο Ζ"
        '
        'lblDefaultCode
        '
        Me.lblDefaultCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDefaultCode.AutoSize = True
        Me.lblDefaultCode.Location = New System.Drawing.Point(800, 303)
        Me.lblDefaultCode.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDefaultCode.Name = "lblDefaultCode"
        Me.lblDefaultCode.Size = New System.Drawing.Size(186, 20)
        Me.lblDefaultCode.TabIndex = 7
        Me.lblDefaultCode.Text = "Προεπιλεγμένος κωδικός"
        '
        'ckbHeader
        '
        Me.ckbHeader.AutoSize = True
        Me.ckbHeader.Location = New System.Drawing.Point(9, 18)
        Me.ckbHeader.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ckbHeader.Name = "ckbHeader"
        Me.ckbHeader.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ckbHeader.Size = New System.Drawing.Size(357, 24)
        Me.ckbHeader.TabIndex = 0
        Me.ckbHeader.Text = "Χρήση της πρώτης γραμμής ως επικεφαλίδας"
        Me.ckbHeader.UseVisualStyleBackColor = True
        '
        'txbUserDefinedDelimeter
        '
        Me.txbUserDefinedDelimeter.Location = New System.Drawing.Point(351, 65)
        Me.txbUserDefinedDelimeter.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txbUserDefinedDelimeter.Name = "txbUserDefinedDelimeter"
        Me.txbUserDefinedDelimeter.Size = New System.Drawing.Size(148, 26)
        Me.txbUserDefinedDelimeter.TabIndex = 4
        Me.txbUserDefinedDelimeter.Visible = False
        '
        'cmbDelimeter
        '
        Me.cmbDelimeter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDelimeter.FormattingEnabled = True
        Me.cmbDelimeter.Location = New System.Drawing.Point(146, 65)
        Me.cmbDelimeter.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmbDelimeter.Name = "cmbDelimeter"
        Me.cmbDelimeter.Size = New System.Drawing.Size(180, 28)
        Me.cmbDelimeter.TabIndex = 3
        '
        'lblDelimeter
        '
        Me.lblDelimeter.AutoSize = True
        Me.lblDelimeter.Location = New System.Drawing.Point(4, 69)
        Me.lblDelimeter.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDelimeter.Name = "lblDelimeter"
        Me.lblDelimeter.Size = New System.Drawing.Size(140, 20)
        Me.lblDelimeter.TabIndex = 14
        Me.lblDelimeter.Text = "Επιλογή Οριοθέτη"
        '
        'nudLinesToOmit
        '
        Me.nudLinesToOmit.Location = New System.Drawing.Point(711, 17)
        Me.nudLinesToOmit.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.nudLinesToOmit.Name = "nudLinesToOmit"
        Me.nudLinesToOmit.Size = New System.Drawing.Size(68, 26)
        Me.nudLinesToOmit.TabIndex = 2
        '
        'lblRowToOmmit
        '
        Me.lblRowToOmmit.AutoSize = True
        Me.lblRowToOmmit.Location = New System.Drawing.Point(429, 20)
        Me.lblRowToOmmit.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblRowToOmmit.Name = "lblRowToOmmit"
        Me.lblRowToOmmit.Size = New System.Drawing.Size(256, 20)
        Me.lblRowToOmmit.TabIndex = 1
        Me.lblRowToOmmit.Text = "Αριθμός γραμμών προς παράβλεψη"
        '
        'lblMessage
        '
        Me.lblMessage.AutoSize = True
        Me.lblMessage.Location = New System.Drawing.Point(13, 77)
        Me.lblMessage.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(290, 20)
        Me.lblMessage.TabIndex = 18
        Me.lblMessage.Text = "Παρακαλώ επιλέξτε ένα αρχείο εισόδου"
        '
        'txbFileName
        '
        Me.txbFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbFileName.Location = New System.Drawing.Point(141, 15)
        Me.txbFileName.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txbFileName.Name = "txbFileName"
        Me.txbFileName.Size = New System.Drawing.Size(784, 26)
        Me.txbFileName.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.btnBrowseFile)
        Me.Panel1.Controls.Add(Me.txbFileName)
        Me.Panel1.Controls.Add(Me.lblFileName)
        Me.Panel1.Location = New System.Drawing.Point(12, 14)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel1.MinimumSize = New System.Drawing.Size(0, 58)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1083, 58)
        Me.Panel1.TabIndex = 16
        '
        'btnBrowseFile
        '
        Me.btnBrowseFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowseFile.Location = New System.Drawing.Point(936, 12)
        Me.btnBrowseFile.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnBrowseFile.Name = "btnBrowseFile"
        Me.btnBrowseFile.Size = New System.Drawing.Size(129, 35)
        Me.btnBrowseFile.TabIndex = 1
        Me.btnBrowseFile.Text = "Περιήγηση"
        Me.btnBrowseFile.UseVisualStyleBackColor = True
        '
        'lblFileName
        '
        Me.lblFileName.AutoSize = True
        Me.lblFileName.Location = New System.Drawing.Point(4, 20)
        Me.lblFileName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFileName.Name = "lblFileName"
        Me.lblFileName.Size = New System.Drawing.Size(117, 20)
        Me.lblFileName.TabIndex = 0
        Me.lblFileName.Text = "Όνομα Αρχείου"
        '
        'gridPrimary
        '
        Me.gridPrimary.AllowUserToAddRows = False
        Me.gridPrimary.AllowUserToDeleteRows = False
        Me.gridPrimary.AllowUserToResizeRows = False
        Me.gridPrimary.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridPrimary.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridPrimary.Location = New System.Drawing.Point(12, 469)
        Me.gridPrimary.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridPrimary.Name = "gridPrimary"
        Me.gridPrimary.ReadOnly = True
        Me.gridPrimary.RowHeadersWidth = 62
        Me.gridPrimary.Size = New System.Drawing.Size(1083, 197)
        Me.gridPrimary.TabIndex = 19
        Me.gridPrimary.TabStop = False
        '
        'gridSecondary
        '
        Me.gridSecondary.AllowUserToAddRows = False
        Me.gridSecondary.AllowUserToDeleteRows = False
        Me.gridSecondary.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridSecondary.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridSecondary.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.gridSecondaryColName, Me.gridSecondaryColX, Me.gridSecondaryColY, Me.gridSecondaryColZ, Me.gridSecondaryColCode})
        Me.gridSecondary.Location = New System.Drawing.Point(12, 676)
        Me.gridSecondary.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gridSecondary.Name = "gridSecondary"
        Me.gridSecondary.ReadOnly = True
        Me.gridSecondary.RowHeadersWidth = 62
        Me.gridSecondary.Size = New System.Drawing.Size(1088, 297)
        Me.gridSecondary.TabIndex = 21
        Me.gridSecondary.TabStop = False
        '
        'gridSecondaryColName
        '
        Me.gridSecondaryColName.HeaderText = "Όνομα"
        Me.gridSecondaryColName.MinimumWidth = 8
        Me.gridSecondaryColName.Name = "gridSecondaryColName"
        Me.gridSecondaryColName.ReadOnly = True
        Me.gridSecondaryColName.Width = 150
        '
        'gridSecondaryColX
        '
        Me.gridSecondaryColX.HeaderText = "Χ"
        Me.gridSecondaryColX.MinimumWidth = 8
        Me.gridSecondaryColX.Name = "gridSecondaryColX"
        Me.gridSecondaryColX.ReadOnly = True
        Me.gridSecondaryColX.Width = 150
        '
        'gridSecondaryColY
        '
        Me.gridSecondaryColY.HeaderText = "Y"
        Me.gridSecondaryColY.MinimumWidth = 8
        Me.gridSecondaryColY.Name = "gridSecondaryColY"
        Me.gridSecondaryColY.ReadOnly = True
        Me.gridSecondaryColY.Width = 150
        '
        'gridSecondaryColZ
        '
        Me.gridSecondaryColZ.HeaderText = "Z"
        Me.gridSecondaryColZ.MinimumWidth = 8
        Me.gridSecondaryColZ.Name = "gridSecondaryColZ"
        Me.gridSecondaryColZ.ReadOnly = True
        Me.gridSecondaryColZ.Width = 150
        '
        'gridSecondaryColCode
        '
        Me.gridSecondaryColCode.HeaderText = "Κωδικός"
        Me.gridSecondaryColCode.MinimumWidth = 8
        Me.gridSecondaryColCode.Name = "gridSecondaryColCode"
        Me.gridSecondaryColCode.ReadOnly = True
        Me.gridSecondaryColCode.Width = 150
        '
        'Panel4
        '
        Me.Panel4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel4.Controls.Add(Me.Panel1)
        Me.Panel4.Controls.Add(Me.Panel2)
        Me.Panel4.Controls.Add(Me.gridSecondary)
        Me.Panel4.Controls.Add(Me.lblMessage)
        Me.Panel4.Controls.Add(Me.gridPrimary)
        Me.Panel4.Location = New System.Drawing.Point(0, 5)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(1106, 978)
        Me.Panel4.TabIndex = 23
        '
        'PointReaderDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1106, 1085)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel3)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PointReaderDialog"
        Me.Text = "Εισαγωγή Σημείων"
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.nudLinesToOmit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.gridPrimary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridSecondary, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ckbAutoNumber As System.Windows.Forms.CheckBox
    Friend WithEvents cmbFieldName As System.Windows.Forms.ComboBox
    Friend WithEvents cmbFieldCode As System.Windows.Forms.ComboBox
    Friend WithEvents cmbFieldZ As System.Windows.Forms.ComboBox
    Friend WithEvents lblFieldName As System.Windows.Forms.Label
    Friend WithEvents lblFieldCode As System.Windows.Forms.Label
    Friend WithEvents lblFieldZ As System.Windows.Forms.Label
    Friend WithEvents cmbFieldY As System.Windows.Forms.ComboBox
    Friend WithEvents cmbFieldX As System.Windows.Forms.ComboBox
    Friend WithEvents lblFieldY As System.Windows.Forms.Label
    Friend WithEvents lblFieldX As System.Windows.Forms.Label
    Friend WithEvents txbDefaultZ As System.Windows.Forms.TextBox
    Friend WithEvents txbDefaultCode As System.Windows.Forms.TextBox
    Friend WithEvents lblDefaultZ As System.Windows.Forms.Label
    Friend WithEvents lblDefaultCode As System.Windows.Forms.Label
    Friend WithEvents ckbHeader As System.Windows.Forms.CheckBox
    Friend WithEvents txbUserDefinedDelimeter As System.Windows.Forms.TextBox
    Friend WithEvents cmbDelimeter As System.Windows.Forms.ComboBox
    Friend WithEvents lblDelimeter As System.Windows.Forms.Label
    Friend WithEvents nudLinesToOmit As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblRowToOmmit As System.Windows.Forms.Label
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents txbFileName As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnBrowseFile As System.Windows.Forms.Button
    Friend WithEvents lblFileName As System.Windows.Forms.Label
    Friend WithEvents gridPrimary As System.Windows.Forms.DataGridView
    Friend WithEvents gridSecondary As System.Windows.Forms.DataGridView
    Friend WithEvents gridSecondaryColName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gridSecondaryColX As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gridSecondaryColY As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gridSecondaryColZ As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gridSecondaryColCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblUniqueName As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
