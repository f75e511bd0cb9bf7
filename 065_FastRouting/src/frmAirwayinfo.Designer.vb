<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAirwayInfo
    Inherits frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAirwayInfo))
        Me.cmbAwyId = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnDraw = New System.Windows.Forms.Button()
        Me.AirwayDataGridView = New System.Windows.Forms.DataGridView()
        Me.Id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.From = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.[To] = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FromFIR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToFIR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Min_FL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Min_FL_Reverse = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Max_Fl = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.OneWay = New System.Windows.Forms.DataGridViewImageColumn()
        Me.RADString = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataSet1 = New System.Data.DataSet()
        Me.AWYTable = New System.Data.DataTable()
        Me.IdDataColumn = New System.Data.DataColumn()
        Me.FromDataColumn = New System.Data.DataColumn()
        Me.ToDataColumn = New System.Data.DataColumn()
        Me.FromFIRDataColumn = New System.Data.DataColumn()
        Me.ToFIRDataColumn = New System.Data.DataColumn()
        Me.MinFLDataColumn = New System.Data.DataColumn()
        Me.MinFLReverseDataColumn = New System.Data.DataColumn()
        Me.MaxFLDataColumn = New System.Data.DataColumn()
        Me.OneWayDataColumn = New System.Data.DataColumn()
        Me.RADStringDataColumn = New System.Data.DataColumn()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabSegments = New System.Windows.Forms.TabPage()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.FromPtDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToPtDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MinDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MaxDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ValidFromDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ValidToDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.AirwayDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataSet1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AWYTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabSegments.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmbAwyId
        '
        Me.cmbAwyId.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cmbAwyId.Location = New System.Drawing.Point(144, 16)
        Me.cmbAwyId.Name = "cmbAwyId"
        Me.cmbAwyId.Size = New System.Drawing.Size(121, 21)
        Me.cmbAwyId.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 21)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Airway ID"
        '
        'btnDraw
        '
        Me.btnDraw.Location = New System.Drawing.Point(317, 17)
        Me.btnDraw.Name = "btnDraw"
        Me.btnDraw.Size = New System.Drawing.Size(75, 23)
        Me.btnDraw.TabIndex = 3
        Me.btnDraw.Text = "Draw"
        Me.btnDraw.UseVisualStyleBackColor = True
        '
        'AirwayDataGridView
        '
        Me.AirwayDataGridView.AllowUserToAddRows = False
        Me.AirwayDataGridView.AllowUserToDeleteRows = False
        Me.AirwayDataGridView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AirwayDataGridView.AutoGenerateColumns = False
        Me.AirwayDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.AirwayDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Id, Me.From, Me.[To], Me.FromFIR, Me.ToFIR, Me.Min_FL, Me.Min_FL_Reverse, Me.Max_Fl, Me.OneWay, Me.RADString})
        Me.AirwayDataGridView.DataMember = "AWYTable"
        Me.AirwayDataGridView.DataSource = Me.DataSet1
        Me.AirwayDataGridView.Location = New System.Drawing.Point(6, 6)
        Me.AirwayDataGridView.Name = "AirwayDataGridView"
        Me.AirwayDataGridView.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.AirwayDataGridView.RowHeadersVisible = False
        Me.AirwayDataGridView.Size = New System.Drawing.Size(651, 334)
        Me.AirwayDataGridView.TabIndex = 4
        '
        'Id
        '
        Me.Id.DataPropertyName = "Id"
        Me.Id.HeaderText = "Id"
        Me.Id.Name = "Id"
        Me.Id.ReadOnly = True
        Me.Id.Width = 70
        Me.Id.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'From
        '
        Me.From.DataPropertyName = "From"
        Me.From.HeaderText = "From"
        Me.From.Name = "From"
        Me.From.ReadOnly = True
        Me.From.Width = 80
        Me.From.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'To
        '
        Me.[To].DataPropertyName = "To"
        Me.[To].HeaderText = "To"
        Me.[To].Name = "To"
        Me.[To].ReadOnly = True
        Me.[To].Width = 80
        Me.[To].SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'FromFIR
        '
        Me.FromFIR.DataPropertyName = "FromFIR"
        Me.FromFIR.HeaderText = "FromFIR"
        Me.FromFIR.Name = "FromFIR"
        Me.FromFIR.ReadOnly = True
        Me.FromFIR.Width = 50
        Me.FromFIR.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ToFIR
        '
        Me.ToFIR.DataPropertyName = "ToFIR"
        Me.ToFIR.HeaderText = "ToFIR"
        Me.ToFIR.Name = "ToFIR"
        Me.ToFIR.ReadOnly = True
        Me.ToFIR.Width = 50
        Me.ToFIR.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Min_FL
        '
        Me.Min_FL.DataPropertyName = "MinFL"
        Me.Min_FL.HeaderText = "Min Alt/FL"
        Me.Min_FL.Name = "Min_FL"
        Me.Min_FL.ReadOnly = True
        Me.Min_FL.Width = 85
        Me.Min_FL.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Min_FL_Reverse
        '
        Me.Min_FL_Reverse.DataPropertyName = "MinFLReverse"
        Me.Min_FL_Reverse.HeaderText = "Min FL Rev"
        Me.Min_FL_Reverse.Name = "Min_FL_Reverse"
        Me.Min_FL_Reverse.ReadOnly = True
        Me.Min_FL_Reverse.Width = 80
        Me.Min_FL_Reverse.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Max_Fl
        '
        Me.Max_Fl.DataPropertyName = "MaxFL"
        Me.Max_Fl.HeaderText = "Max FL"
        Me.Max_Fl.Name = "Max_Fl"
        Me.Max_Fl.ReadOnly = True
        Me.Max_Fl.Width = 80
        Me.Max_Fl.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'OneWay
        '
        Me.OneWay.DataPropertyName = "OneWay"
        Me.OneWay.HeaderText = "OneWay"
        Me.OneWay.Image = CType(resources.GetObject("OneWay.Image"), System.Drawing.Image)
        Me.OneWay.Name = "OneWay"
        Me.OneWay.ReadOnly = True
        Me.OneWay.Width = 70
        Me.OneWay.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'RADString
        '
        Me.RADString.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.RADString.DataPropertyName = "RADString"
        Me.RADString.HeaderText = "RAD String"
        Me.RADString.Name = "RADString"
        Me.RADString.ReadOnly = True
        Me.RADString.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataSet1
        '
        Me.DataSet1.DataSetName = "NewDataSet"
        Me.DataSet1.Tables.AddRange(New System.Data.DataTable() {Me.AWYTable})
        '
        'AWYTable
        '
        Me.AWYTable.Columns.AddRange(New System.Data.DataColumn() {Me.IdDataColumn, Me.FromDataColumn, Me.ToDataColumn, Me.FromFIRDataColumn, Me.ToFIRDataColumn, Me.MinFLDataColumn, Me.MinFLReverseDataColumn, Me.MaxFLDataColumn, Me.OneWayDataColumn, Me.RADStringDataColumn})
        Me.AWYTable.TableName = "AWYTable"
        '
        'IdDataColumn
        '
        Me.IdDataColumn.ColumnName = "Id"
        Me.IdDataColumn.DefaultValue = """"""
        '
        'FromDataColumn
        '
        Me.FromDataColumn.ColumnName = "From"
        Me.FromDataColumn.DefaultValue = """"""
        '
        'ToDataColumn
        '
        Me.ToDataColumn.ColumnName = "To"
        Me.ToDataColumn.DefaultValue = """"""
        '
        'FromFIRDataColumn
        '
        Me.FromFIRDataColumn.Caption = "FromFIR"
        Me.FromFIRDataColumn.ColumnName = "FromFIR"
        '
        'ToFIRDataColumn
        '
        Me.ToFIRDataColumn.Caption = "ToFIR"
        Me.ToFIRDataColumn.ColumnName = "ToFIR"
        Me.ToFIRDataColumn.DefaultValue = """"""
        '
        'MinFLDataColumn
        '
        Me.MinFLDataColumn.Caption = "Min FL"
        Me.MinFLDataColumn.ColumnName = "MinFL"
        Me.MinFLDataColumn.DefaultValue = "0"
        '
        'MinFLReverseDataColumn
        '
        Me.MinFLReverseDataColumn.Caption = "Min FL Rev"
        Me.MinFLReverseDataColumn.ColumnName = "MinFLReverse"
        Me.MinFLReverseDataColumn.DefaultValue = "0"
        '
        'MaxFLDataColumn
        '
        Me.MaxFLDataColumn.Caption = "Max FL"
        Me.MaxFLDataColumn.ColumnName = "MaxFL"
        Me.MaxFLDataColumn.DefaultValue = """"""
        '
        'OneWayDataColumn
        '
        Me.OneWayDataColumn.ColumnName = "OneWay"
        Me.OneWayDataColumn.DataType = GetType(Byte())
        '
        'RADStringDataColumn
        '
        Me.RADStringDataColumn.Caption = "RAD String"
        Me.RADStringDataColumn.ColumnName = "RADString"
        Me.RADStringDataColumn.DefaultValue = """"""
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabSegments)
        Me.TabControl1.Location = New System.Drawing.Point(15, 46)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(671, 372)
        Me.TabControl1.TabIndex = 6
        '
        'TabSegments
        '
        Me.TabSegments.Controls.Add(Me.AirwayDataGridView)
        Me.TabSegments.Location = New System.Drawing.Point(4, 22)
        Me.TabSegments.Name = "TabSegments"
        Me.TabSegments.Padding = New System.Windows.Forms.Padding(3)
        Me.TabSegments.Size = New System.Drawing.Size(663, 346)
        Me.TabSegments.TabIndex = 0
        Me.TabSegments.Text = "Segments"
        Me.TabSegments.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(6, 6)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'FromPtDataGridViewTextBoxColumn
        '
        Me.FromPtDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.FromPtDataGridViewTextBoxColumn.DataPropertyName = "FromPt"
        Me.FromPtDataGridViewTextBoxColumn.HeaderText = "FromPt"
        Me.FromPtDataGridViewTextBoxColumn.Name = "FromPtDataGridViewTextBoxColumn"
        Me.FromPtDataGridViewTextBoxColumn.ReadOnly = True
        '
        'ToPtDataGridViewTextBoxColumn
        '
        Me.ToPtDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ToPtDataGridViewTextBoxColumn.DataPropertyName = "ToPt"
        Me.ToPtDataGridViewTextBoxColumn.HeaderText = "ToPt"
        Me.ToPtDataGridViewTextBoxColumn.Name = "ToPtDataGridViewTextBoxColumn"
        Me.ToPtDataGridViewTextBoxColumn.ReadOnly = True
        '
        'MinDataGridViewTextBoxColumn
        '
        Me.MinDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.MinDataGridViewTextBoxColumn.DataPropertyName = "Min"
        Me.MinDataGridViewTextBoxColumn.HeaderText = "Min"
        Me.MinDataGridViewTextBoxColumn.Name = "MinDataGridViewTextBoxColumn"
        Me.MinDataGridViewTextBoxColumn.ReadOnly = True
        '
        'MaxDataGridViewTextBoxColumn
        '
        Me.MaxDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.MaxDataGridViewTextBoxColumn.DataPropertyName = "Max"
        Me.MaxDataGridViewTextBoxColumn.HeaderText = "Max"
        Me.MaxDataGridViewTextBoxColumn.Name = "MaxDataGridViewTextBoxColumn"
        Me.MaxDataGridViewTextBoxColumn.ReadOnly = True
        '
        'ValidFromDataGridViewTextBoxColumn
        '
        Me.ValidFromDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ValidFromDataGridViewTextBoxColumn.DataPropertyName = "ValidFrom"
        Me.ValidFromDataGridViewTextBoxColumn.HeaderText = "ValidFrom"
        Me.ValidFromDataGridViewTextBoxColumn.Name = "ValidFromDataGridViewTextBoxColumn"
        Me.ValidFromDataGridViewTextBoxColumn.ReadOnly = True
        '
        'ValidToDataGridViewTextBoxColumn
        '
        Me.ValidToDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ValidToDataGridViewTextBoxColumn.DataPropertyName = "ValidTo"
        Me.ValidToDataGridViewTextBoxColumn.HeaderText = "ValidTo"
        Me.ValidToDataGridViewTextBoxColumn.Name = "ValidToDataGridViewTextBoxColumn"
        Me.ValidToDataGridViewTextBoxColumn.ReadOnly = True
        '
        'frmAirwayInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(705, 430)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.btnDraw)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmbAwyId)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmAirwayInfo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Airway information"
        CType(Me.AirwayDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataSet1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AWYTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabSegments.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmbAwyId As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnDraw As System.Windows.Forms.Button
    Friend WithEvents AirwayDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents DataSet1 As System.Data.DataSet
    Friend WithEvents AWYTable As System.Data.DataTable
    Friend WithEvents IdDataColumn As System.Data.DataColumn
    Friend WithEvents FromDataColumn As System.Data.DataColumn
    Friend WithEvents ToDataColumn As System.Data.DataColumn
    Friend WithEvents FromFIRDataColumn As System.Data.DataColumn
    Friend WithEvents ToFIRDataColumn As System.Data.DataColumn
    Friend WithEvents MinFLDataColumn As System.Data.DataColumn
    Friend WithEvents MinFLReverseDataColumn As System.Data.DataColumn
    Friend WithEvents MaxFLDataColumn As System.Data.DataColumn
    Friend WithEvents OneWayDataColumn As System.Data.DataColumn
    Friend WithEvents RADStringDataColumn As System.Data.DataColumn
    Friend WithEvents Id As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents From As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents [To] As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FromFIR As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ToFIR As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Min_FL As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Min_FL_Reverse As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Max_Fl As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents OneWay As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents RADString As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabSegments As System.Windows.Forms.TabPage
    Friend WithEvents FromPtDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ToPtDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MinDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MaxDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValidFromDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValidToDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
End Class
