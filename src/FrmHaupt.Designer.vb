<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmHaupt
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.CbxSensorsCounter = New System.Windows.Forms.ComboBox()
        Me.DGVPortsSettings = New System.Windows.Forms.DataGridView()
        Me.Port = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Index = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ValueType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.DGVMeasurementData = New System.Windows.Forms.DataGridView()
        Me.Value = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BtnSave = New System.Windows.Forms.Button()
        '
        'CbxSensorsCounter
        '
        Me.CbxSensorsCounter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxSensorsCounter.Location = New System.Drawing.Point(12, 12)
        Me.CbxSensorsCounter.Name = "CbxSensorsCounter"
        '
        'DGVPortsSettings
        '
        Me.DGVPortsSettings.AllowUserToAddRows = False
        Me.DGVPortsSettings.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Port, Me.Index, Me.ValueType})
        Me.DGVPortsSettings.Location = New System.Drawing.Point(12, 40)
        Me.DGVPortsSettings.Name = "DGVPortsSettings"
        Me.DGVPortsSettings.Size = New System.Drawing.Size(420, 300)
        Me.Port.HeaderText = "Port"
        Me.Port.Name = "Port"
        Me.Index.HeaderText = "Index"
        Me.Index.Name = "Index"
        Me.ValueType.HeaderText = "Werttyp"
        Me.ValueType.Name = "ValueType"
        '
        'DGVMeasurementData
        '
        Me.DGVMeasurementData.AllowUserToAddRows = False
        Me.DGVMeasurementData.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Value})
        Me.DGVMeasurementData.Location = New System.Drawing.Point(440, 40)
        Me.DGVMeasurementData.Name = "DGVMeasurementData"
        Me.DGVMeasurementData.Size = New System.Drawing.Size(200, 300)
        Me.Value.HeaderText = "Messwert"
        Me.Value.Name = "Value"
        Me.Value.ReadOnly = True
        '
        'BtnSave
        '
        Me.BtnSave.Location = New System.Drawing.Point(12, 350)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(100, 25)
        Me.BtnSave.Text = "Speichern"
        '
        'FrmHaupt
        '
        Me.ClientSize = New System.Drawing.Size(652, 387)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.CbxSensorsCounter, Me.DGVPortsSettings, Me.DGVMeasurementData, Me.BtnSave})
        Me.Name = "FrmHaupt"
        Me.Text = "BelveTia"
    End Sub

    Friend WithEvents CbxSensorsCounter As System.Windows.Forms.ComboBox
    Friend WithEvents DGVPortsSettings As System.Windows.Forms.DataGridView
    Friend WithEvents Port As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Index As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValueType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents DGVMeasurementData As System.Windows.Forms.DataGridView
    Friend WithEvents Value As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BtnSave As System.Windows.Forms.Button

End Class
