<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWebConnect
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWebConnect))
        Me.ItemTemplate = New Microsoft.VisualBasic.PowerPacks.DataRepeaterItem()
        Me.txtKeywords = New System.Windows.Forms.TextBox()
        Me.grpSearchModels = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.rbUnitsBoth = New System.Windows.Forms.RadioButton()
        Me.rbUnitsMetric = New System.Windows.Forms.RadioButton()
        Me.rbUnitsImperial = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnInstallPackage = New System.Windows.Forms.Button()
        Me.btnCreatePackage = New System.Windows.Forms.Button()
        Me.lblUserInfo = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblSelectManufacturer = New System.Windows.Forms.Label()
        Me.cmbManufacturer = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblSearchKeywords = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.rdbAll = New System.Windows.Forms.RadioButton()
        Me.rdbLevel3 = New System.Windows.Forms.RadioButton()
        Me.rdbLevel1 = New System.Windows.Forms.RadioButton()
        Me.rdbLevel2 = New System.Windows.Forms.RadioButton()
        Me.lblSelectModelType = New System.Windows.Forms.Label()
        Me.pbar = New System.Windows.Forms.ProgressBar()
        Me.lstDownLoadList = New System.Windows.Forms.ListView()
        Me.contextMenuDownload = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.GoToModelEntryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteEntryFromListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblResultsInfo = New System.Windows.Forms.Label()
        Me.btnDownload = New System.Windows.Forms.Button()
        Me.DataRepeater1 = New Microsoft.VisualBasic.PowerPacks.DataRepeater()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btntsAdd = New System.Windows.Forms.ToolStripButton()
        Me.btntsViewNotes = New System.Windows.Forms.ToolStripButton()
        Me.lblModelID = New System.Windows.Forms.Label()
        Me.lblManufacturer = New System.Windows.Forms.Label()
        Me.lblUpdated = New System.Windows.Forms.Label()
        Me.lblNoOfItemsInfo = New System.Windows.Forms.Label()
        Me.lblUpdatedInfo = New System.Windows.Forms.Label()
        Me.lblUnitsInfo = New System.Windows.Forms.Label()
        Me.lblNoOfItems = New System.Windows.Forms.Label()
        Me.lblModelTypeInfo = New System.Windows.Forms.Label()
        Me.lblManufacturerInfo = New System.Windows.Forms.Label()
        Me.lblModelType = New System.Windows.Forms.Label()
        Me.lblUnits = New System.Windows.Forms.Label()
        Me.lblPath = New System.Windows.Forms.Label()
        Me.lblModelDescription = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.RectangleShape1 = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.DataSet1 = New System.Data.DataSet()
        Me.dtModels = New System.Data.DataTable()
        Me.ModelDescription = New System.Data.DataColumn()
        Me.DataColumn2 = New System.Data.DataColumn()
        Me.DataColumn3 = New System.Data.DataColumn()
        Me.DataColumn4 = New System.Data.DataColumn()
        Me.DataColumn5 = New System.Data.DataColumn()
        Me.DataColumn6 = New System.Data.DataColumn()
        Me.DataColumn7 = New System.Data.DataColumn()
        Me.DataColumn8 = New System.Data.DataColumn()
        Me.DataColumn9 = New System.Data.DataColumn()
        Me.DataColumn10 = New System.Data.DataColumn()
        Me.DataColumn11 = New System.Data.DataColumn()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker3 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker4 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker5 = New System.ComponentModel.BackgroundWorker()
        Me.grpSearchModels.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.contextMenuDownload.SuspendLayout()
        Me.DataRepeater1.ItemTemplate.SuspendLayout()
        Me.DataRepeater1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.DataSet1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtModels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ItemTemplate
        '
        Me.ItemTemplate.CausesValidation = False
        Me.ItemTemplate.ForeColor = System.Drawing.Color.MidnightBlue
        Me.ItemTemplate.Margin = New System.Windows.Forms.Padding(3, 3, 3, 20)
        Me.ItemTemplate.Padding = New System.Windows.Forms.Padding(0, 0, 0, 20)
        Me.ItemTemplate.Size = New System.Drawing.Size(824, 151)
        '
        'txtKeywords
        '
        Me.txtKeywords.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtKeywords.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtKeywords.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtKeywords.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKeywords.ForeColor = System.Drawing.SystemColors.MenuText
        Me.txtKeywords.Location = New System.Drawing.Point(203, 3)
        Me.txtKeywords.Name = "txtKeywords"
        Me.txtKeywords.Size = New System.Drawing.Size(329, 20)
        Me.txtKeywords.TabIndex = 2
        '
        'grpSearchModels
        '
        Me.grpSearchModels.Controls.Add(Me.TableLayoutPanel5)
        Me.grpSearchModels.Controls.Add(Me.btnInstallPackage)
        Me.grpSearchModels.Controls.Add(Me.btnCreatePackage)
        Me.grpSearchModels.Controls.Add(Me.lblUserInfo)
        Me.grpSearchModels.Controls.Add(Me.ProgressBar1)
        Me.grpSearchModels.Controls.Add(Me.PictureBox2)
        Me.grpSearchModels.Controls.Add(Me.btnBack)
        Me.grpSearchModels.Controls.Add(Me.TableLayoutPanel4)
        Me.grpSearchModels.Controls.Add(Me.TableLayoutPanel3)
        Me.grpSearchModels.Controls.Add(Me.TableLayoutPanel1)
        Me.grpSearchModels.Controls.Add(Me.pbar)
        Me.grpSearchModels.Controls.Add(Me.lstDownLoadList)
        Me.grpSearchModels.Controls.Add(Me.lblResultsInfo)
        Me.grpSearchModels.Controls.Add(Me.btnDownload)
        Me.grpSearchModels.Controls.Add(Me.DataRepeater1)
        Me.grpSearchModels.Controls.Add(Me.btnSearch)
        Me.grpSearchModels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSearchModels.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpSearchModels.ForeColor = System.Drawing.SystemColors.MenuText
        Me.grpSearchModels.Location = New System.Drawing.Point(10, 10)
        Me.grpSearchModels.Name = "grpSearchModels"
        Me.grpSearchModels.Size = New System.Drawing.Size(854, 644)
        Me.grpSearchModels.TabIndex = 11
        Me.grpSearchModels.TabStop = False
        Me.grpSearchModels.Text = "Search Building 3D Content"
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.AutoSize = True
        Me.TableLayoutPanel5.ColumnCount = 5
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel5.Controls.Add(Me.rbUnitsBoth, 1, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.rbUnitsMetric, 2, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.rbUnitsImperial, 3, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(6, 70)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 1
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(609, 30)
        Me.TableLayoutPanel5.TabIndex = 41
        '
        'rbUnitsBoth
        '
        Me.rbUnitsBoth.AutoSize = True
        Me.rbUnitsBoth.Checked = True
        Me.rbUnitsBoth.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbUnitsBoth.ForeColor = System.Drawing.SystemColors.MenuText
        Me.rbUnitsBoth.Location = New System.Drawing.Point(203, 3)
        Me.rbUnitsBoth.Name = "rbUnitsBoth"
        Me.rbUnitsBoth.Size = New System.Drawing.Size(47, 18)
        Me.rbUnitsBoth.TabIndex = 6
        Me.rbUnitsBoth.TabStop = True
        Me.rbUnitsBoth.Text = "Both"
        Me.rbUnitsBoth.UseVisualStyleBackColor = True
        '
        'rbUnitsMetric
        '
        Me.rbUnitsMetric.AutoSize = True
        Me.rbUnitsMetric.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbUnitsMetric.ForeColor = System.Drawing.SystemColors.MenuText
        Me.rbUnitsMetric.Location = New System.Drawing.Point(256, 3)
        Me.rbUnitsMetric.Name = "rbUnitsMetric"
        Me.rbUnitsMetric.Padding = New System.Windows.Forms.Padding(0, 0, 19, 0)
        Me.rbUnitsMetric.Size = New System.Drawing.Size(73, 18)
        Me.rbUnitsMetric.TabIndex = 7
        Me.rbUnitsMetric.Text = "Metric"
        Me.rbUnitsMetric.UseVisualStyleBackColor = True
        '
        'rbUnitsImperial
        '
        Me.rbUnitsImperial.AutoSize = True
        Me.rbUnitsImperial.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbUnitsImperial.ForeColor = System.Drawing.SystemColors.MenuText
        Me.rbUnitsImperial.Location = New System.Drawing.Point(335, 3)
        Me.rbUnitsImperial.Name = "rbUnitsImperial"
        Me.rbUnitsImperial.Size = New System.Drawing.Size(61, 18)
        Me.rbUnitsImperial.TabIndex = 8
        Me.rbUnitsImperial.Text = "Imperial"
        Me.rbUnitsImperial.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.MenuText
        Me.Label1.Location = New System.Drawing.Point(3, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(31, 14)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "Units"
        '
        'btnInstallPackage
        '
        Me.btnInstallPackage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnInstallPackage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnInstallPackage.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnInstallPackage.ForeColor = System.Drawing.SystemColors.MenuText
        Me.btnInstallPackage.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnInstallPackage.Location = New System.Drawing.Point(545, 605)
        Me.btnInstallPackage.Name = "btnInstallPackage"
        Me.btnInstallPackage.Size = New System.Drawing.Size(98, 30)
        Me.btnInstallPackage.TabIndex = 40
        Me.btnInstallPackage.Text = "Install Package"
        Me.btnInstallPackage.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.btnInstallPackage.UseVisualStyleBackColor = True
        '
        'btnCreatePackage
        '
        Me.btnCreatePackage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreatePackage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnCreatePackage.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreatePackage.ForeColor = System.Drawing.SystemColors.MenuText
        Me.btnCreatePackage.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCreatePackage.Location = New System.Drawing.Point(649, 605)
        Me.btnCreatePackage.Name = "btnCreatePackage"
        Me.btnCreatePackage.Size = New System.Drawing.Size(98, 30)
        Me.btnCreatePackage.TabIndex = 39
        Me.btnCreatePackage.Text = "Create Package"
        Me.btnCreatePackage.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.btnCreatePackage.UseVisualStyleBackColor = True
        '
        'lblUserInfo
        '
        Me.lblUserInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUserInfo.AutoSize = True
        Me.lblUserInfo.Location = New System.Drawing.Point(209, 289)
        Me.lblUserInfo.Name = "lblUserInfo"
        Me.lblUserInfo.Size = New System.Drawing.Size(162, 14)
        Me.lblUserInfo.TabIndex = 38
        Me.lblUserInfo.Text = "Searching Database for Content"
        Me.lblUserInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(195, 312)
        Me.ProgressBar1.MarqueeAnimationSpeed = 10
        Me.ProgressBar1.Maximum = 10
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(202, 17)
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.ProgressBar1.TabIndex = 37
        '
        'PictureBox2
        '
        Me.PictureBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox2.Image = My.Resources.Resources.autodesk_logo_rgb_color_logo_black_text_medium
        Me.PictureBox2.ImageLocation = ""
        Me.PictureBox2.InitialImage = Nothing
        Me.PictureBox2.Location = New System.Drawing.Point(0, 609)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(162, 23)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.TabIndex = 32
        Me.PictureBox2.TabStop = False
        Me.PictureBox2.WaitOnLoad = True
        '
        'btnBack
        '
        Me.btnBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBack.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBack.ForeColor = System.Drawing.SystemColors.MenuText
        Me.btnBack.Image = My.Resources.Resources.Edit_UndoHS
        Me.btnBack.Location = New System.Drawing.Point(717, 54)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(30, 30)
        Me.btnBack.TabIndex = 31
        Me.btnBack.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBack.UseVisualStyleBackColor = True
        Me.btnBack.Visible = False
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.Controls.Add(Me.lblSelectManufacturer, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.cmbManufacturer, 1, 0)
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(574, 20)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 1
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(270, 28)
        Me.TableLayoutPanel4.TabIndex = 30
        '
        'lblSelectManufacturer
        '
        Me.lblSelectManufacturer.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblSelectManufacturer.AutoSize = True
        Me.lblSelectManufacturer.BackColor = System.Drawing.Color.Transparent
        Me.lblSelectManufacturer.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectManufacturer.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblSelectManufacturer.Location = New System.Drawing.Point(3, 7)
        Me.lblSelectManufacturer.Name = "lblSelectManufacturer"
        Me.lblSelectManufacturer.Size = New System.Drawing.Size(113, 14)
        Me.lblSelectManufacturer.TabIndex = 24
        Me.lblSelectManufacturer.Text = "Filter by Manufacturer"
        '
        'cmbManufacturer
        '
        Me.cmbManufacturer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbManufacturer.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbManufacturer.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbManufacturer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbManufacturer.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbManufacturer.ForeColor = System.Drawing.SystemColors.MenuText
        Me.cmbManufacturer.FormattingEnabled = True
        Me.cmbManufacturer.Location = New System.Drawing.Point(122, 3)
        Me.cmbManufacturer.Name = "cmbManufacturer"
        Me.cmbManufacturer.Size = New System.Drawing.Size(145, 22)
        Me.cmbManufacturer.TabIndex = 22
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.Controls.Add(Me.lblSearchKeywords, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.txtKeywords, 1, 0)
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(6, 20)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(535, 27)
        Me.TableLayoutPanel3.TabIndex = 29
        '
        'lblSearchKeywords
        '
        Me.lblSearchKeywords.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblSearchKeywords.AutoSize = True
        Me.lblSearchKeywords.BackColor = System.Drawing.Color.Transparent
        Me.lblSearchKeywords.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSearchKeywords.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblSearchKeywords.Location = New System.Drawing.Point(3, 6)
        Me.lblSearchKeywords.Name = "lblSearchKeywords"
        Me.lblSearchKeywords.Size = New System.Drawing.Size(115, 14)
        Me.lblSearchKeywords.TabIndex = 23
        Me.lblSearchKeywords.Text = "Keywords\Description"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 5
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.rdbAll, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.rdbLevel3, 4, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.rdbLevel1, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.rdbLevel2, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblSelectModelType, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(6, 46)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(609, 26)
        Me.TableLayoutPanel1.TabIndex = 28
        '
        'rdbAll
        '
        Me.rdbAll.AutoSize = True
        Me.rdbAll.Checked = True
        Me.rdbAll.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbAll.ForeColor = System.Drawing.SystemColors.MenuText
        Me.rdbAll.Location = New System.Drawing.Point(203, 3)
        Me.rdbAll.Name = "rdbAll"
        Me.rdbAll.Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.rdbAll.Size = New System.Drawing.Size(47, 18)
        Me.rdbAll.TabIndex = 6
        Me.rdbAll.TabStop = True
        Me.rdbAll.Text = "All"
        Me.rdbAll.UseVisualStyleBackColor = True
        '
        'rdbLevel3
        '
        Me.rdbLevel3.AutoSize = True
        Me.rdbLevel3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbLevel3.ForeColor = System.Drawing.SystemColors.MenuText
        Me.rdbLevel3.Location = New System.Drawing.Point(434, 3)
        Me.rdbLevel3.Name = "rdbLevel3"
        Me.rdbLevel3.Size = New System.Drawing.Size(93, 18)
        Me.rdbLevel3.TabIndex = 26
        Me.rdbLevel3.Text = "OEM Services"
        Me.rdbLevel3.UseVisualStyleBackColor = True
        '
        'rdbLevel1
        '
        Me.rdbLevel1.AutoSize = True
        Me.rdbLevel1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbLevel1.ForeColor = System.Drawing.SystemColors.MenuText
        Me.rdbLevel1.Location = New System.Drawing.Point(256, 3)
        Me.rdbLevel1.Name = "rdbLevel1"
        Me.rdbLevel1.Size = New System.Drawing.Size(73, 18)
        Me.rdbLevel1.TabIndex = 7
        Me.rdbLevel1.Text = "Templates"
        Me.rdbLevel1.UseVisualStyleBackColor = True
        '
        'rdbLevel2
        '
        Me.rdbLevel2.AutoSize = True
        Me.rdbLevel2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbLevel2.ForeColor = System.Drawing.SystemColors.MenuText
        Me.rdbLevel2.Location = New System.Drawing.Point(335, 3)
        Me.rdbLevel2.Name = "rdbLevel2"
        Me.rdbLevel2.Size = New System.Drawing.Size(93, 18)
        Me.rdbLevel2.TabIndex = 8
        Me.rdbLevel2.Text = "OEM Products"
        Me.rdbLevel2.UseVisualStyleBackColor = True
        '
        'lblSelectModelType
        '
        Me.lblSelectModelType.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblSelectModelType.AutoSize = True
        Me.lblSelectModelType.BackColor = System.Drawing.Color.Transparent
        Me.lblSelectModelType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectModelType.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblSelectModelType.Location = New System.Drawing.Point(3, 6)
        Me.lblSelectModelType.Name = "lblSelectModelType"
        Me.lblSelectModelType.Size = New System.Drawing.Size(70, 14)
        Me.lblSelectModelType.TabIndex = 25
        Me.lblSelectModelType.Text = "Content Type"
        '
        'pbar
        '
        Me.pbar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbar.Location = New System.Drawing.Point(358, 609)
        Me.pbar.Name = "pbar"
        Me.pbar.Size = New System.Drawing.Size(165, 22)
        Me.pbar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pbar.TabIndex = 27
        Me.pbar.Visible = False
        '
        'lstDownLoadList
        '
        Me.lstDownLoadList.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.lstDownLoadList.Alignment = System.Windows.Forms.ListViewAlignment.Left
        Me.lstDownLoadList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstDownLoadList.ContextMenuStrip = Me.contextMenuDownload
        Me.lstDownLoadList.FullRowSelect = True
        Me.lstDownLoadList.GridLines = True
        Me.lstDownLoadList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstDownLoadList.Location = New System.Drawing.Point(595, 117)
        Me.lstDownLoadList.Name = "lstDownLoadList"
        Me.lstDownLoadList.Size = New System.Drawing.Size(245, 479)
        Me.lstDownLoadList.TabIndex = 21
        Me.lstDownLoadList.UseCompatibleStateImageBehavior = False
        Me.lstDownLoadList.View = System.Windows.Forms.View.Details
        '
        'contextMenuDownload
        '
        Me.contextMenuDownload.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GoToModelEntryToolStripMenuItem, Me.ToolStripSeparator1, Me.DeleteEntryFromListToolStripMenuItem})
        Me.contextMenuDownload.Name = "contextMenuDownload"
        Me.contextMenuDownload.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.contextMenuDownload.Size = New System.Drawing.Size(188, 54)
        '
        'GoToModelEntryToolStripMenuItem
        '
        Me.GoToModelEntryToolStripMenuItem.Image = My.Resources.Resources.Search
        Me.GoToModelEntryToolStripMenuItem.Name = "GoToModelEntryToolStripMenuItem"
        Me.GoToModelEntryToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.GoToModelEntryToolStripMenuItem.Text = "View Model Entry"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(184, 6)
        '
        'DeleteEntryFromListToolStripMenuItem
        '
        Me.DeleteEntryFromListToolStripMenuItem.Image = My.Resources.Resources.delete
        Me.DeleteEntryFromListToolStripMenuItem.Name = "DeleteEntryFromListToolStripMenuItem"
        Me.DeleteEntryFromListToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.DeleteEntryFromListToolStripMenuItem.Text = "Delete Entry from List"
        '
        'lblResultsInfo
        '
        Me.lblResultsInfo.AutoSize = True
        Me.lblResultsInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblResultsInfo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResultsInfo.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblResultsInfo.Location = New System.Drawing.Point(9, 99)
        Me.lblResultsInfo.Name = "lblResultsInfo"
        Me.lblResultsInfo.Size = New System.Drawing.Size(64, 14)
        Me.lblResultsInfo.TabIndex = 18
        Me.lblResultsInfo.Text = "Results Info"
        '
        'btnDownload
        '
        Me.btnDownload.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDownload.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnDownload.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDownload.ForeColor = System.Drawing.SystemColors.MenuText
        Me.btnDownload.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDownload.Location = New System.Drawing.Point(753, 605)
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.Size = New System.Drawing.Size(87, 30)
        Me.btnDownload.TabIndex = 5
        Me.btnDownload.Text = "Download"
        Me.btnDownload.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.btnDownload.UseVisualStyleBackColor = True
        '
        'DataRepeater1
        '
        Me.DataRepeater1.AllowUserToAddItems = False
        Me.DataRepeater1.AllowUserToDeleteItems = False
        Me.DataRepeater1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DataRepeater1.BackColor = System.Drawing.Color.White
        Me.DataRepeater1.ForeColor = System.Drawing.Color.Red
        Me.DataRepeater1.ItemHeaderVisible = False
        Me.DataRepeater1.ItemTemplate.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.DataRepeater1.ItemTemplate.BackColor = System.Drawing.Color.White
        Me.DataRepeater1.ItemTemplate.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.DataRepeater1.ItemTemplate.CausesValidation = False
        Me.DataRepeater1.ItemTemplate.Controls.Add(Me.PictureBox1)
        Me.DataRepeater1.ItemTemplate.Controls.Add(Me.ToolStrip1)
        Me.DataRepeater1.ItemTemplate.Controls.Add(Me.lblModelID)
        Me.DataRepeater1.ItemTemplate.Controls.Add(Me.lblManufacturer)
        Me.DataRepeater1.ItemTemplate.Controls.Add(Me.lblUpdated)
        Me.DataRepeater1.ItemTemplate.Controls.Add(Me.lblNoOfItemsInfo)
        Me.DataRepeater1.ItemTemplate.Controls.Add(Me.lblUpdatedInfo)
        Me.DataRepeater1.ItemTemplate.Controls.Add(Me.lblUnitsInfo)
        Me.DataRepeater1.ItemTemplate.Controls.Add(Me.lblNoOfItems)
        Me.DataRepeater1.ItemTemplate.Controls.Add(Me.lblModelTypeInfo)
        Me.DataRepeater1.ItemTemplate.Controls.Add(Me.lblManufacturerInfo)
        Me.DataRepeater1.ItemTemplate.Controls.Add(Me.lblModelType)
        Me.DataRepeater1.ItemTemplate.Controls.Add(Me.lblUnits)
        Me.DataRepeater1.ItemTemplate.Controls.Add(Me.lblPath)
        Me.DataRepeater1.ItemTemplate.Controls.Add(Me.lblModelDescription)
        Me.DataRepeater1.ItemTemplate.Controls.Add(Me.ShapeContainer1)
        Me.DataRepeater1.ItemTemplate.ForeColor = System.Drawing.Color.White
        Me.DataRepeater1.ItemTemplate.Margin = New System.Windows.Forms.Padding(0)
        Me.DataRepeater1.ItemTemplate.Size = New System.Drawing.Size(578, 128)
        Me.DataRepeater1.Location = New System.Drawing.Point(9, 117)
        Me.DataRepeater1.Name = "DataRepeater1"
        Me.DataRepeater1.Padding = New System.Windows.Forms.Padding(0)
        Me.DataRepeater1.Size = New System.Drawing.Size(580, 479)
        Me.DataRepeater1.TabIndex = 4
        Me.DataRepeater1.Text = "DataRepeater1"
        Me.DataRepeater1.VirtualMode = True
        '
        'PictureBox1
        '
        Me.PictureBox1.ImageLocation = ""
        Me.PictureBox1.Location = New System.Drawing.Point(441, 11)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(100, 100)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 4
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.WaitOnLoad = True
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.Color.Transparent
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btntsAdd, Me.btntsViewNotes})
        Me.ToolStrip1.Location = New System.Drawing.Point(345, 46)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(90, 31)
        Me.ToolStrip1.TabIndex = 22
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btntsAdd
        '
        Me.btntsAdd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btntsAdd.Image = My.Resources.Resources.Add_32_green
        Me.btntsAdd.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btntsAdd.Name = "btntsAdd"
        Me.btntsAdd.Size = New System.Drawing.Size(28, 28)
        Me.btntsAdd.Text = "ToolStripButton1"
        Me.btntsAdd.ToolTipText = "Click to Add to Download List"
        '
        'btntsViewNotes
        '
        Me.btntsViewNotes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btntsViewNotes.Image = My.Resources.Resources.model_info
        Me.btntsViewNotes.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btntsViewNotes.Name = "btntsViewNotes"
        Me.btntsViewNotes.Size = New System.Drawing.Size(28, 28)
        Me.btntsViewNotes.Text = "ToolStripButton2"
        Me.btntsViewNotes.ToolTipText = "Click to View Content Information"
        '
        'lblModelID
        '
        Me.lblModelID.AutoSize = True
        Me.lblModelID.BackColor = System.Drawing.Color.Transparent
        Me.lblModelID.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModelID.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblModelID.Location = New System.Drawing.Point(435, 78)
        Me.lblModelID.Name = "lblModelID"
        Me.lblModelID.Size = New System.Drawing.Size(0, 14)
        Me.lblModelID.TabIndex = 44
        Me.lblModelID.Visible = False
        '
        'lblManufacturer
        '
        Me.lblManufacturer.AutoSize = True
        Me.lblManufacturer.BackColor = System.Drawing.Color.Transparent
        Me.lblManufacturer.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblManufacturer.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblManufacturer.Location = New System.Drawing.Point(19, 35)
        Me.lblManufacturer.Name = "lblManufacturer"
        Me.lblManufacturer.Size = New System.Drawing.Size(75, 14)
        Me.lblManufacturer.TabIndex = 30
        Me.lblManufacturer.Text = "Manufacturer:"
        '
        'lblUpdated
        '
        Me.lblUpdated.AutoSize = True
        Me.lblUpdated.BackColor = System.Drawing.Color.Transparent
        Me.lblUpdated.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUpdated.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblUpdated.Location = New System.Drawing.Point(19, 91)
        Me.lblUpdated.Name = "lblUpdated"
        Me.lblUpdated.Size = New System.Drawing.Size(74, 14)
        Me.lblUpdated.TabIndex = 34
        Me.lblUpdated.Text = "Last Updated:"
        '
        'lblNoOfItemsInfo
        '
        Me.lblNoOfItemsInfo.AutoSize = True
        Me.lblNoOfItemsInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblNoOfItemsInfo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoOfItemsInfo.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblNoOfItemsInfo.Location = New System.Drawing.Point(148, 77)
        Me.lblNoOfItemsInfo.Name = "lblNoOfItemsInfo"
        Me.lblNoOfItemsInfo.Size = New System.Drawing.Size(75, 14)
        Me.lblNoOfItemsInfo.TabIndex = 33
        Me.lblNoOfItemsInfo.Text = "NoOfItemsInfo"
        '
        'lblUpdatedInfo
        '
        Me.lblUpdatedInfo.AutoSize = True
        Me.lblUpdatedInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblUpdatedInfo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUpdatedInfo.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblUpdatedInfo.Location = New System.Drawing.Point(148, 91)
        Me.lblUpdatedInfo.Name = "lblUpdatedInfo"
        Me.lblUpdatedInfo.Size = New System.Drawing.Size(65, 14)
        Me.lblUpdatedInfo.TabIndex = 35
        Me.lblUpdatedInfo.Text = "UpdatedInfo"
        '
        'lblUnitsInfo
        '
        Me.lblUnitsInfo.AutoSize = True
        Me.lblUnitsInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblUnitsInfo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnitsInfo.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblUnitsInfo.Location = New System.Drawing.Point(148, 63)
        Me.lblUnitsInfo.Name = "lblUnitsInfo"
        Me.lblUnitsInfo.Size = New System.Drawing.Size(49, 14)
        Me.lblUnitsInfo.TabIndex = 43
        Me.lblUnitsInfo.Text = "UnitsInfo"
        '
        'lblNoOfItems
        '
        Me.lblNoOfItems.AutoSize = True
        Me.lblNoOfItems.BackColor = System.Drawing.Color.Transparent
        Me.lblNoOfItems.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoOfItems.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblNoOfItems.Location = New System.Drawing.Point(19, 77)
        Me.lblNoOfItems.Name = "lblNoOfItems"
        Me.lblNoOfItems.Size = New System.Drawing.Size(64, 14)
        Me.lblNoOfItems.TabIndex = 32
        Me.lblNoOfItems.Text = "No of Items:"
        '
        'lblModelTypeInfo
        '
        Me.lblModelTypeInfo.AutoSize = True
        Me.lblModelTypeInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblModelTypeInfo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModelTypeInfo.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblModelTypeInfo.Location = New System.Drawing.Point(148, 49)
        Me.lblModelTypeInfo.Name = "lblModelTypeInfo"
        Me.lblModelTypeInfo.Size = New System.Drawing.Size(76, 14)
        Me.lblModelTypeInfo.TabIndex = 37
        Me.lblModelTypeInfo.Text = "ModelTypeInfo"
        '
        'lblManufacturerInfo
        '
        Me.lblManufacturerInfo.AutoSize = True
        Me.lblManufacturerInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblManufacturerInfo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblManufacturerInfo.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblManufacturerInfo.Location = New System.Drawing.Point(148, 35)
        Me.lblManufacturerInfo.Name = "lblManufacturerInfo"
        Me.lblManufacturerInfo.Size = New System.Drawing.Size(90, 14)
        Me.lblManufacturerInfo.TabIndex = 31
        Me.lblManufacturerInfo.Text = "ManufacturerInfo"
        '
        'lblModelType
        '
        Me.lblModelType.AutoSize = True
        Me.lblModelType.BackColor = System.Drawing.Color.Transparent
        Me.lblModelType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModelType.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblModelType.Location = New System.Drawing.Point(19, 49)
        Me.lblModelType.Name = "lblModelType"
        Me.lblModelType.Size = New System.Drawing.Size(33, 14)
        Me.lblModelType.TabIndex = 36
        Me.lblModelType.Text = "Type:"
        '
        'lblUnits
        '
        Me.lblUnits.AutoSize = True
        Me.lblUnits.BackColor = System.Drawing.Color.Transparent
        Me.lblUnits.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnits.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblUnits.Location = New System.Drawing.Point(19, 63)
        Me.lblUnits.Name = "lblUnits"
        Me.lblUnits.Size = New System.Drawing.Size(34, 14)
        Me.lblUnits.TabIndex = 42
        Me.lblUnits.Text = "Units:"
        '
        'lblPath
        '
        Me.lblPath.AutoSize = True
        Me.lblPath.BackColor = System.Drawing.Color.Transparent
        Me.lblPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPath.ForeColor = System.Drawing.Color.MidnightBlue
        Me.lblPath.Location = New System.Drawing.Point(45, 99)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(0, 13)
        Me.lblPath.TabIndex = 21
        '
        'lblModelDescription
        '
        Me.lblModelDescription.AutoSize = True
        Me.lblModelDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblModelDescription.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModelDescription.ForeColor = System.Drawing.SystemColors.MenuText
        Me.lblModelDescription.Location = New System.Drawing.Point(19, 11)
        Me.lblModelDescription.Name = "lblModelDescription"
        Me.lblModelDescription.Size = New System.Drawing.Size(122, 16)
        Me.lblModelDescription.TabIndex = 7
        Me.lblModelDescription.Text = "Model Description"
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.RectangleShape1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(574, 123)
        Me.ShapeContainer1.TabIndex = 23
        Me.ShapeContainer1.TabStop = False
        '
        'RectangleShape1
        '
        Me.RectangleShape1.BorderColor = System.Drawing.SystemColors.AppWorkspace
        Me.RectangleShape1.CornerRadius = 5
        Me.RectangleShape1.Location = New System.Drawing.Point(6, 4)
        Me.RectangleShape1.Name = "RectangleShape1"
        Me.RectangleShape1.Size = New System.Drawing.Size(550, 114)
        '
        'btnSearch
        '
        Me.btnSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearch.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSearch.ForeColor = System.Drawing.SystemColors.MenuText
        Me.btnSearch.Image = My.Resources.Resources.Search
        Me.btnSearch.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnSearch.Location = New System.Drawing.Point(753, 54)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(91, 30)
        Me.btnSearch.TabIndex = 3
        Me.btnSearch.Text = "Search"
        Me.btnSearch.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'DataSet1
        '
        Me.DataSet1.DataSetName = "NewDataSet"
        Me.DataSet1.Tables.AddRange(New System.Data.DataTable() {Me.dtModels})
        '
        'dtModels
        '
        Me.dtModels.Columns.AddRange(New System.Data.DataColumn() {Me.ModelDescription, Me.DataColumn2, Me.DataColumn3, Me.DataColumn4, Me.DataColumn5, Me.DataColumn6, Me.DataColumn7, Me.DataColumn8, Me.DataColumn9, Me.DataColumn10, Me.DataColumn11})
        Me.dtModels.TableName = "dtModels"
        '
        'ModelDescription
        '
        Me.ModelDescription.ColumnName = "ModelDescription"
        '
        'DataColumn2
        '
        Me.DataColumn2.ColumnName = "ModelOriginalFileName"
        '
        'DataColumn3
        '
        Me.DataColumn3.ColumnName = "DateSubmitted"
        '
        'DataColumn4
        '
        Me.DataColumn4.ColumnName = "UserName"
        '
        'DataColumn5
        '
        Me.DataColumn5.Caption = "ModelType"
        Me.DataColumn5.ColumnName = "ModelType"
        '
        'DataColumn6
        '
        Me.DataColumn6.ColumnName = "ModelImageFileName"
        '
        'DataColumn7
        '
        Me.DataColumn7.ColumnName = "ModelFileName"
        '
        'DataColumn8
        '
        Me.DataColumn8.ColumnName = "ModelImageOriginalFileName"
        '
        'DataColumn9
        '
        Me.DataColumn9.ColumnName = "ModelID"
        Me.DataColumn9.DataType = GetType(System.Guid)
        '
        'DataColumn10
        '
        Me.DataColumn10.ColumnName = "ModelDocs"
        '
        'DataColumn11
        '
        Me.DataColumn11.ColumnName = "ModelDefaultPath"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.ColumnCount = 5
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.Controls.Add(Me.RadioButton1, 1, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(200, 100)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton1.ForeColor = System.Drawing.SystemColors.MenuText
        Me.RadioButton1.Location = New System.Drawing.Point(133, 3)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(104, 18)
        Me.RadioButton1.TabIndex = 6
        Me.RadioButton1.Text = "Model Templates"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Checked = True
        Me.RadioButton2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton2.ForeColor = System.Drawing.SystemColors.MenuText
        Me.RadioButton2.Location = New System.Drawing.Point(473, 3)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(37, 8)
        Me.RadioButton2.TabIndex = 26
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "All"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'frmWebConnect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(874, 664)
        Me.Controls.Add(Me.grpSearchModels)
        Me.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.MidnightBlue
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmWebConnect"
        Me.Padding = New System.Windows.Forms.Padding(10)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Autodesk® Fabrication - Content Solutions"
        Me.grpSearchModels.ResumeLayout(False)
        Me.grpSearchModels.PerformLayout()
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.contextMenuDownload.ResumeLayout(False)
        Me.DataRepeater1.ItemTemplate.ResumeLayout(False)
        Me.DataRepeater1.ItemTemplate.PerformLayout()
        Me.DataRepeater1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.DataSet1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtModels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtKeywords As System.Windows.Forms.TextBox
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents grpSearchModels As System.Windows.Forms.GroupBox
    Friend WithEvents btnDownload As System.Windows.Forms.Button
    Friend WithEvents rdbLevel2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdbLevel1 As System.Windows.Forms.RadioButton
    Friend WithEvents lblResultsInfo As Label
    Friend WithEvents lstDownLoadList As ListView
    Friend WithEvents contextMenuDownload As ContextMenuStrip
    Friend WithEvents GoToModelEntryToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteEntryFromListToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ItemTemplate As Microsoft.VisualBasic.PowerPacks.DataRepeaterItem
    Friend WithEvents DataRepeater1 As Microsoft.VisualBasic.PowerPacks.DataRepeater
    Friend WithEvents lblModelDescription As Label
    Friend WithEvents lblPath As Label
    Friend WithEvents DataSet1 As DataSet
    Friend WithEvents dtModels As DataTable
    Friend WithEvents ModelDescription As DataColumn
    Friend WithEvents DataColumn2 As DataColumn
    Friend WithEvents DataColumn3 As DataColumn
    Friend WithEvents DataColumn4 As DataColumn
    Friend WithEvents DataColumn5 As DataColumn
    Friend WithEvents DataColumn6 As DataColumn
    Friend WithEvents DataColumn7 As DataColumn
    Friend WithEvents DataColumn8 As DataColumn
    Friend WithEvents DataColumn9 As DataColumn
    Friend WithEvents DataColumn10 As DataColumn
    Friend WithEvents DataColumn11 As DataColumn
    Friend WithEvents lblSelectModelType As Label
    Friend WithEvents lblSelectManufacturer As Label
    Friend WithEvents lblSearchKeywords As Label
    Friend WithEvents cmbManufacturer As ComboBox
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents btntsAdd As ToolStripButton
    Friend WithEvents btntsViewNotes As ToolStripButton
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents pbar As ProgressBar
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents RectangleShape1 As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents RadioButton1 As RadioButton
    Friend WithEvents RadioButton2 As RadioButton
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel4 As TableLayoutPanel
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker
    Friend WithEvents rdbAll As RadioButton
    Friend WithEvents rdbLevel3 As RadioButton
    Friend WithEvents btnBack As Button
    Friend WithEvents lblManufacturer As Label
    Friend WithEvents lblUpdated As Label
    Friend WithEvents lblNoOfItemsInfo As Label
    Friend WithEvents lblUpdatedInfo As Label
    Friend WithEvents lblUnitsInfo As Label
    Friend WithEvents lblNoOfItems As Label
    Friend WithEvents lblModelTypeInfo As Label
    Friend WithEvents lblManufacturerInfo As Label
    Friend WithEvents lblModelType As Label
    Friend WithEvents lblUnits As Label
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents BackgroundWorker3 As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorker4 As System.ComponentModel.BackgroundWorker
    Friend WithEvents lblUserInfo As Label
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents BackgroundWorker5 As System.ComponentModel.BackgroundWorker
    Friend WithEvents lblModelID As Label
    Friend WithEvents btnCreatePackage As Button
    Friend WithEvents btnInstallPackage As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents TableLayoutPanel5 As TableLayoutPanel
    Friend WithEvents rbUnitsBoth As RadioButton
    Friend WithEvents rbUnitsMetric As RadioButton
    Friend WithEvents rbUnitsImperial As RadioButton
    Friend WithEvents PictureBox1 As PictureBox
End Class
