Partial Class frmStatus
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStatus))
        Me.tvAutovehicule = New System.Windows.Forms.TreeView
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Button2 = New System.Windows.Forms.Button
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.dgvNotificariAutovehicule = New System.Windows.Forms.DataGridView
        Me.Column2 = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column10 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column11 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column12 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.dgvNotificariUtilaje = New System.Windows.Forms.DataGridView
        Me.DataGridViewCheckBoxColumn1 = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.tvUtilaje = New System.Windows.Forms.TreeView
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.TabControl7 = New System.Windows.Forms.TabControl
        Me.TabPage34 = New System.Windows.Forms.TabPage
        Me.tvAngajati = New System.Windows.Forms.TreeView
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.TabPage35 = New System.Windows.Forms.TabPage
        Me.tvAngajati_CarduriTahograf = New System.Windows.Forms.TreeView
        Me.TabPage36 = New System.Windows.Forms.TabPage
        Me.tvAngajati_Reclamatii = New System.Windows.Forms.TreeView
        Me.TabPage37 = New System.Windows.Forms.TabPage
        Me.tvAngajati_Alerte = New System.Windows.Forms.TreeView
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.tvLicente = New System.Windows.Forms.TreeView
        Me.TabPage13 = New System.Windows.Forms.TabPage
        Me.tvContracte = New System.Windows.Forms.TreeView
        Me.TabPage29 = New System.Windows.Forms.TabPage
        Me.tvRemorci = New System.Windows.Forms.TreeView
        Me.chkDoarAlerteDepasite = New System.Windows.Forms.CheckBox
        Me.StatusStrip2 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel4 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel5 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel6 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel7 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel8 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel10 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel11 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel16 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel17 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel9 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel18 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel15 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel19 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel13 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.StatusAlerteAutoMinderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator
        Me.IeșireToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.Button7 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.lblSecundeRamase = New System.Windows.Forms.Label
        Me.pbNotificari = New System.Windows.Forms.ProgressBar
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.dgvNotificariAutovehicule, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        CType(Me.dgvNotificariUtilaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.TabControl7.SuspendLayout()
        Me.TabPage34.SuspendLayout()
        Me.TabPage35.SuspendLayout()
        Me.TabPage36.SuspendLayout()
        Me.TabPage37.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage13.SuspendLayout()
        Me.TabPage29.SuspendLayout()
        Me.StatusStrip2.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tvAutovehicule
        '
        Me.tvAutovehicule.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvAutovehicule.ImageIndex = 2
        Me.tvAutovehicule.ImageList = Me.ImageList1
        Me.tvAutovehicule.Location = New System.Drawing.Point(3, 3)
        Me.tvAutovehicule.Name = "tvAutovehicule"
        Me.tvAutovehicule.SelectedImageIndex = 2
        Me.tvAutovehicule.Size = New System.Drawing.Size(978, 597)
        Me.tvAutovehicule.TabIndex = 0
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "")
        Me.ImageList1.Images.SetKeyName(3, "")
        Me.ImageList1.Images.SetKeyName(4, "")
        Me.ImageList1.Images.SetKeyName(5, "user.ico")
        Me.ImageList1.Images.SetKeyName(6, "key.ico")
        Me.ImageList1.Images.SetKeyName(7, "Cert 03.ico")
        Me.ImageList1.Images.SetKeyName(8, "CP 62.ico")
        Me.ImageList1.Images.SetKeyName(9, "preferences.ico")
        Me.ImageList1.Images.SetKeyName(10, "help.png")
        Me.ImageList1.Images.SetKeyName(11, "calendar.ico")
        Me.ImageList1.Images.SetKeyName(12, "cal.ico")
        Me.ImageList1.Images.SetKeyName(13, "protect.ico")
        Me.ImageList1.Images.SetKeyName(14, "protect green.ico")
        Me.ImageList1.Images.SetKeyName(15, "protect red.ico")
        Me.ImageList1.Images.SetKeyName(16, "protect yellow.ico")
        Me.ImageList1.Images.SetKeyName(17, "police.ico")
        Me.ImageList1.Images.SetKeyName(18, "user group.ico")
        Me.ImageList1.Images.SetKeyName(19, "euro.ico")
        Me.ImageList1.Images.SetKeyName(20, "dollar.ico")
        Me.ImageList1.Images.SetKeyName(21, "tools sign.ico")
        Me.ImageList1.Images.SetKeyName(22, "cal.ico")
        Me.ImageList1.Images.SetKeyName(23, "notepad.ico")
        Me.ImageList1.Images.SetKeyName(24, "get_info.ico")
        Me.ImageList1.Images.SetKeyName(25, "ruler.png")
        Me.ImageList1.Images.SetKeyName(26, "truck.png")
        Me.ImageList1.Images.SetKeyName(27, "alert.png")
        Me.ImageList1.Images.SetKeyName(28, "calendar.png")
        Me.ImageList1.Images.SetKeyName(29, "Coins.ico")
        Me.ImageList1.Images.SetKeyName(30, "inspectia_pentru_poluare.ico")
        Me.ImageList1.Images.SetKeyName(31, "snow flake.ico")
        Me.ImageList1.Images.SetKeyName(32, "danger.ico")
        Me.ImageList1.Images.SetKeyName(33, "card machine.ico")
        Me.ImageList1.Images.SetKeyName(34, "Credit Card.png")
        Me.ImageList1.Images.SetKeyName(35, "Money.ico")
        Me.ImageList1.Images.SetKeyName(36, "trailer_sh.ico")
        Me.ImageList1.Images.SetKeyName(37, "protect green.png")
        Me.ImageList1.Images.SetKeyName(38, "star.ico")
        Me.ImageList1.Images.SetKeyName(39, "schoolbus.ico")
        Me.ImageList1.Images.SetKeyName(40, "protect red.png")
        Me.ImageList1.Images.SetKeyName(41, "card_tahograf.ico")
        Me.ImageList1.Images.SetKeyName(42, "cibi.png")
        Me.ImageList1.Images.SetKeyName(43, "tire.ico")
        Me.ImageList1.Images.SetKeyName(44, "angajat_green.png")
        Me.ImageList1.Images.SetKeyName(45, "angajat_grey.png")
        Me.ImageList1.Images.SetKeyName(46, "reclamatii.ico")
        Me.ImageList1.Images.SetKeyName(47, "alerte_angajati.ico")
        Me.ImageList1.Images.SetKeyName(48, "alte_asigurari.png")
        Me.ImageList1.Images.SetKeyName(49, "motostivuitor.png")
        Me.ImageList1.Images.SetKeyName(50, "organize.ico")
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = CType(resources.GetObject("Button2.Image"), System.Drawing.Image)
        Me.Button2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button2.Location = New System.Drawing.Point(929, 648)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 25
        Me.Button2.Text = "I&eșire"
        Me.Button2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button2.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage13)
        Me.TabControl1.Controls.Add(Me.TabPage29)
        Me.TabControl1.ImageList = Me.ImageList1
        Me.TabControl1.ItemSize = New System.Drawing.Size(120, 19)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(992, 630)
        Me.TabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl1.TabIndex = 38
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.dgvNotificariAutovehicule)
        Me.TabPage1.Controls.Add(Me.tvAutovehicule)
        Me.TabPage1.ImageIndex = 39
        Me.TabPage1.Location = New System.Drawing.Point(4, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(984, 603)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Autovehicule"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'dgvNotificariAutovehicule
        '
        Me.dgvNotificariAutovehicule.AllowUserToAddRows = False
        Me.dgvNotificariAutovehicule.AllowUserToDeleteRows = False
        Me.dgvNotificariAutovehicule.AllowUserToResizeRows = False
        Me.dgvNotificariAutovehicule.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvNotificariAutovehicule.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column2, Me.Column1, Me.Column10, Me.Column11, Me.Column12, Me.Column3})
        Me.dgvNotificariAutovehicule.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvNotificariAutovehicule.Location = New System.Drawing.Point(47, 144)
        Me.dgvNotificariAutovehicule.MultiSelect = False
        Me.dgvNotificariAutovehicule.Name = "dgvNotificariAutovehicule"
        Me.dgvNotificariAutovehicule.RowHeadersVisible = False
        Me.dgvNotificariAutovehicule.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvNotificariAutovehicule.Size = New System.Drawing.Size(610, 314)
        Me.dgvNotificariAutovehicule.TabIndex = 3
        Me.dgvNotificariAutovehicule.Visible = False
        '
        'Column2
        '
        Me.Column2.HeaderText = ""
        Me.Column2.Name = "Column2"
        Me.Column2.Width = 40
        '
        'Column1
        '
        Me.Column1.HeaderText = "Număr de înmatriculare"
        Me.Column1.Name = "Column1"
        Me.Column1.Width = 90
        '
        'Column10
        '
        Me.Column10.HeaderText = "Șofer curent"
        Me.Column10.Name = "Column10"
        Me.Column10.Width = 110
        '
        'Column11
        '
        Me.Column11.HeaderText = "Adresă e-mail"
        Me.Column11.Name = "Column11"
        Me.Column11.Width = 150
        '
        'Column12
        '
        Me.Column12.HeaderText = "Număr alerte"
        Me.Column12.Name = "Column12"
        Me.Column12.Width = 80
        '
        'Column3
        '
        Me.Column3.HeaderText = "Alerte"
        Me.Column3.Name = "Column3"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.dgvNotificariUtilaje)
        Me.TabPage3.Controls.Add(Me.tvUtilaje)
        Me.TabPage3.ImageIndex = 50
        Me.TabPage3.Location = New System.Drawing.Point(4, 23)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(984, 603)
        Me.TabPage3.TabIndex = 13
        Me.TabPage3.Text = "Utilaje"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'dgvNotificariUtilaje
        '
        Me.dgvNotificariUtilaje.AllowUserToAddRows = False
        Me.dgvNotificariUtilaje.AllowUserToDeleteRows = False
        Me.dgvNotificariUtilaje.AllowUserToResizeRows = False
        Me.dgvNotificariUtilaje.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvNotificariUtilaje.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewCheckBoxColumn1, Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn4, Me.DataGridViewTextBoxColumn5})
        Me.dgvNotificariUtilaje.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvNotificariUtilaje.Location = New System.Drawing.Point(187, 144)
        Me.dgvNotificariUtilaje.MultiSelect = False
        Me.dgvNotificariUtilaje.Name = "dgvNotificariUtilaje"
        Me.dgvNotificariUtilaje.RowHeadersVisible = False
        Me.dgvNotificariUtilaje.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvNotificariUtilaje.Size = New System.Drawing.Size(610, 314)
        Me.dgvNotificariUtilaje.TabIndex = 4
        Me.dgvNotificariUtilaje.Visible = False
        '
        'DataGridViewCheckBoxColumn1
        '
        Me.DataGridViewCheckBoxColumn1.HeaderText = ""
        Me.DataGridViewCheckBoxColumn1.Name = "DataGridViewCheckBoxColumn1"
        Me.DataGridViewCheckBoxColumn1.Width = 40
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Serie utilaj"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.Width = 90
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "Număr alerte"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.Width = 80
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.HeaderText = "Alerte"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        '
        'tvUtilaje
        '
        Me.tvUtilaje.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvUtilaje.ImageIndex = 2
        Me.tvUtilaje.ImageList = Me.ImageList1
        Me.tvUtilaje.Location = New System.Drawing.Point(3, 3)
        Me.tvUtilaje.Name = "tvUtilaje"
        Me.tvUtilaje.SelectedImageIndex = 2
        Me.tvUtilaje.Size = New System.Drawing.Size(978, 597)
        Me.tvUtilaje.TabIndex = 2
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.TabControl7)
        Me.TabPage2.ImageIndex = 18
        Me.TabPage2.Location = New System.Drawing.Point(4, 23)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(984, 603)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Angajaţi"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TabControl7
        '
        Me.TabControl7.Controls.Add(Me.TabPage34)
        Me.TabControl7.Controls.Add(Me.TabPage35)
        Me.TabControl7.Controls.Add(Me.TabPage36)
        Me.TabControl7.Controls.Add(Me.TabPage37)
        Me.TabControl7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl7.ImageList = Me.ImageList1
        Me.TabControl7.ItemSize = New System.Drawing.Size(120, 18)
        Me.TabControl7.Location = New System.Drawing.Point(3, 3)
        Me.TabControl7.Name = "TabControl7"
        Me.TabControl7.SelectedIndex = 0
        Me.TabControl7.Size = New System.Drawing.Size(978, 597)
        Me.TabControl7.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl7.TabIndex = 2
        '
        'TabPage34
        '
        Me.TabPage34.Controls.Add(Me.tvAngajati)
        Me.TabPage34.Controls.Add(Me.StatusStrip1)
        Me.TabPage34.ImageIndex = 18
        Me.TabPage34.Location = New System.Drawing.Point(4, 22)
        Me.TabPage34.Name = "TabPage34"
        Me.TabPage34.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage34.Size = New System.Drawing.Size(970, 571)
        Me.TabPage34.TabIndex = 0
        Me.TabPage34.Text = "Alerte angajați"
        Me.TabPage34.UseVisualStyleBackColor = True
        '
        'tvAngajati
        '
        Me.tvAngajati.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvAngajati.ImageIndex = 2
        Me.tvAngajati.ImageList = Me.ImageList1
        Me.tvAngajati.Location = New System.Drawing.Point(3, 3)
        Me.tvAngajati.Name = "tvAngajati"
        Me.tvAngajati.SelectedImageIndex = 2
        Me.tvAngajati.Size = New System.Drawing.Size(964, 543)
        Me.tvAngajati.TabIndex = 1
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(3, 546)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(964, 22)
        Me.StatusStrip1.TabIndex = 2
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'TabPage35
        '
        Me.TabPage35.Controls.Add(Me.tvAngajati_CarduriTahograf)
        Me.TabPage35.ImageIndex = 41
        Me.TabPage35.Location = New System.Drawing.Point(4, 22)
        Me.TabPage35.Name = "TabPage35"
        Me.TabPage35.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage35.Size = New System.Drawing.Size(970, 571)
        Me.TabPage35.TabIndex = 1
        Me.TabPage35.Text = "Carduri tahograf"
        Me.TabPage35.UseVisualStyleBackColor = True
        '
        'tvAngajati_CarduriTahograf
        '
        Me.tvAngajati_CarduriTahograf.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvAngajati_CarduriTahograf.ImageIndex = 2
        Me.tvAngajati_CarduriTahograf.ImageList = Me.ImageList1
        Me.tvAngajati_CarduriTahograf.Location = New System.Drawing.Point(3, 3)
        Me.tvAngajati_CarduriTahograf.Name = "tvAngajati_CarduriTahograf"
        Me.tvAngajati_CarduriTahograf.SelectedImageIndex = 2
        Me.tvAngajati_CarduriTahograf.Size = New System.Drawing.Size(964, 565)
        Me.tvAngajati_CarduriTahograf.TabIndex = 2
        '
        'TabPage36
        '
        Me.TabPage36.Controls.Add(Me.tvAngajati_Reclamatii)
        Me.TabPage36.ImageIndex = 46
        Me.TabPage36.Location = New System.Drawing.Point(4, 22)
        Me.TabPage36.Name = "TabPage36"
        Me.TabPage36.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage36.Size = New System.Drawing.Size(970, 571)
        Me.TabPage36.TabIndex = 2
        Me.TabPage36.Text = "Reclamații"
        Me.TabPage36.UseVisualStyleBackColor = True
        '
        'tvAngajati_Reclamatii
        '
        Me.tvAngajati_Reclamatii.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvAngajati_Reclamatii.ImageIndex = 2
        Me.tvAngajati_Reclamatii.ImageList = Me.ImageList1
        Me.tvAngajati_Reclamatii.Location = New System.Drawing.Point(3, 3)
        Me.tvAngajati_Reclamatii.Name = "tvAngajati_Reclamatii"
        Me.tvAngajati_Reclamatii.SelectedImageIndex = 2
        Me.tvAngajati_Reclamatii.Size = New System.Drawing.Size(964, 565)
        Me.tvAngajati_Reclamatii.TabIndex = 4
        '
        'TabPage37
        '
        Me.TabPage37.Controls.Add(Me.tvAngajati_Alerte)
        Me.TabPage37.ImageIndex = 47
        Me.TabPage37.Location = New System.Drawing.Point(4, 22)
        Me.TabPage37.Name = "TabPage37"
        Me.TabPage37.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage37.Size = New System.Drawing.Size(970, 571)
        Me.TabPage37.TabIndex = 3
        Me.TabPage37.Text = "Alerte"
        Me.TabPage37.UseVisualStyleBackColor = True
        '
        'tvAngajati_Alerte
        '
        Me.tvAngajati_Alerte.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvAngajati_Alerte.ImageIndex = 2
        Me.tvAngajati_Alerte.ImageList = Me.ImageList1
        Me.tvAngajati_Alerte.Location = New System.Drawing.Point(3, 3)
        Me.tvAngajati_Alerte.Name = "tvAngajati_Alerte"
        Me.tvAngajati_Alerte.SelectedImageIndex = 2
        Me.tvAngajati_Alerte.Size = New System.Drawing.Size(964, 565)
        Me.tvAngajati_Alerte.TabIndex = 5
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.tvLicente)
        Me.TabPage4.ImageIndex = 8
        Me.TabPage4.Location = New System.Drawing.Point(4, 23)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(984, 603)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Licențe"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'tvLicente
        '
        Me.tvLicente.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvLicente.ImageIndex = 2
        Me.tvLicente.ImageList = Me.ImageList1
        Me.tvLicente.Location = New System.Drawing.Point(3, 3)
        Me.tvLicente.Name = "tvLicente"
        Me.tvLicente.SelectedImageIndex = 2
        Me.tvLicente.Size = New System.Drawing.Size(978, 597)
        Me.tvLicente.TabIndex = 3
        '
        'TabPage13
        '
        Me.TabPage13.Controls.Add(Me.tvContracte)
        Me.TabPage13.ImageIndex = 23
        Me.TabPage13.Location = New System.Drawing.Point(4, 23)
        Me.TabPage13.Name = "TabPage13"
        Me.TabPage13.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage13.Size = New System.Drawing.Size(984, 603)
        Me.TabPage13.TabIndex = 8
        Me.TabPage13.Text = "Contracte"
        Me.TabPage13.UseVisualStyleBackColor = True
        '
        'tvContracte
        '
        Me.tvContracte.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvContracte.ImageIndex = 2
        Me.tvContracte.ImageList = Me.ImageList1
        Me.tvContracte.Location = New System.Drawing.Point(3, 3)
        Me.tvContracte.Name = "tvContracte"
        Me.tvContracte.SelectedImageIndex = 2
        Me.tvContracte.Size = New System.Drawing.Size(978, 597)
        Me.tvContracte.TabIndex = 4
        '
        'TabPage29
        '
        Me.TabPage29.Controls.Add(Me.tvRemorci)
        Me.TabPage29.ImageIndex = 36
        Me.TabPage29.Location = New System.Drawing.Point(4, 23)
        Me.TabPage29.Name = "TabPage29"
        Me.TabPage29.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage29.Size = New System.Drawing.Size(984, 603)
        Me.TabPage29.TabIndex = 12
        Me.TabPage29.Text = "Remorci"
        Me.TabPage29.UseVisualStyleBackColor = True
        '
        'tvRemorci
        '
        Me.tvRemorci.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvRemorci.ImageIndex = 2
        Me.tvRemorci.ImageList = Me.ImageList1
        Me.tvRemorci.Location = New System.Drawing.Point(3, 3)
        Me.tvRemorci.Name = "tvRemorci"
        Me.tvRemorci.SelectedImageIndex = 2
        Me.tvRemorci.Size = New System.Drawing.Size(978, 597)
        Me.tvRemorci.TabIndex = 1
        '
        'chkDoarAlerteDepasite
        '
        Me.chkDoarAlerteDepasite.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkDoarAlerteDepasite.AutoSize = True
        Me.chkDoarAlerteDepasite.Location = New System.Drawing.Point(12, 652)
        Me.chkDoarAlerteDepasite.Name = "chkDoarAlerteDepasite"
        Me.chkDoarAlerteDepasite.Size = New System.Drawing.Size(173, 17)
        Me.chkDoarAlerteDepasite.TabIndex = 39
        Me.chkDoarAlerteDepasite.Text = "&Afişează doar alertele depăşite."
        Me.chkDoarAlerteDepasite.UseVisualStyleBackColor = True
        '
        'StatusStrip2
        '
        Me.StatusStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel4, Me.ToolStripStatusLabel5, Me.ToolStripStatusLabel6, Me.ToolStripStatusLabel7, Me.ToolStripStatusLabel8, Me.ToolStripStatusLabel10, Me.ToolStripStatusLabel11})
        Me.StatusStrip2.Location = New System.Drawing.Point(0, 677)
        Me.StatusStrip2.Name = "StatusStrip2"
        Me.StatusStrip2.Size = New System.Drawing.Size(1016, 22)
        Me.StatusStrip2.TabIndex = 41
        Me.StatusStrip2.Text = "StatusStrip2"
        '
        'ToolStripStatusLabel4
        '
        Me.ToolStripStatusLabel4.Image = CType(resources.GetObject("ToolStripStatusLabel4.Image"), System.Drawing.Image)
        Me.ToolStripStatusLabel4.Name = "ToolStripStatusLabel4"
        Me.ToolStripStatusLabel4.Size = New System.Drawing.Size(69, 17)
        Me.ToolStripStatusLabel4.Text = "Utilizator:"
        '
        'ToolStripStatusLabel5
        '
        Me.ToolStripStatusLabel5.Name = "ToolStripStatusLabel5"
        Me.ToolStripStatusLabel5.Size = New System.Drawing.Size(10, 17)
        Me.ToolStripStatusLabel5.Text = " "
        '
        'ToolStripStatusLabel6
        '
        Me.ToolStripStatusLabel6.Image = CType(resources.GetObject("ToolStripStatusLabel6.Image"), System.Drawing.Image)
        Me.ToolStripStatusLabel6.Name = "ToolStripStatusLabel6"
        Me.ToolStripStatusLabel6.Size = New System.Drawing.Size(59, 17)
        Me.ToolStripStatusLabel6.Text = "Server:"
        '
        'ToolStripStatusLabel7
        '
        Me.ToolStripStatusLabel7.Name = "ToolStripStatusLabel7"
        Me.ToolStripStatusLabel7.Size = New System.Drawing.Size(10, 17)
        Me.ToolStripStatusLabel7.Text = " "
        '
        'ToolStripStatusLabel8
        '
        Me.ToolStripStatusLabel8.Image = CType(resources.GetObject("ToolStripStatusLabel8.Image"), System.Drawing.Image)
        Me.ToolStripStatusLabel8.Name = "ToolStripStatusLabel8"
        Me.ToolStripStatusLabel8.Size = New System.Drawing.Size(90, 17)
        Me.ToolStripStatusLabel8.Text = "Baza de date:"
        '
        'ToolStripStatusLabel10
        '
        Me.ToolStripStatusLabel10.Name = "ToolStripStatusLabel10"
        Me.ToolStripStatusLabel10.Size = New System.Drawing.Size(10, 17)
        Me.ToolStripStatusLabel10.Text = " "
        '
        'ToolStripStatusLabel11
        '
        Me.ToolStripStatusLabel11.Image = CType(resources.GetObject("ToolStripStatusLabel11.Image"), System.Drawing.Image)
        Me.ToolStripStatusLabel11.Name = "ToolStripStatusLabel11"
        Me.ToolStripStatusLabel11.Size = New System.Drawing.Size(85, 17)
        Me.ToolStripStatusLabel11.Text = "Tip utilizator:"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Image = CType(resources.GetObject("ToolStripStatusLabel1.Image"), System.Drawing.Image)
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(69, 17)
        Me.ToolStripStatusLabel1.Text = "Utilizator:"
        '
        'ToolStripStatusLabel16
        '
        Me.ToolStripStatusLabel16.Name = "ToolStripStatusLabel16"
        Me.ToolStripStatusLabel16.Size = New System.Drawing.Size(10, 17)
        Me.ToolStripStatusLabel16.Text = " "
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Image = CType(resources.GetObject("ToolStripStatusLabel3.Image"), System.Drawing.Image)
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(59, 17)
        Me.ToolStripStatusLabel3.Text = "Server:"
        '
        'ToolStripStatusLabel17
        '
        Me.ToolStripStatusLabel17.Name = "ToolStripStatusLabel17"
        Me.ToolStripStatusLabel17.Size = New System.Drawing.Size(10, 17)
        Me.ToolStripStatusLabel17.Text = " "
        '
        'ToolStripStatusLabel9
        '
        Me.ToolStripStatusLabel9.Image = CType(resources.GetObject("ToolStripStatusLabel9.Image"), System.Drawing.Image)
        Me.ToolStripStatusLabel9.Name = "ToolStripStatusLabel9"
        Me.ToolStripStatusLabel9.Size = New System.Drawing.Size(90, 17)
        Me.ToolStripStatusLabel9.Text = "Baza de date:"
        '
        'ToolStripStatusLabel18
        '
        Me.ToolStripStatusLabel18.Name = "ToolStripStatusLabel18"
        Me.ToolStripStatusLabel18.Size = New System.Drawing.Size(10, 17)
        Me.ToolStripStatusLabel18.Text = " "
        '
        'ToolStripStatusLabel15
        '
        Me.ToolStripStatusLabel15.Image = CType(resources.GetObject("ToolStripStatusLabel15.Image"), System.Drawing.Image)
        Me.ToolStripStatusLabel15.Name = "ToolStripStatusLabel15"
        Me.ToolStripStatusLabel15.Size = New System.Drawing.Size(85, 17)
        Me.ToolStripStatusLabel15.Text = "Tip utilizator:"
        '
        'ToolStripStatusLabel19
        '
        Me.ToolStripStatusLabel19.Name = "ToolStripStatusLabel19"
        Me.ToolStripStatusLabel19.Size = New System.Drawing.Size(10, 17)
        Me.ToolStripStatusLabel19.Text = " "
        '
        'ToolStripStatusLabel13
        '
        Me.ToolStripStatusLabel13.Image = CType(resources.GetObject("ToolStripStatusLabel13.Image"), System.Drawing.Image)
        Me.ToolStripStatusLabel13.Name = "ToolStripStatusLabel13"
        Me.ToolStripStatusLabel13.Size = New System.Drawing.Size(57, 17)
        Me.ToolStripStatusLabel13.Text = "Locaţii:"
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(10, 17)
        Me.ToolStripStatusLabel2.Text = " "
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem2, Me.ToolStripMenuItem1, Me.StatusAlerteAutoMinderToolStripMenuItem, Me.ToolStripMenuItem3, Me.IeșireToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(267, 82)
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ToolStripMenuItem2.Image = CType(resources.GetObject("ToolStripMenuItem2.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(266, 22)
        Me.ToolStripMenuItem2.Text = "&Afișează status alerte autoMinder"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(263, 6)
        '
        'StatusAlerteAutoMinderToolStripMenuItem
        '
        Me.StatusAlerteAutoMinderToolStripMenuItem.Image = CType(resources.GetObject("StatusAlerteAutoMinderToolStripMenuItem.Image"), System.Drawing.Image)
        Me.StatusAlerteAutoMinderToolStripMenuItem.Name = "StatusAlerteAutoMinderToolStripMenuItem"
        Me.StatusAlerteAutoMinderToolStripMenuItem.Size = New System.Drawing.Size(266, 22)
        Me.StatusAlerteAutoMinderToolStripMenuItem.Text = "&Verifică status alerte autoMinder"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(263, 6)
        '
        'IeșireToolStripMenuItem
        '
        Me.IeșireToolStripMenuItem.Image = CType(resources.GetObject("IeșireToolStripMenuItem.Image"), System.Drawing.Image)
        Me.IeșireToolStripMenuItem.Name = "IeșireToolStripMenuItem"
        Me.IeșireToolStripMenuItem.Size = New System.Drawing.Size(266, 22)
        Me.IeșireToolStripMenuItem.Text = "I&eșire"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "autoMinder Agent"
        Me.NotifyIcon1.Visible = True
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "off.png")
        Me.ImageList2.Images.SetKeyName(1, "on.png")
        '
        'Button7
        '
        Me.Button7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button7.Image = CType(resources.GetObject("Button7.Image"), System.Drawing.Image)
        Me.Button7.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button7.Location = New System.Drawing.Point(662, 648)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(75, 23)
        Me.Button7.TabIndex = 44
        Me.Button7.Text = "&Opțiuni"
        Me.Button7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button4.Image = CType(resources.GetObject("Button4.Image"), System.Drawing.Image)
        Me.Button4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button4.Location = New System.Drawing.Point(743, 648)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(180, 23)
        Me.Button4.TabIndex = 45
        Me.Button4.Text = "&Expediază Notificări prin E-mail"
        Me.Button4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button4.UseVisualStyleBackColor = True
        '
        'lblSecundeRamase
        '
        Me.lblSecundeRamase.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSecundeRamase.AutoSize = True
        Me.lblSecundeRamase.Location = New System.Drawing.Point(616, 653)
        Me.lblSecundeRamase.Name = "lblSecundeRamase"
        Me.lblSecundeRamase.Size = New System.Drawing.Size(34, 13)
        Me.lblSecundeRamase.TabIndex = 53
        Me.lblSecundeRamase.Text = "00:00"
        Me.lblSecundeRamase.Visible = False
        '
        'pbNotificari
        '
        Me.pbNotificari.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbNotificari.Location = New System.Drawing.Point(12, 648)
        Me.pbNotificari.Name = "pbNotificari"
        Me.pbNotificari.Size = New System.Drawing.Size(644, 23)
        Me.pbNotificari.TabIndex = 52
        Me.pbNotificari.Visible = False
        '
        'frmStatus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(1016, 699)
        Me.Controls.Add(Me.lblSecundeRamase)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.StatusStrip2)
        Me.Controls.Add(Me.chkDoarAlerteDepasite)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.pbNotificari)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmStatus"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Status alerte auto"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.dgvNotificariAutovehicule, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        CType(Me.dgvNotificariUtilaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabControl7.ResumeLayout(False)
        Me.TabPage34.ResumeLayout(False)
        Me.TabPage34.PerformLayout()
        Me.TabPage35.ResumeLayout(False)
        Me.TabPage36.ResumeLayout(False)
        Me.TabPage37.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage13.ResumeLayout(False)
        Me.TabPage29.ResumeLayout(False)
        Me.StatusStrip2.ResumeLayout(False)
        Me.StatusStrip2.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
