Imports WRDB.Controls

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCalcAggregate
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCalcAggregate))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnCalc = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnLoad = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.lnkReset = New System.Windows.Forms.LinkLabel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tpSegments = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.dgSegments = New System.Windows.Forms.DataGridView()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.cboWeightingVar = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnSegments = New System.Windows.Forms.Button()
        Me.txtSegments = New System.Windows.Forms.TextBox()
        Me.tpVariables = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnVariables = New System.Windows.Forms.Button()
        Me.txtVariables = New System.Windows.Forms.TextBox()
        Me.tblTemporal = New System.Windows.Forms.TableLayoutPanel()
        Me.cboDay1 = New System.Windows.Forms.ComboBox()
        Me.cboMonth1 = New System.Windows.Forms.ComboBox()
        Me.lblDate1 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cboAggregation = New System.Windows.Forms.ComboBox()
        Me.lblAssignedDateTime = New System.Windows.Forms.Label()
        Me.cboAssignedDateTime = New System.Windows.Forms.ComboBox()
        Me.lblDate2 = New System.Windows.Forms.Label()
        Me.cboMonth2 = New System.Windows.Forms.ComboBox()
        Me.cboDay2 = New System.Windows.Forms.ComboBox()
        Me.dgVariables = New System.Windows.Forms.DataGridView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lnkHelp = New System.Windows.Forms.LinkLabel()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.tpSegments.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        CType(Me.dgSegments, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.tpVariables.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel7.SuspendLayout()
        Me.tblTemporal.SuspendLayout()
        CType(Me.dgVariables, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 5
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.btnCalc, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 4, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnLoad, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnSave, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lnkReset, 2, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 433)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(665, 33)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'btnCalc
        '
        Me.btnCalc.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.HelpProvider1.SetHelpString(Me.btnCalc, "Click this to begin the data extraction")
        Me.btnCalc.Location = New System.Drawing.Point(500, 3)
        Me.btnCalc.Name = "btnCalc"
        Me.HelpProvider1.SetShowHelp(Me.btnCalc, True)
        Me.btnCalc.Size = New System.Drawing.Size(78, 27)
        Me.btnCalc.TabIndex = 2
        Me.btnCalc.Text = "&Extract..."
        Me.btnCalc.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(584, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(78, 27)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnLoad
        '
        Me.btnLoad.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.HelpProvider1.SetHelpString(Me.btnLoad, "Load a previously save set of configuration settings. These are stored in the fil" & _
        "e %AppData%\Welneria Engineering\FenreTia\FenreTia.ini.")
        Me.btnLoad.Location = New System.Drawing.Point(3, 3)
        Me.btnLoad.Name = "btnLoad"
        Me.HelpProvider1.SetShowHelp(Me.btnLoad, True)
        Me.btnLoad.Size = New System.Drawing.Size(78, 27)
        Me.btnLoad.TabIndex = 0
        Me.btnLoad.Text = "&Load..."
        Me.btnLoad.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.HelpProvider1.SetHelpString(Me.btnSave, "Save the current aggregations settings to a named set that can be used later.")
        Me.btnSave.Location = New System.Drawing.Point(87, 3)
        Me.btnSave.Name = "btnSave"
        Me.HelpProvider1.SetShowHelp(Me.btnSave, True)
        Me.btnSave.Size = New System.Drawing.Size(78, 27)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "&Save..."
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'lnkReset
        '
        Me.lnkReset.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lnkReset.AutoSize = True
        Me.HelpProvider1.SetHelpString(Me.lnkReset, "Clear all entries and reset the form to default values.")
        Me.lnkReset.Location = New System.Drawing.Point(171, 9)
        Me.lnkReset.Name = "lnkReset"
        Me.HelpProvider1.SetShowHelp(Me.lnkReset, True)
        Me.lnkReset.Size = New System.Drawing.Size(64, 15)
        Me.lnkReset.TabIndex = 4
        Me.lnkReset.TabStop = True
        Me.lnkReset.Text = "Reset form"
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.tpSegments)
        Me.TabControl1.Controls.Add(Me.tpVariables)
        Me.HelpProvider1.SetHelpString(Me.TabControl1, "Use tab to configure aggregation settings for both segments and variables")
        Me.TabControl1.Location = New System.Drawing.Point(3, 18)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.HelpProvider1.SetShowHelp(Me.TabControl1, True)
        Me.TabControl1.Size = New System.Drawing.Size(665, 409)
        Me.TabControl1.TabIndex = 1
        '
        'tpSegments
        '
        Me.tpSegments.Controls.Add(Me.TableLayoutPanel4)
        Me.tpSegments.Location = New System.Drawing.Point(4, 24)
        Me.tpSegments.Name = "tpSegments"
        Me.tpSegments.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSegments.Size = New System.Drawing.Size(657, 381)
        Me.tpSegments.TabIndex = 2
        Me.tpSegments.Text = "Spatial"
        Me.tpSegments.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 1
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.dgSegments, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.TableLayoutPanel5, 0, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.TableLayoutPanel6, 0, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 3
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(651, 375)
        Me.TableLayoutPanel4.TabIndex = 0
        '
        'dgSegments
        '
        Me.dgSegments.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgSegments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgSegments.Location = New System.Drawing.Point(3, 32)
        Me.dgSegments.Name = "dgSegments"
        Me.dgSegments.Size = New System.Drawing.Size(645, 305)
        Me.dgSegments.TabIndex = 0
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.AutoSize = True
        Me.TableLayoutPanel5.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel5.ColumnCount = 2
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel5.Controls.Add(Me.cboWeightingVar, 1, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.Label2, 0, 0)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(3, 343)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 1
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(645, 29)
        Me.TableLayoutPanel5.TabIndex = 1
        '
        'cboWeightingVar
        '
        Me.cboWeightingVar.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboWeightingVar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWeightingVar.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboWeightingVar.FormattingEnabled = True
        Me.HelpProvider1.SetHelpString(Me.cboWeightingVar, "If any variables use Weighting Variable for the Aggregation Option, that variable " & _
        "should be selected here")
        Me.cboWeightingVar.Location = New System.Drawing.Point(118, 3)
        Me.cboWeightingVar.MaxDropDownItems = 12
        Me.cboWeightingVar.Name = "cboWeightingVar"
        Me.HelpProvider1.SetShowHelp(Me.cboWeightingVar, True)
        Me.cboWeightingVar.Size = New System.Drawing.Size(524, 23)
        Me.cboWeightingVar.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(3, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(109, 15)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "&Weighting Variable:"
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel6.AutoSize = True
        Me.TableLayoutPanel6.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel6.ColumnCount = 2
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel6.Controls.Add(Me.btnSegments, 1, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.txtSegments, 0, 0)
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel6.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 1
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(651, 29)
        Me.TableLayoutPanel6.TabIndex = 0
        '
        'btnSegments
        '
        Me.btnSegments.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnSegments.AutoSize = True
        Me.btnSegments.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.HelpProvider1.SetHelpString(Me.btnSegments, "Display the advanced filter form.")
        Me.btnSegments.Image = My.Resources.Resources.Filter2HS
        Me.btnSegments.Location = New System.Drawing.Point(626, 3)
        Me.btnSegments.Name = "btnSegments"
        Me.HelpProvider1.SetShowHelp(Me.btnSegments, True)
        Me.btnSegments.Size = New System.Drawing.Size(22, 22)
        Me.btnSegments.TabIndex = 1
        Me.ToolTip2.SetToolTip(Me.btnSegments, "Advanced filter based on available metadata")
        Me.btnSegments.UseVisualStyleBackColor = True
        '
        'txtSegments
        '
        Me.txtSegments.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HelpProvider1.SetHelpString(Me.txtSegments, "Enter a segment name to automatically filter the table below")
        Me.txtSegments.Location = New System.Drawing.Point(3, 3)
        Me.txtSegments.Name = "txtSegments"
        Me.HelpProvider1.SetShowHelp(Me.txtSegments, True)
        Me.txtSegments.Size = New System.Drawing.Size(617, 23)
        Me.txtSegments.TabIndex = 0
        Me.ToolTip2.SetToolTip(Me.txtSegments, "Simple filter based on name")
        '
        'tpVariables
        '
        Me.tpVariables.Controls.Add(Me.TableLayoutPanel2)
        Me.tpVariables.Location = New System.Drawing.Point(4, 24)
        Me.tpVariables.Margin = New System.Windows.Forms.Padding(0)
        Me.tpVariables.Name = "tpVariables"
        Me.tpVariables.Size = New System.Drawing.Size(657, 381)
        Me.tpVariables.TabIndex = 1
        Me.tpVariables.Text = "Variables"
        Me.tpVariables.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel7, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.tblTemporal, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.dgVariables, 0, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(657, 381)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'TableLayoutPanel7
        '
        Me.TableLayoutPanel7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel7.AutoSize = True
        Me.TableLayoutPanel7.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel7.ColumnCount = 2
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel7.Controls.Add(Me.btnVariables, 1, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.txtVariables, 0, 0)
        Me.TableLayoutPanel7.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel7.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.TableLayoutPanel7.RowCount = 1
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel7.Size = New System.Drawing.Size(657, 29)
        Me.TableLayoutPanel7.TabIndex = 2
        '
        'btnVariables
        '
        Me.btnVariables.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnVariables.AutoSize = True
        Me.btnVariables.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.HelpProvider1.SetHelpString(Me.btnVariables, "Display the advanced filter form.")
        Me.btnVariables.Image = My.Resources.Resources.Filter2HS
        Me.btnVariables.Location = New System.Drawing.Point(632, 3)
        Me.btnVariables.Name = "btnVariables"
        Me.HelpProvider1.SetShowHelp(Me.btnVariables, True)
        Me.btnVariables.Size = New System.Drawing.Size(22, 22)
        Me.btnVariables.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.btnVariables, "Advanced filter based on available metadata")
        Me.btnVariables.UseVisualStyleBackColor = True
        '
        'txtVariables
        '
        Me.txtVariables.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HelpProvider1.SetHelpString(Me.txtVariables, "Enter a variable name to automatically filter the table below")
        Me.txtVariables.Location = New System.Drawing.Point(3, 3)
        Me.txtVariables.Name = "txtVariables"
        Me.HelpProvider1.SetShowHelp(Me.txtVariables, True)
        Me.txtVariables.Size = New System.Drawing.Size(623, 23)
        Me.txtVariables.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.txtVariables, "Simple filter based on name")
        '
        'tblTemporal
        '
        Me.tblTemporal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tblTemporal.AutoSize = True
        Me.tblTemporal.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblTemporal.ColumnCount = 3
        Me.tblTemporal.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblTemporal.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblTemporal.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblTemporal.Controls.Add(Me.cboDay1, 2, 1)
        Me.tblTemporal.Controls.Add(Me.cboMonth1, 1, 1)
        Me.tblTemporal.Controls.Add(Me.lblDate1, 0, 1)
        Me.tblTemporal.Controls.Add(Me.Label6, 0, 0)
        Me.tblTemporal.Controls.Add(Me.cboAggregation, 1, 0)
        Me.tblTemporal.Controls.Add(Me.lblAssignedDateTime, 0, 3)
        Me.tblTemporal.Controls.Add(Me.cboAssignedDateTime, 1, 3)
        Me.tblTemporal.Controls.Add(Me.lblDate2, 0, 2)
        Me.tblTemporal.Controls.Add(Me.cboMonth2, 1, 2)
        Me.tblTemporal.Controls.Add(Me.cboDay2, 2, 2)
        Me.tblTemporal.Location = New System.Drawing.Point(3, 262)
        Me.tblTemporal.Name = "tblTemporal"
        Me.tblTemporal.RowCount = 4
        Me.tblTemporal.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblTemporal.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblTemporal.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblTemporal.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblTemporal.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 23.0!))
        Me.tblTemporal.Size = New System.Drawing.Size(651, 116)
        Me.tblTemporal.TabIndex = 1
        '
        'cboDay1
        '
        Me.cboDay1.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDay1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDay1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDay1.FormattingEnabled = True
        Me.HelpProvider1.SetHelpString(Me.cboDay1, "If the aggregation period is Growing Season, enter the beginning date here.")
        Me.cboDay1.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", _
                "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30", "31"})
        Me.cboDay1.Location = New System.Drawing.Point(503, 32)
        Me.cboDay1.MaxDropDownItems = 31
        Me.cboDay1.Name = "cboDay1"
        Me.HelpProvider1.SetShowHelp(Me.cboDay1, True)
        Me.cboDay1.Size = New System.Drawing.Size(145, 23)
        Me.cboDay1.TabIndex = 4
        Me.cboDay1.Visible = False
        '
        'cboMonth1
        '
        Me.cboMonth1.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboMonth1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMonth1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboMonth1.FormattingEnabled = True
        Me.HelpProvider1.SetHelpString(Me.cboMonth1, "If the aggregation period is Growing Season, enter the beginning date here.")
        Me.cboMonth1.Items.AddRange(New Object() {"January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December"})
        Me.cboMonth1.Location = New System.Drawing.Point(126, 32)
        Me.cboMonth1.MaxDropDownItems = 12
        Me.cboMonth1.Name = "cboMonth1"
        Me.HelpProvider1.SetShowHelp(Me.cboMonth1, True)
        Me.cboMonth1.Size = New System.Drawing.Size(371, 23)
        Me.cboMonth1.TabIndex = 3
        Me.cboMonth1.Visible = False
        '
        'lblDate1
        '
        Me.lblDate1.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblDate1.AutoSize = True
        Me.lblDate1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDate1.Location = New System.Drawing.Point(42, 36)
        Me.lblDate1.Name = "lblDate1"
        Me.lblDate1.Size = New System.Drawing.Size(78, 15)
        Me.lblDate1.TabIndex = 2
        Me.lblDate1.Text = "&Starting Date:"
        Me.lblDate1.Visible = False
        '
        'Label6
        '
        Me.Label6.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(3, 7)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(113, 15)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "&Aggregation period:"
        '
        'cboAggregation
        '
        Me.cboAggregation.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tblTemporal.SetColumnSpan(Me.cboAggregation, 2)
        Me.cboAggregation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAggregation.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboAggregation.FormattingEnabled = True
        Me.HelpProvider1.SetHelpString(Me.cboAggregation, resources.GetString("cboAggregation.HelpString"))
        Me.cboAggregation.Items.AddRange(New Object() {"None", "Hours", "Days", "Weeks", "Months", "Calendar Years", "Water Years", "Climatic Years", "Growing Season"})
        Me.cboAggregation.Location = New System.Drawing.Point(126, 3)
        Me.cboAggregation.MaxDropDownItems = 12
        Me.cboAggregation.Name = "cboAggregation"
        Me.HelpProvider1.SetShowHelp(Me.cboAggregation, True)
        Me.cboAggregation.Size = New System.Drawing.Size(522, 23)
        Me.cboAggregation.TabIndex = 1
        '
        'lblAssignedDateTime
        '
        Me.lblAssignedDateTime.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblAssignedDateTime.AutoSize = True
        Me.lblAssignedDateTime.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAssignedDateTime.Location = New System.Drawing.Point(3, 94)
        Me.lblAssignedDateTime.Name = "lblAssignedDateTime"
        Me.lblAssignedDateTime.Size = New System.Drawing.Size(117, 15)
        Me.lblAssignedDateTime.TabIndex = 8
        Me.lblAssignedDateTime.Text = "Assigned Date-&Time:"
        '
        'cboAssignedDateTime
        '
        Me.cboAssignedDateTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tblTemporal.SetColumnSpan(Me.cboAssignedDateTime, 2)
        Me.cboAssignedDateTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAssignedDateTime.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboAssignedDateTime.FormattingEnabled = True
        Me.HelpProvider1.SetHelpString(Me.cboAssignedDateTime, "This selection determines how date-time values will be assigned to the computed ag" & _
        "gregate values. Normally, summations are assigned at the end of the period and a" & _
        "verages at the middle of the period.")
        Me.cboAssignedDateTime.Items.AddRange(New Object() {"Beginning of aggregation period", "Middle of aggregation period", "End of aggregation period"})
        Me.cboAssignedDateTime.Location = New System.Drawing.Point(126, 90)
        Me.cboAssignedDateTime.Name = "cboAssignedDateTime"
        Me.HelpProvider1.SetShowHelp(Me.cboAssignedDateTime, True)
        Me.cboAssignedDateTime.Size = New System.Drawing.Size(522, 23)
        Me.cboAssignedDateTime.TabIndex = 9
        '
        'lblDate2
        '
        Me.lblDate2.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblDate2.AutoSize = True
        Me.lblDate2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDate2.Location = New System.Drawing.Point(46, 65)
        Me.lblDate2.Name = "lblDate2"
        Me.lblDate2.Size = New System.Drawing.Size(74, 15)
        Me.lblDate2.TabIndex = 5
        Me.lblDate2.Text = "&Ending Date:"
        Me.lblDate2.Visible = False
        '
        'cboMonth2
        '
        Me.cboMonth2.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboMonth2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMonth2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboMonth2.FormattingEnabled = True
        Me.HelpProvider1.SetHelpString(Me.cboMonth2, "If the aggregation period is Growing Season, enter the ending date here.")
        Me.cboMonth2.Items.AddRange(New Object() {"January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December"})
        Me.cboMonth2.Location = New System.Drawing.Point(126, 61)
        Me.cboMonth2.MaxDropDownItems = 12
        Me.cboMonth2.Name = "cboMonth2"
        Me.HelpProvider1.SetShowHelp(Me.cboMonth2, True)
        Me.cboMonth2.Size = New System.Drawing.Size(371, 23)
        Me.cboMonth2.TabIndex = 6
        Me.cboMonth2.Visible = False
        '
        'cboDay2
        '
        Me.cboDay2.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDay2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDay2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDay2.FormattingEnabled = True
        Me.HelpProvider1.SetHelpString(Me.cboDay2, "If the aggregation period is Growing Season, enter the ending date here.")
        Me.cboDay2.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", _
                "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30", "31"})
        Me.cboDay2.Location = New System.Drawing.Point(503, 61)
        Me.cboDay2.MaxDropDownItems = 31
        Me.cboDay2.Name = "cboDay2"
        Me.HelpProvider1.SetShowHelp(Me.cboDay2, True)
        Me.cboDay2.Size = New System.Drawing.Size(145, 23)
        Me.cboDay2.TabIndex = 7
        Me.cboDay2.Visible = False
        '
        'dgVariables
        '
        Me.dgVariables.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgVariables.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgVariables.Location = New System.Drawing.Point(3, 32)
        Me.dgVariables.Name = "dgVariables"
        Me.dgVariables.Size = New System.Drawing.Size(651, 224)
        Me.dgVariables.TabIndex = 0
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Fuchsia
        Me.ImageList1.Images.SetKeyName(0, "Find.bmp")
        Me.ImageList1.Images.SetKeyName(1, "Filter2.bmp")
        Me.ImageList1.Images.SetKeyName(2, "Relationships.bmp")
        Me.ImageList1.Images.SetKeyName(3, "Help.png")
        '
        'lnkHelp
        '
        Me.lnkHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkHelp.AutoSize = True
        Me.HelpProvider1.SetHelpString(Me.lnkHelp, "Show dialog with instructions on how to use this form")
        Me.lnkHelp.Location = New System.Drawing.Point(440, 0)
        Me.lnkHelp.Name = "lnkHelp"
        Me.HelpProvider1.SetShowHelp(Me.lnkHelp, True)
        Me.lnkHelp.Size = New System.Drawing.Size(228, 15)
        Me.lnkHelp.TabIndex = 0
        Me.lnkHelp.TabStop = True
        Me.lnkHelp.Text = "How do I use this form to aggregate data?"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.lnkHelp, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.TableLayoutPanel1, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.TabControl1, 0, 1)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 3
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(671, 469)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'frmCalcAggregate
        '
        Me.AcceptButton = Me.btnCalc
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(677, 475)
        Me.Controls.Add(Me.TableLayoutPanel3)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(537, 327)
        Me.Name = "frmCalcAggregate"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Aggregate Data"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.tpSegments.ResumeLayout(False)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        CType(Me.dgSegments, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel6.PerformLayout()
        Me.tpVariables.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.TableLayoutPanel7.ResumeLayout(False)
        Me.TableLayoutPanel7.PerformLayout()
        Me.tblTemporal.ResumeLayout(False)
        Me.tblTemporal.PerformLayout()
        CType(Me.dgVariables, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnCalc As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tpVariables As System.Windows.Forms.TabPage
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tpSegments As System.Windows.Forms.TabPage
    Friend WithEvents dgSegments As System.Windows.Forms.DataGridView
    Friend WithEvents dgVariables As System.Windows.Forms.DataGridView
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tblTemporal As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cboAggregation As System.Windows.Forms.ComboBox
    Friend WithEvents lblAssignedDateTime As System.Windows.Forms.Label
    Friend WithEvents cboAssignedDateTime As System.Windows.Forms.ComboBox
    Friend WithEvents cboDay1 As System.Windows.Forms.ComboBox
    Friend WithEvents cboMonth1 As System.Windows.Forms.ComboBox
    Friend WithEvents lblDate1 As System.Windows.Forms.Label
    Friend WithEvents lblDate2 As System.Windows.Forms.Label
    Friend WithEvents cboMonth2 As System.Windows.Forms.ComboBox
    Friend WithEvents cboDay2 As System.Windows.Forms.ComboBox
    Friend WithEvents btnLoad As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents lnkHelp As System.Windows.Forms.LinkLabel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cboWeightingVar As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnSegments As System.Windows.Forms.Button
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents txtSegments As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel7 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnVariables As System.Windows.Forms.Button
    Friend WithEvents txtVariables As System.Windows.Forms.TextBox
    Friend WithEvents lnkReset As System.Windows.Forms.LinkLabel
End Class
