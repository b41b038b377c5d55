Imports lm_ctrl

Partial Class frm_main
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not (lm Is Nothing) Then
            'close and unload all objects
            lm.ShutDown()
        End If
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btn_detect_com_port As System.Windows.Forms.Button
    Friend WithEvents btn_connect_disconnect As System.Windows.Forms.Button
    Public WithEvents gbx_connect As System.Windows.Forms.GroupBox
    Friend WithEvents sld_current_pct As System.Windows.Forms.TrackBar
    Friend WithEvents gbx_set_current_pct As System.Windows.Forms.GroupBox
    Friend WithEvents gbx_working_mode As System.Windows.Forms.GroupBox
    Friend WithEvents rb_wm_pulse_mode As System.Windows.Forms.RadioButton
    Friend WithEvents rb_wm_continous As System.Windows.Forms.RadioButton
    Friend WithEvents cb_enable_expert_mode As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents gbx_limit_settings As System.Windows.Forms.GroupBox
    Friend WithEvents smartlbl_max_cont_current As LabelText
    Friend WithEvents smartlbl_max_pulse_current As LabelText
    Friend WithEvents smartlbl_max_voltage As LabelText
    Friend WithEvents gbx_pulse_mode_type As System.Windows.Forms.GroupBox
    Friend WithEvents rb_shutter_mode_off As System.Windows.Forms.RadioButton
    Friend WithEvents cb_use_pot As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents gb_pulse_timing As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lbl_lamp_pre_off As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lbl_lamp_delay As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lbl_trig_edge_rise As System.Windows.Forms.Label
    Friend WithEvents lbl_trig_edge_fall As System.Windows.Forms.Label
    Friend WithEvents lbl_lamp_on As System.Windows.Forms.Label
    Friend WithEvents lbl_lamp_cooldown As System.Windows.Forms.Label
    Friend WithEvents lbl_post_off As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents smartlbl_t_delay As LabelText
    Friend WithEvents smartlbl_t_on As LabelText
    Friend WithEvents rb_shutter_mode_on As System.Windows.Forms.RadioButton
    Friend WithEvents smartlbl_current_pct As LabelText
    Friend WithEvents lbl_start_expert_area As System.Windows.Forms.Label
    Friend WithEvents lbl_end_trig As System.Windows.Forms.Label
    Friend WithEvents cb_use_pulse_delay As System.Windows.Forms.CheckBox
    Friend WithEvents tb_diags As cThreadsafeTextbox
    Friend WithEvents smartlbl_t_cooldown As LabelText
    Friend WithEvents gbx_limitations As System.Windows.Forms.GroupBox
    Friend WithEvents smartlbl_max_lamp_volt As LabelText
    Friend WithEvents lbl_ton_is_max As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btn_defaults As System.Windows.Forms.Button
    Friend WithEvents lbl_ignore_trigger As System.Windows.Forms.Label
    Friend WithEvents gb_setting_profile As System.Windows.Forms.GroupBox
    Friend WithEvents lbl_bottom_line As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents tmr_UpdateGui As System.Windows.Forms.Timer
    Friend WithEvents pb_LM10 As System.Windows.Forms.PictureBox
    Friend WithEvents pb_computer1 As System.Windows.Forms.PictureBox
    Friend WithEvents btn_comp2dev As System.Windows.Forms.Button
    Friend WithEvents cb_Auto_sync As System.Windows.Forms.CheckBox
    Friend WithEvents btn_dev2comp As System.Windows.Forms.Button
    Friend WithEvents btn_storage2comp As System.Windows.Forms.Button
    Friend WithEvents btn_comp2storage As System.Windows.Forms.Button
    Friend WithEvents pb_computer2 As System.Windows.Forms.PictureBox
    Friend WithEvents pb_storage As System.Windows.Forms.PictureBox
    Friend WithEvents gb_trig_source As System.Windows.Forms.GroupBox
    Friend WithEvents rb_trigger_from_cam As System.Windows.Forms.RadioButton
    Friend WithEvents RB_trigger_from_enable As System.Windows.Forms.RadioButton
    Friend WithEvents TB_device_Status As cThreadsafeTextbox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lb_devices As System.Windows.Forms.ListBox
    Friend WithEvents tb_current_device As cThreadsafeTextbox
    Friend WithEvents gb_selected_product As System.Windows.Forms.GroupBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tb_device_ident As cThreadsafeTextbox
    Friend WithEvents gb_status As System.Windows.Forms.GroupBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_main))
        Me.btn_detect_com_port = New System.Windows.Forms.Button
        Me.btn_connect_disconnect = New System.Windows.Forms.Button
        Me.gbx_connect = New System.Windows.Forms.GroupBox
        Me.gb_selected_product = New System.Windows.Forms.GroupBox
        Me.tb_device_ident = New cThreadsafeTextbox
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.tb_current_device = New cThreadsafeTextbox
        Me.TB_device_Status = New cThreadsafeTextbox
        Me.lb_devices = New System.Windows.Forms.ListBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.cb_Auto_sync = New System.Windows.Forms.CheckBox
        Me.btn_dev2comp = New System.Windows.Forms.Button
        Me.btn_comp2dev = New System.Windows.Forms.Button
        Me.pb_computer1 = New System.Windows.Forms.PictureBox
        Me.pb_LM10 = New System.Windows.Forms.PictureBox
        Me.sld_current_pct = New System.Windows.Forms.TrackBar
        Me.gbx_set_current_pct = New System.Windows.Forms.GroupBox
        Me.smartlbl_current_pct = New LabelText
        Me.cb_use_pot = New System.Windows.Forms.CheckBox
        Me.gbx_working_mode = New System.Windows.Forms.GroupBox
        Me.rb_wm_continous = New System.Windows.Forms.RadioButton
        Me.rb_wm_pulse_mode = New System.Windows.Forms.RadioButton
        Me.cb_enable_expert_mode = New System.Windows.Forms.CheckBox
        Me.lbl_start_expert_area = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.gbx_limit_settings = New System.Windows.Forms.GroupBox
        Me.smartlbl_max_voltage = New LabelText
        Me.smartlbl_max_pulse_current = New LabelText
        Me.smartlbl_max_cont_current = New LabelText
        Me.gbx_pulse_mode_type = New System.Windows.Forms.GroupBox
        Me.rb_shutter_mode_on = New System.Windows.Forms.RadioButton
        Me.rb_shutter_mode_off = New System.Windows.Forms.RadioButton
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.gb_pulse_timing = New System.Windows.Forms.GroupBox
        Me.lbl_end_trig = New System.Windows.Forms.Label
        Me.smartlbl_t_cooldown = New LabelText
        Me.smartlbl_t_on = New LabelText
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.lbl_ignore_trigger = New System.Windows.Forms.Label
        Me.lbl_post_off = New System.Windows.Forms.Label
        Me.lbl_lamp_cooldown = New System.Windows.Forms.Label
        Me.lbl_lamp_on = New System.Windows.Forms.Label
        Me.lbl_trig_edge_fall = New System.Windows.Forms.Label
        Me.lbl_trig_edge_rise = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.lbl_lamp_delay = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.lbl_lamp_pre_off = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.smartlbl_t_delay = New LabelText
        Me.cb_use_pulse_delay = New System.Windows.Forms.CheckBox
        Me.lbl_ton_is_max = New System.Windows.Forms.Label
        Me.gbx_limitations = New System.Windows.Forms.GroupBox
        Me.smartlbl_max_lamp_volt = New LabelText
        Me.Label3 = New System.Windows.Forms.Label
        Me.btn_defaults = New System.Windows.Forms.Button
        Me.gb_setting_profile = New System.Windows.Forms.GroupBox
        Me.btn_storage2comp = New System.Windows.Forms.Button
        Me.btn_comp2storage = New System.Windows.Forms.Button
        Me.pb_computer2 = New System.Windows.Forms.PictureBox
        Me.pb_storage = New System.Windows.Forms.PictureBox
        Me.lbl_bottom_line = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.tmr_UpdateGui = New System.Windows.Forms.Timer(Me.components)
        Me.gb_status = New System.Windows.Forms.GroupBox
        Me.tb_diags = New cThreadsafeTextbox
        Me.gb_trig_source = New System.Windows.Forms.GroupBox
        Me.rb_trigger_from_cam = New System.Windows.Forms.RadioButton
        Me.RB_trigger_from_enable = New System.Windows.Forms.RadioButton
        Me.gbx_connect.SuspendLayout()
        Me.gb_selected_product.SuspendLayout()
        CType(Me.pb_computer1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_LM10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sld_current_pct, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbx_set_current_pct.SuspendLayout()
        Me.gbx_working_mode.SuspendLayout()
        Me.gbx_limit_settings.SuspendLayout()
        Me.gbx_pulse_mode_type.SuspendLayout()
        Me.gb_pulse_timing.SuspendLayout()
        Me.gbx_limitations.SuspendLayout()
        Me.gb_setting_profile.SuspendLayout()
        CType(Me.pb_computer2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_storage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gb_status.SuspendLayout()
        Me.gb_trig_source.SuspendLayout()
        Me.SuspendLayout()
        '
        'btn_detect_com_port
        '
        Me.btn_detect_com_port.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_detect_com_port.Location = New System.Drawing.Point(248, 14)
        Me.btn_detect_com_port.Name = "btn_detect_com_port"
        Me.btn_detect_com_port.Size = New System.Drawing.Size(105, 24)
        Me.btn_detect_com_port.TabIndex = 2
        Me.btn_detect_com_port.Text = "Search devices"
        '
        'btn_connect_disconnect
        '
        Me.btn_connect_disconnect.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_connect_disconnect.Location = New System.Drawing.Point(359, 14)
        Me.btn_connect_disconnect.Name = "btn_connect_disconnect"
        Me.btn_connect_disconnect.Size = New System.Drawing.Size(105, 24)
        Me.btn_connect_disconnect.TabIndex = 3
        Me.btn_connect_disconnect.Text = "connect"
        '
        'gbx_connect
        '
        Me.gbx_connect.Controls.Add(Me.gb_selected_product)
        Me.gbx_connect.Controls.Add(Me.lb_devices)
        Me.gbx_connect.Controls.Add(Me.Label14)
        Me.gbx_connect.Controls.Add(Me.cb_Auto_sync)
        Me.gbx_connect.Controls.Add(Me.btn_dev2comp)
        Me.gbx_connect.Controls.Add(Me.btn_comp2dev)
        Me.gbx_connect.Controls.Add(Me.pb_computer1)
        Me.gbx_connect.Controls.Add(Me.pb_LM10)
        Me.gbx_connect.Controls.Add(Me.btn_connect_disconnect)
        Me.gbx_connect.Controls.Add(Me.btn_detect_com_port)
        Me.gbx_connect.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbx_connect.Location = New System.Drawing.Point(8, 0)
        Me.gbx_connect.Name = "gbx_connect"
        Me.gbx_connect.Size = New System.Drawing.Size(774, 143)
        Me.gbx_connect.TabIndex = 5
        Me.gbx_connect.TabStop = False
        Me.gbx_connect.Text = "devices and connection"
        '
        'gb_selected_product
        '
        Me.gb_selected_product.Controls.Add(Me.tb_device_ident)
        Me.gb_selected_product.Controls.Add(Me.Label15)
        Me.gb_selected_product.Controls.Add(Me.Label2)
        Me.gb_selected_product.Controls.Add(Me.Label1)
        Me.gb_selected_product.Controls.Add(Me.tb_current_device)
        Me.gb_selected_product.Controls.Add(Me.TB_device_Status)
        Me.gb_selected_product.Location = New System.Drawing.Point(249, 41)
        Me.gb_selected_product.Name = "gb_selected_product"
        Me.gb_selected_product.Size = New System.Drawing.Size(255, 96)
        Me.gb_selected_product.TabIndex = 39
        Me.gb_selected_product.TabStop = False
        Me.gb_selected_product.Text = "selected product"
        '
        'tb_device_ident
        '
        Me.tb_device_ident.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_device_ident.Location = New System.Drawing.Point(51, 65)
        Me.tb_device_ident.Name = "tb_device_ident"
        Me.tb_device_ident.ReadOnly = True
        Me.tb_device_ident.Size = New System.Drawing.Size(183, 20)
        Me.tb_device_ident.TabIndex = 42
        Me.tb_device_ident.Text = "none"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(8, 68)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(33, 13)
        Me.Label15.TabIndex = 41
        Me.Label15.Text = "ident."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 13)
        Me.Label2.TabIndex = 40
        Me.Label2.Text = "status"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 39
        Me.Label1.Text = "device"
        '
        'tb_current_device
        '
        Me.tb_current_device.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_current_device.Location = New System.Drawing.Point(51, 15)
        Me.tb_current_device.Name = "tb_current_device"
        Me.tb_current_device.ReadOnly = True
        Me.tb_current_device.Size = New System.Drawing.Size(183, 20)
        Me.tb_current_device.TabIndex = 38
        Me.tb_current_device.Text = "none"
        '
        'TB_device_Status
        '
        Me.TB_device_Status.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TB_device_Status.Location = New System.Drawing.Point(51, 39)
        Me.TB_device_Status.Name = "TB_device_Status"
        Me.TB_device_Status.ReadOnly = True
        Me.TB_device_Status.Size = New System.Drawing.Size(183, 20)
        Me.TB_device_Status.TabIndex = 36
        Me.TB_device_Status.Text = "none"
        '
        'lb_devices
        '
        Me.lb_devices.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_devices.FormattingEnabled = True
        Me.lb_devices.ItemHeight = 14
        Me.lb_devices.Location = New System.Drawing.Point(5, 14)
        Me.lb_devices.Name = "lb_devices"
        Me.lb_devices.ScrollAlwaysVisible = True
        Me.lb_devices.Size = New System.Drawing.Size(237, 116)
        Me.lb_devices.TabIndex = 37
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(245, 71)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(80, 16)
        Me.Label14.TabIndex = 35
        Me.Label14.Text = "current device / status:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cb_Auto_sync
        '
        Me.cb_Auto_sync.Checked = True
        Me.cb_Auto_sync.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cb_Auto_sync.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cb_Auto_sync.Location = New System.Drawing.Point(620, 38)
        Me.cb_Auto_sync.Name = "cb_Auto_sync"
        Me.cb_Auto_sync.Size = New System.Drawing.Size(48, 16)
        Me.cb_Auto_sync.TabIndex = 34
        Me.cb_Auto_sync.Text = "auto"
        Me.cb_Auto_sync.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn_dev2comp
        '
        Me.btn_dev2comp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_dev2comp.Location = New System.Drawing.Point(609, 61)
        Me.btn_dev2comp.Name = "btn_dev2comp"
        Me.btn_dev2comp.Size = New System.Drawing.Size(72, 22)
        Me.btn_dev2comp.TabIndex = 9
        Me.btn_dev2comp.Text = "<----"
        Me.btn_dev2comp.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btn_comp2dev
        '
        Me.btn_comp2dev.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_comp2dev.Location = New System.Drawing.Point(609, 10)
        Me.btn_comp2dev.Name = "btn_comp2dev"
        Me.btn_comp2dev.Size = New System.Drawing.Size(72, 22)
        Me.btn_comp2dev.TabIndex = 8
        Me.btn_comp2dev.Text = "---->"
        Me.btn_comp2dev.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pb_computer1
        '
        Me.pb_computer1.BackgroundImage = CType(resources.GetObject("pb_computer1.BackgroundImage"), System.Drawing.Image)
        Me.pb_computer1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pb_computer1.Location = New System.Drawing.Point(532, 11)
        Me.pb_computer1.Name = "pb_computer1"
        Me.pb_computer1.Size = New System.Drawing.Size(71, 70)
        Me.pb_computer1.TabIndex = 7
        Me.pb_computer1.TabStop = False
        '
        'pb_LM10
        '
        Me.pb_LM10.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pb_LM10.Image = CType(resources.GetObject("pb_LM10.Image"), System.Drawing.Image)
        Me.pb_LM10.InitialImage = Nothing
        Me.pb_LM10.Location = New System.Drawing.Point(685, 14)
        Me.pb_LM10.Name = "pb_LM10"
        Me.pb_LM10.Size = New System.Drawing.Size(80, 70)
        Me.pb_LM10.TabIndex = 6
        Me.pb_LM10.TabStop = False
        '
        'sld_current_pct
        '
        Me.sld_current_pct.AutoSize = False
        Me.sld_current_pct.Location = New System.Drawing.Point(20, 16)
        Me.sld_current_pct.Maximum = 100
        Me.sld_current_pct.Name = "sld_current_pct"
        Me.sld_current_pct.Size = New System.Drawing.Size(267, 30)
        Me.sld_current_pct.TabIndex = 6
        Me.sld_current_pct.TickFrequency = 10
        '
        'gbx_set_current_pct
        '
        Me.gbx_set_current_pct.Controls.Add(Me.smartlbl_current_pct)
        Me.gbx_set_current_pct.Controls.Add(Me.cb_use_pot)
        Me.gbx_set_current_pct.Controls.Add(Me.sld_current_pct)
        Me.gbx_set_current_pct.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbx_set_current_pct.Location = New System.Drawing.Point(225, 149)
        Me.gbx_set_current_pct.Name = "gbx_set_current_pct"
        Me.gbx_set_current_pct.Size = New System.Drawing.Size(479, 63)
        Me.gbx_set_current_pct.TabIndex = 7
        Me.gbx_set_current_pct.TabStop = False
        Me.gbx_set_current_pct.Text = "set current"
        '
        'smartlbl_current_pct
        '
        Me.smartlbl_current_pct.AlignTextbox = System.Windows.Forms.HorizontalAlignment.Right
        Me.smartlbl_current_pct.AllowUserViewUnit = False
        Me.smartlbl_current_pct.BackColor = System.Drawing.Color.Transparent
        Me.smartlbl_current_pct.BCLabel = System.Drawing.Color.Transparent
        Me.smartlbl_current_pct.BCOptionalLabel = System.Drawing.Color.Transparent
        Me.smartlbl_current_pct.BCTextbox = System.Drawing.SystemColors.Window
        Me.smartlbl_current_pct.DefaultMultUnit = MultiplyUnit.none
        Me.smartlbl_current_pct.EnableOptionalLabel = False
        Me.smartlbl_current_pct.FCLabel = System.Drawing.SystemColors.ControlText
        Me.smartlbl_current_pct.FCOptionalLabel = System.Drawing.SystemColors.ControlText
        Me.smartlbl_current_pct.FCTextbox = System.Drawing.SystemColors.WindowText
        Me.smartlbl_current_pct.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.smartlbl_current_pct.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.smartlbl_current_pct.IsNumericValue = False
        Me.smartlbl_current_pct.IsObligatedField = False
        Me.smartlbl_current_pct.Location = New System.Drawing.Point(293, 22)
        Me.smartlbl_current_pct.Multiline_Textbox = False
        Me.smartlbl_current_pct.Name = "smartlbl_current_pct"
        Me.smartlbl_current_pct.PrintMultiplyUnit = MultiplyUnit.none
        Me.smartlbl_current_pct.ReplaceCommaByDot = True
        Me.smartlbl_current_pct.Size = New System.Drawing.Size(52, 24)
        Me.smartlbl_current_pct.StorageExponent = 0
        Me.smartlbl_current_pct.TabIndex = 33
        Me.smartlbl_current_pct.TextboxReadOnly = False
        Me.smartlbl_current_pct.TextboxXPos = 1
        Me.smartlbl_current_pct.TLabel = ""
        Me.smartlbl_current_pct.ToolTip = Nothing
        Me.smartlbl_current_pct.TUnit = "%"
        Me.smartlbl_current_pct.UnitconvertDisabled = False
        Me.smartlbl_current_pct.UnitLabelXPos = 30
        Me.smartlbl_current_pct.UnitResolution = 0.0!
        Me.smartlbl_current_pct.Value = 100.0R
        Me.smartlbl_current_pct.ValueText = "100"
        '
        'cb_use_pot
        '
        Me.cb_use_pot.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cb_use_pot.Location = New System.Drawing.Point(351, 16)
        Me.cb_use_pot.Name = "cb_use_pot"
        Me.cb_use_pot.Size = New System.Drawing.Size(117, 33)
        Me.cb_use_pot.TabIndex = 8
        Me.cb_use_pot.Text = "use potentiometer instead of sw"
        '
        'gbx_working_mode
        '
        Me.gbx_working_mode.Controls.Add(Me.rb_wm_continous)
        Me.gbx_working_mode.Controls.Add(Me.rb_wm_pulse_mode)
        Me.gbx_working_mode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbx_working_mode.Location = New System.Drawing.Point(2, 149)
        Me.gbx_working_mode.Name = "gbx_working_mode"
        Me.gbx_working_mode.Size = New System.Drawing.Size(104, 63)
        Me.gbx_working_mode.TabIndex = 8
        Me.gbx_working_mode.TabStop = False
        Me.gbx_working_mode.Text = "working mode"
        '
        'rb_wm_continous
        '
        Me.rb_wm_continous.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb_wm_continous.Location = New System.Drawing.Point(8, 35)
        Me.rb_wm_continous.Name = "rb_wm_continous"
        Me.rb_wm_continous.Size = New System.Drawing.Size(80, 24)
        Me.rb_wm_continous.TabIndex = 1
        Me.rb_wm_continous.Text = "continuous"
        '
        'rb_wm_pulse_mode
        '
        Me.rb_wm_pulse_mode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb_wm_pulse_mode.Location = New System.Drawing.Point(8, 16)
        Me.rb_wm_pulse_mode.Name = "rb_wm_pulse_mode"
        Me.rb_wm_pulse_mode.Size = New System.Drawing.Size(56, 24)
        Me.rb_wm_pulse_mode.TabIndex = 0
        Me.rb_wm_pulse_mode.Text = "pulse"
        '
        'cb_enable_expert_mode
        '
        Me.cb_enable_expert_mode.Location = New System.Drawing.Point(4, 320)
        Me.cb_enable_expert_mode.Name = "cb_enable_expert_mode"
        Me.cb_enable_expert_mode.Size = New System.Drawing.Size(128, 24)
        Me.cb_enable_expert_mode.TabIndex = 9
        Me.cb_enable_expert_mode.Text = "enable expert mode"
        '
        'lbl_start_expert_area
        '
        Me.lbl_start_expert_area.BackColor = System.Drawing.SystemColors.InfoText
        Me.lbl_start_expert_area.Location = New System.Drawing.Point(-1, 347)
        Me.lbl_start_expert_area.Name = "lbl_start_expert_area"
        Me.lbl_start_expert_area.Size = New System.Drawing.Size(800, 3)
        Me.lbl_start_expert_area.TabIndex = 10
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(-1, 350)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(160, 32)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Expert settings:"
        '
        'gbx_limit_settings
        '
        Me.gbx_limit_settings.Controls.Add(Me.smartlbl_max_voltage)
        Me.gbx_limit_settings.Controls.Add(Me.smartlbl_max_pulse_current)
        Me.gbx_limit_settings.Controls.Add(Me.smartlbl_max_cont_current)
        Me.gbx_limit_settings.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbx_limit_settings.Location = New System.Drawing.Point(2, 385)
        Me.gbx_limit_settings.Name = "gbx_limit_settings"
        Me.gbx_limit_settings.Size = New System.Drawing.Size(208, 96)
        Me.gbx_limit_settings.TabIndex = 12
        Me.gbx_limit_settings.TabStop = False
        Me.gbx_limit_settings.Text = "limit settings"
        '
        'smartlbl_max_voltage
        '
        Me.smartlbl_max_voltage.AlignTextbox = System.Windows.Forms.HorizontalAlignment.Right
        Me.smartlbl_max_voltage.AllowUserViewUnit = True
        Me.smartlbl_max_voltage.BackColor = System.Drawing.Color.Transparent
        Me.smartlbl_max_voltage.BCLabel = System.Drawing.Color.Transparent
        Me.smartlbl_max_voltage.BCOptionalLabel = System.Drawing.Color.Transparent
        Me.smartlbl_max_voltage.BCTextbox = System.Drawing.SystemColors.Window
        Me.smartlbl_max_voltage.DefaultMultUnit = MultiplyUnit.none
        Me.smartlbl_max_voltage.EnableOptionalLabel = False
        Me.smartlbl_max_voltage.FCLabel = System.Drawing.SystemColors.ControlText
        Me.smartlbl_max_voltage.FCOptionalLabel = System.Drawing.SystemColors.ControlText
        Me.smartlbl_max_voltage.FCTextbox = System.Drawing.SystemColors.WindowText
        Me.smartlbl_max_voltage.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.smartlbl_max_voltage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.smartlbl_max_voltage.IsNumericValue = False
        Me.smartlbl_max_voltage.IsObligatedField = False
        Me.smartlbl_max_voltage.Location = New System.Drawing.Point(8, 64)
        Me.smartlbl_max_voltage.Multiline_Textbox = False
        Me.smartlbl_max_voltage.Name = "smartlbl_max_voltage"
        Me.smartlbl_max_voltage.PrintMultiplyUnit = MultiplyUnit.none
        Me.smartlbl_max_voltage.ReplaceCommaByDot = True
        Me.smartlbl_max_voltage.Size = New System.Drawing.Size(188, 24)
        Me.smartlbl_max_voltage.StorageExponent = -3
        Me.smartlbl_max_voltage.TabIndex = 2
        Me.smartlbl_max_voltage.TextboxReadOnly = False
        Me.smartlbl_max_voltage.TextboxXPos = 120
        Me.smartlbl_max_voltage.TLabel = "pulse buffer voltage:"
        Me.smartlbl_max_voltage.ToolTip = Nothing
        Me.smartlbl_max_voltage.TUnit = "V"
        Me.smartlbl_max_voltage.UnitconvertDisabled = False
        Me.smartlbl_max_voltage.UnitLabelXPos = 165
        Me.smartlbl_max_voltage.UnitResolution = 1.0!
        Me.smartlbl_max_voltage.Value = 30000.0R
        Me.smartlbl_max_voltage.ValueText = "30"
        '
        'smartlbl_max_pulse_current
        '
        Me.smartlbl_max_pulse_current.AlignTextbox = System.Windows.Forms.HorizontalAlignment.Right
        Me.smartlbl_max_pulse_current.AllowUserViewUnit = True
        Me.smartlbl_max_pulse_current.BackColor = System.Drawing.Color.Transparent
        Me.smartlbl_max_pulse_current.BCLabel = System.Drawing.Color.Transparent
        Me.smartlbl_max_pulse_current.BCOptionalLabel = System.Drawing.Color.Transparent
        Me.smartlbl_max_pulse_current.BCTextbox = System.Drawing.SystemColors.Window
        Me.smartlbl_max_pulse_current.DefaultMultUnit = MultiplyUnit.none
        Me.smartlbl_max_pulse_current.EnableOptionalLabel = False
        Me.smartlbl_max_pulse_current.FCLabel = System.Drawing.SystemColors.ControlText
        Me.smartlbl_max_pulse_current.FCOptionalLabel = System.Drawing.SystemColors.ControlText
        Me.smartlbl_max_pulse_current.FCTextbox = System.Drawing.SystemColors.WindowText
        Me.smartlbl_max_pulse_current.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.smartlbl_max_pulse_current.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.smartlbl_max_pulse_current.IsNumericValue = False
        Me.smartlbl_max_pulse_current.IsObligatedField = False
        Me.smartlbl_max_pulse_current.Location = New System.Drawing.Point(8, 40)
        Me.smartlbl_max_pulse_current.Multiline_Textbox = False
        Me.smartlbl_max_pulse_current.Name = "smartlbl_max_pulse_current"
        Me.smartlbl_max_pulse_current.PrintMultiplyUnit = MultiplyUnit.none
        Me.smartlbl_max_pulse_current.ReplaceCommaByDot = True
        Me.smartlbl_max_pulse_current.Size = New System.Drawing.Size(188, 24)
        Me.smartlbl_max_pulse_current.StorageExponent = -3
        Me.smartlbl_max_pulse_current.TabIndex = 1
        Me.smartlbl_max_pulse_current.TextboxReadOnly = False
        Me.smartlbl_max_pulse_current.TextboxXPos = 120
        Me.smartlbl_max_pulse_current.TLabel = "max pulse current:"
        Me.smartlbl_max_pulse_current.ToolTip = "Maximum current in pulse mode"
        Me.smartlbl_max_pulse_current.TUnit = "A"
        Me.smartlbl_max_pulse_current.UnitconvertDisabled = False
        Me.smartlbl_max_pulse_current.UnitLabelXPos = 165
        Me.smartlbl_max_pulse_current.UnitResolution = 1.0!
        Me.smartlbl_max_pulse_current.Value = 10000.0R
        Me.smartlbl_max_pulse_current.ValueText = "10"
        '
        'smartlbl_max_cont_current
        '
        Me.smartlbl_max_cont_current.AlignTextbox = System.Windows.Forms.HorizontalAlignment.Right
        Me.smartlbl_max_cont_current.AllowUserViewUnit = True
        Me.smartlbl_max_cont_current.BackColor = System.Drawing.Color.Transparent
        Me.smartlbl_max_cont_current.BCLabel = System.Drawing.Color.Transparent
        Me.smartlbl_max_cont_current.BCOptionalLabel = System.Drawing.Color.Transparent
        Me.smartlbl_max_cont_current.BCTextbox = System.Drawing.SystemColors.Window
        Me.smartlbl_max_cont_current.DefaultMultUnit = MultiplyUnit.none
        Me.smartlbl_max_cont_current.EnableOptionalLabel = False
        Me.smartlbl_max_cont_current.FCLabel = System.Drawing.SystemColors.ControlText
        Me.smartlbl_max_cont_current.FCOptionalLabel = System.Drawing.SystemColors.ControlText
        Me.smartlbl_max_cont_current.FCTextbox = System.Drawing.SystemColors.WindowText
        Me.smartlbl_max_cont_current.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.smartlbl_max_cont_current.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.smartlbl_max_cont_current.IsNumericValue = True
        Me.smartlbl_max_cont_current.IsObligatedField = False
        Me.smartlbl_max_cont_current.Location = New System.Drawing.Point(8, 16)
        Me.smartlbl_max_cont_current.Multiline_Textbox = False
        Me.smartlbl_max_cont_current.Name = "smartlbl_max_cont_current"
        Me.smartlbl_max_cont_current.PrintMultiplyUnit = MultiplyUnit.none
        Me.smartlbl_max_cont_current.ReplaceCommaByDot = True
        Me.smartlbl_max_cont_current.Size = New System.Drawing.Size(188, 24)
        Me.smartlbl_max_cont_current.StorageExponent = -3
        Me.smartlbl_max_cont_current.TabIndex = 0
        Me.smartlbl_max_cont_current.TextboxReadOnly = False
        Me.smartlbl_max_cont_current.TextboxXPos = 120
        Me.smartlbl_max_cont_current.TLabel = "max continuous current:"
        Me.smartlbl_max_cont_current.ToolTip = "Maximum current @100% in continuous mode"
        Me.smartlbl_max_cont_current.TUnit = "A"
        Me.smartlbl_max_cont_current.UnitconvertDisabled = False
        Me.smartlbl_max_cont_current.UnitLabelXPos = 165
        Me.smartlbl_max_cont_current.UnitResolution = 1.0!
        Me.smartlbl_max_cont_current.Value = 780.0R
        Me.smartlbl_max_cont_current.ValueText = "0,78"
        '
        'gbx_pulse_mode_type
        '
        Me.gbx_pulse_mode_type.Controls.Add(Me.rb_shutter_mode_on)
        Me.gbx_pulse_mode_type.Controls.Add(Me.rb_shutter_mode_off)
        Me.gbx_pulse_mode_type.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbx_pulse_mode_type.Location = New System.Drawing.Point(216, 385)
        Me.gbx_pulse_mode_type.Name = "gbx_pulse_mode_type"
        Me.gbx_pulse_mode_type.Size = New System.Drawing.Size(183, 72)
        Me.gbx_pulse_mode_type.TabIndex = 9
        Me.gbx_pulse_mode_type.TabStop = False
        Me.gbx_pulse_mode_type.Text = "pulse duration controlled by: "
        '
        'rb_shutter_mode_on
        '
        Me.rb_shutter_mode_on.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb_shutter_mode_on.Location = New System.Drawing.Point(8, 40)
        Me.rb_shutter_mode_on.Name = "rb_shutter_mode_on"
        Me.rb_shutter_mode_on.Size = New System.Drawing.Size(138, 24)
        Me.rb_shutter_mode_on.TabIndex = 1
        Me.rb_shutter_mode_on.Text = "camera shutter signal"
        '
        'rb_shutter_mode_off
        '
        Me.rb_shutter_mode_off.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb_shutter_mode_off.Location = New System.Drawing.Point(8, 16)
        Me.rb_shutter_mode_off.Name = "rb_shutter_mode_off"
        Me.rb_shutter_mode_off.Size = New System.Drawing.Size(138, 24)
        Me.rb_shutter_mode_off.TabIndex = 0
        Me.rb_shutter_mode_off.Text = "Lightning mini timer"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(88, 35)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 2)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Label5"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(8, 19)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(72, 16)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "trigger signal"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gb_pulse_timing
        '
        Me.gb_pulse_timing.Controls.Add(Me.lbl_end_trig)
        Me.gb_pulse_timing.Controls.Add(Me.smartlbl_t_cooldown)
        Me.gb_pulse_timing.Controls.Add(Me.smartlbl_t_on)
        Me.gb_pulse_timing.Controls.Add(Me.Label13)
        Me.gb_pulse_timing.Controls.Add(Me.Label12)
        Me.gb_pulse_timing.Controls.Add(Me.lbl_ignore_trigger)
        Me.gb_pulse_timing.Controls.Add(Me.lbl_post_off)
        Me.gb_pulse_timing.Controls.Add(Me.lbl_lamp_cooldown)
        Me.gb_pulse_timing.Controls.Add(Me.lbl_lamp_on)
        Me.gb_pulse_timing.Controls.Add(Me.lbl_trig_edge_fall)
        Me.gb_pulse_timing.Controls.Add(Me.lbl_trig_edge_rise)
        Me.gb_pulse_timing.Controls.Add(Me.Label10)
        Me.gb_pulse_timing.Controls.Add(Me.lbl_lamp_delay)
        Me.gb_pulse_timing.Controls.Add(Me.Label11)
        Me.gb_pulse_timing.Controls.Add(Me.lbl_lamp_pre_off)
        Me.gb_pulse_timing.Controls.Add(Me.Label8)
        Me.gb_pulse_timing.Controls.Add(Me.Label7)
        Me.gb_pulse_timing.Controls.Add(Me.Label6)
        Me.gb_pulse_timing.Controls.Add(Me.Label5)
        Me.gb_pulse_timing.Controls.Add(Me.smartlbl_t_delay)
        Me.gb_pulse_timing.Controls.Add(Me.cb_use_pulse_delay)
        Me.gb_pulse_timing.Controls.Add(Me.lbl_ton_is_max)
        Me.gb_pulse_timing.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gb_pulse_timing.Location = New System.Drawing.Point(2, 487)
        Me.gb_pulse_timing.Name = "gb_pulse_timing"
        Me.gb_pulse_timing.Size = New System.Drawing.Size(779, 149)
        Me.gb_pulse_timing.TabIndex = 15
        Me.gb_pulse_timing.TabStop = False
        Me.gb_pulse_timing.Text = "pulse timing"
        '
        'lbl_end_trig
        '
        Me.lbl_end_trig.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lbl_end_trig.Location = New System.Drawing.Point(200, 17)
        Me.lbl_end_trig.Name = "lbl_end_trig"
        Me.lbl_end_trig.Size = New System.Drawing.Size(1, 54)
        Me.lbl_end_trig.TabIndex = 33
        Me.lbl_end_trig.Text = "lbl_t_is_0"
        '
        'smartlbl_t_cooldown
        '
        Me.smartlbl_t_cooldown.AlignTextbox = System.Windows.Forms.HorizontalAlignment.Right
        Me.smartlbl_t_cooldown.AllowUserViewUnit = False
        Me.smartlbl_t_cooldown.BackColor = System.Drawing.Color.Transparent
        Me.smartlbl_t_cooldown.BCLabel = System.Drawing.Color.Transparent
        Me.smartlbl_t_cooldown.BCOptionalLabel = System.Drawing.Color.Transparent
        Me.smartlbl_t_cooldown.BCTextbox = System.Drawing.SystemColors.Window
        Me.smartlbl_t_cooldown.DefaultMultUnit = MultiplyUnit.micro
        Me.smartlbl_t_cooldown.EnableOptionalLabel = False
        Me.smartlbl_t_cooldown.FCLabel = System.Drawing.SystemColors.ControlText
        Me.smartlbl_t_cooldown.FCOptionalLabel = System.Drawing.SystemColors.ControlText
        Me.smartlbl_t_cooldown.FCTextbox = System.Drawing.SystemColors.WindowText
        Me.smartlbl_t_cooldown.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.smartlbl_t_cooldown.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.smartlbl_t_cooldown.IsNumericValue = False
        Me.smartlbl_t_cooldown.IsObligatedField = False
        Me.smartlbl_t_cooldown.Location = New System.Drawing.Point(288, 96)
        Me.smartlbl_t_cooldown.Multiline_Textbox = False
        Me.smartlbl_t_cooldown.Name = "smartlbl_t_cooldown"
        Me.smartlbl_t_cooldown.PrintMultiplyUnit = MultiplyUnit.micro
        Me.smartlbl_t_cooldown.ReplaceCommaByDot = True
        Me.smartlbl_t_cooldown.Size = New System.Drawing.Size(74, 24)
        Me.smartlbl_t_cooldown.StorageExponent = -6
        Me.smartlbl_t_cooldown.TabIndex = 32
        Me.smartlbl_t_cooldown.TextboxReadOnly = False
        Me.smartlbl_t_cooldown.TextboxXPos = 1
        Me.smartlbl_t_cooldown.TLabel = ""
        Me.smartlbl_t_cooldown.ToolTip = Nothing
        Me.smartlbl_t_cooldown.TUnit = "s"
        Me.smartlbl_t_cooldown.UnitconvertDisabled = False
        Me.smartlbl_t_cooldown.UnitLabelXPos = 45
        Me.smartlbl_t_cooldown.UnitResolution = 0.0!
        Me.smartlbl_t_cooldown.Value = 0.0R
        Me.smartlbl_t_cooldown.ValueText = "0"
        '
        'smartlbl_t_on
        '
        Me.smartlbl_t_on.AlignTextbox = System.Windows.Forms.HorizontalAlignment.Right
        Me.smartlbl_t_on.AllowUserViewUnit = True
        Me.smartlbl_t_on.BackColor = System.Drawing.Color.Transparent
        Me.smartlbl_t_on.BCLabel = System.Drawing.Color.Transparent
        Me.smartlbl_t_on.BCOptionalLabel = System.Drawing.Color.Transparent
        Me.smartlbl_t_on.BCTextbox = System.Drawing.SystemColors.Window
        Me.smartlbl_t_on.DefaultMultUnit = MultiplyUnit.micro
        Me.smartlbl_t_on.EnableOptionalLabel = False
        Me.smartlbl_t_on.FCLabel = System.Drawing.SystemColors.ControlText
        Me.smartlbl_t_on.FCOptionalLabel = System.Drawing.SystemColors.ControlText
        Me.smartlbl_t_on.FCTextbox = System.Drawing.SystemColors.WindowText
        Me.smartlbl_t_on.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.smartlbl_t_on.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.smartlbl_t_on.IsNumericValue = False
        Me.smartlbl_t_on.IsObligatedField = False
        Me.smartlbl_t_on.Location = New System.Drawing.Point(216, 96)
        Me.smartlbl_t_on.Multiline_Textbox = False
        Me.smartlbl_t_on.Name = "smartlbl_t_on"
        Me.smartlbl_t_on.PrintMultiplyUnit = MultiplyUnit.micro
        Me.smartlbl_t_on.ReplaceCommaByDot = True
        Me.smartlbl_t_on.Size = New System.Drawing.Size(58, 24)
        Me.smartlbl_t_on.StorageExponent = -6
        Me.smartlbl_t_on.TabIndex = 31
        Me.smartlbl_t_on.TextboxReadOnly = False
        Me.smartlbl_t_on.TextboxXPos = 1
        Me.smartlbl_t_on.TLabel = ""
        Me.smartlbl_t_on.ToolTip = Nothing
        Me.smartlbl_t_on.TUnit = "s"
        Me.smartlbl_t_on.UnitconvertDisabled = False
        Me.smartlbl_t_on.UnitLabelXPos = 35
        Me.smartlbl_t_on.UnitResolution = 0.0!
        Me.smartlbl_t_on.Value = 99.99999999999999R
        Me.smartlbl_t_on.ValueText = "100"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(90, 126)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(40, 16)
        Me.Label13.TabIndex = 30
        Me.Label13.Text = "t=0"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label12.Location = New System.Drawing.Point(136, 11)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(1, 130)
        Me.Label12.TabIndex = 29
        Me.Label12.Text = "lbl_t_is_0"
        '
        'lbl_ignore_trigger
        '
        Me.lbl_ignore_trigger.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lbl_ignore_trigger.Location = New System.Drawing.Point(136, 57)
        Me.lbl_ignore_trigger.Name = "lbl_ignore_trigger"
        Me.lbl_ignore_trigger.Size = New System.Drawing.Size(376, 3)
        Me.lbl_ignore_trigger.TabIndex = 28
        '
        'lbl_post_off
        '
        Me.lbl_post_off.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lbl_post_off.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_post_off.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_post_off.Location = New System.Drawing.Point(512, 72)
        Me.lbl_post_off.Name = "lbl_post_off"
        Me.lbl_post_off.Size = New System.Drawing.Size(80, 20)
        Me.lbl_post_off.TabIndex = 27
        Me.lbl_post_off.Text = "off"
        Me.lbl_post_off.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_lamp_cooldown
        '
        Me.lbl_lamp_cooldown.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lbl_lamp_cooldown.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_lamp_cooldown.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_lamp_cooldown.Location = New System.Drawing.Point(288, 72)
        Me.lbl_lamp_cooldown.Name = "lbl_lamp_cooldown"
        Me.lbl_lamp_cooldown.Size = New System.Drawing.Size(224, 20)
        Me.lbl_lamp_cooldown.TabIndex = 26
        Me.lbl_lamp_cooldown.Text = "cooldown (off)"
        Me.lbl_lamp_cooldown.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_lamp_on
        '
        Me.lbl_lamp_on.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lbl_lamp_on.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_lamp_on.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_lamp_on.Location = New System.Drawing.Point(216, 72)
        Me.lbl_lamp_on.Name = "lbl_lamp_on"
        Me.lbl_lamp_on.Size = New System.Drawing.Size(72, 20)
        Me.lbl_lamp_on.TabIndex = 25
        Me.lbl_lamp_on.Text = "on"
        Me.lbl_lamp_on.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_trig_edge_fall
        '
        Me.lbl_trig_edge_fall.BackColor = System.Drawing.SystemColors.ControlText
        Me.lbl_trig_edge_fall.Location = New System.Drawing.Point(200, 17)
        Me.lbl_trig_edge_fall.Name = "lbl_trig_edge_fall"
        Me.lbl_trig_edge_fall.Size = New System.Drawing.Size(2, 20)
        Me.lbl_trig_edge_fall.TabIndex = 23
        Me.lbl_trig_edge_fall.Text = "Label14"
        '
        'lbl_trig_edge_rise
        '
        Me.lbl_trig_edge_rise.BackColor = System.Drawing.SystemColors.ControlText
        Me.lbl_trig_edge_rise.Location = New System.Drawing.Point(136, 17)
        Me.lbl_trig_edge_rise.Name = "lbl_trig_edge_rise"
        Me.lbl_trig_edge_rise.Size = New System.Drawing.Size(2, 20)
        Me.lbl_trig_edge_rise.TabIndex = 22
        Me.lbl_trig_edge_rise.Text = "Label13"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(8, 51)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(80, 16)
        Me.Label10.TabIndex = 21
        Me.Label10.Text = "trigger ignored"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_lamp_delay
        '
        Me.lbl_lamp_delay.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lbl_lamp_delay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_lamp_delay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_lamp_delay.Location = New System.Drawing.Point(136, 72)
        Me.lbl_lamp_delay.Name = "lbl_lamp_delay"
        Me.lbl_lamp_delay.Size = New System.Drawing.Size(80, 20)
        Me.lbl_lamp_delay.TabIndex = 20
        Me.lbl_lamp_delay.Text = "delay (off)"
        Me.lbl_lamp_delay.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(200, 35)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(392, 2)
        Me.Label11.TabIndex = 19
        Me.Label11.Text = "Label11"
        '
        'lbl_lamp_pre_off
        '
        Me.lbl_lamp_pre_off.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lbl_lamp_pre_off.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_lamp_pre_off.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_lamp_pre_off.Location = New System.Drawing.Point(88, 72)
        Me.lbl_lamp_pre_off.Name = "lbl_lamp_pre_off"
        Me.lbl_lamp_pre_off.Size = New System.Drawing.Size(48, 20)
        Me.lbl_lamp_pre_off.TabIndex = 17
        Me.lbl_lamp_pre_off.Text = "off"
        Me.lbl_lamp_pre_off.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(136, 17)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(64, 2)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Label8"
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(8, 72)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(72, 16)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "output"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'smartlbl_t_delay
        '
        Me.smartlbl_t_delay.AlignTextbox = System.Windows.Forms.HorizontalAlignment.Right
        Me.smartlbl_t_delay.AllowUserViewUnit = False
        Me.smartlbl_t_delay.BackColor = System.Drawing.Color.Transparent
        Me.smartlbl_t_delay.BCLabel = System.Drawing.Color.Transparent
        Me.smartlbl_t_delay.BCOptionalLabel = System.Drawing.Color.Transparent
        Me.smartlbl_t_delay.BCTextbox = System.Drawing.SystemColors.Window
        Me.smartlbl_t_delay.DefaultMultUnit = MultiplyUnit.micro
        Me.smartlbl_t_delay.EnableOptionalLabel = False
        Me.smartlbl_t_delay.FCLabel = System.Drawing.SystemColors.ControlText
        Me.smartlbl_t_delay.FCOptionalLabel = System.Drawing.SystemColors.ControlText
        Me.smartlbl_t_delay.FCTextbox = System.Drawing.SystemColors.WindowText
        Me.smartlbl_t_delay.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.smartlbl_t_delay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.smartlbl_t_delay.IsNumericValue = False
        Me.smartlbl_t_delay.IsObligatedField = False
        Me.smartlbl_t_delay.Location = New System.Drawing.Point(144, 95)
        Me.smartlbl_t_delay.Multiline_Textbox = False
        Me.smartlbl_t_delay.Name = "smartlbl_t_delay"
        Me.smartlbl_t_delay.PrintMultiplyUnit = MultiplyUnit.micro
        Me.smartlbl_t_delay.ReplaceCommaByDot = True
        Me.smartlbl_t_delay.Size = New System.Drawing.Size(64, 24)
        Me.smartlbl_t_delay.StorageExponent = -6
        Me.smartlbl_t_delay.TabIndex = 3
        Me.smartlbl_t_delay.TextboxReadOnly = False
        Me.smartlbl_t_delay.TextboxXPos = 1
        Me.smartlbl_t_delay.TLabel = ""
        Me.smartlbl_t_delay.ToolTip = "Pulse duration (when not in Shutter mode)"
        Me.smartlbl_t_delay.TUnit = "s"
        Me.smartlbl_t_delay.UnitconvertDisabled = False
        Me.smartlbl_t_delay.UnitLabelXPos = 35
        Me.smartlbl_t_delay.UnitResolution = 0.0!
        Me.smartlbl_t_delay.Value = 0.0R
        Me.smartlbl_t_delay.ValueText = "0"
        '
        'cb_use_pulse_delay
        '
        Me.cb_use_pulse_delay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cb_use_pulse_delay.Location = New System.Drawing.Point(144, 121)
        Me.cb_use_pulse_delay.Name = "cb_use_pulse_delay"
        Me.cb_use_pulse_delay.Size = New System.Drawing.Size(104, 18)
        Me.cb_use_pulse_delay.TabIndex = 16
        Me.cb_use_pulse_delay.Text = "use pulse delay"
        '
        'lbl_ton_is_max
        '
        Me.lbl_ton_is_max.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_ton_is_max.Location = New System.Drawing.Point(254, 123)
        Me.lbl_ton_is_max.Name = "lbl_ton_is_max"
        Me.lbl_ton_is_max.Size = New System.Drawing.Size(517, 16)
        Me.lbl_ton_is_max.TabIndex = 19
        Me.lbl_ton_is_max.Text = "Ton is controlled by camera shutter. Maximum is set below the ""on"" area"
        Me.lbl_ton_is_max.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gbx_limitations
        '
        Me.gbx_limitations.Controls.Add(Me.smartlbl_max_lamp_volt)
        Me.gbx_limitations.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbx_limitations.Location = New System.Drawing.Point(405, 385)
        Me.gbx_limitations.Name = "gbx_limitations"
        Me.gbx_limitations.Size = New System.Drawing.Size(293, 72)
        Me.gbx_limitations.TabIndex = 18
        Me.gbx_limitations.TabStop = False
        Me.gbx_limitations.Text = "resulting practical limitations"
        '
        'smartlbl_max_lamp_volt
        '
        Me.smartlbl_max_lamp_volt.AlignTextbox = System.Windows.Forms.HorizontalAlignment.Right
        Me.smartlbl_max_lamp_volt.AllowUserViewUnit = False
        Me.smartlbl_max_lamp_volt.BackColor = System.Drawing.Color.Transparent
        Me.smartlbl_max_lamp_volt.BCLabel = System.Drawing.Color.Transparent
        Me.smartlbl_max_lamp_volt.BCOptionalLabel = System.Drawing.Color.Transparent
        Me.smartlbl_max_lamp_volt.BCTextbox = System.Drawing.SystemColors.Control
        Me.smartlbl_max_lamp_volt.DefaultMultUnit = MultiplyUnit.none
        Me.smartlbl_max_lamp_volt.EnableOptionalLabel = False
        Me.smartlbl_max_lamp_volt.FCLabel = System.Drawing.SystemColors.ControlText
        Me.smartlbl_max_lamp_volt.FCOptionalLabel = System.Drawing.SystemColors.ControlText
        Me.smartlbl_max_lamp_volt.FCTextbox = System.Drawing.SystemColors.WindowText
        Me.smartlbl_max_lamp_volt.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.smartlbl_max_lamp_volt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.smartlbl_max_lamp_volt.IsNumericValue = True
        Me.smartlbl_max_lamp_volt.IsObligatedField = False
        Me.smartlbl_max_lamp_volt.Location = New System.Drawing.Point(8, 19)
        Me.smartlbl_max_lamp_volt.Multiline_Textbox = False
        Me.smartlbl_max_lamp_volt.Name = "smartlbl_max_lamp_volt"
        Me.smartlbl_max_lamp_volt.PrintMultiplyUnit = MultiplyUnit.none
        Me.smartlbl_max_lamp_volt.ReplaceCommaByDot = True
        Me.smartlbl_max_lamp_volt.Size = New System.Drawing.Size(279, 21)
        Me.smartlbl_max_lamp_volt.StorageExponent = -3
        Me.smartlbl_max_lamp_volt.TabIndex = 4
        Me.smartlbl_max_lamp_volt.TextboxReadOnly = True
        Me.smartlbl_max_lamp_volt.TextboxXPos = 220
        Me.smartlbl_max_lamp_volt.TLabel = "min lamp voltage available for current source:"
        Me.smartlbl_max_lamp_volt.ToolTip = Nothing
        Me.smartlbl_max_lamp_volt.TUnit = "V"
        Me.smartlbl_max_lamp_volt.UnitconvertDisabled = False
        Me.smartlbl_max_lamp_volt.UnitLabelXPos = 255
        Me.smartlbl_max_lamp_volt.UnitResolution = 0.0!
        Me.smartlbl_max_lamp_volt.Value = 30000.0R
        Me.smartlbl_max_lamp_volt.ValueText = "30"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(213, 350)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(490, 22)
        Me.Label3.TabIndex = 20
        Me.Label3.Text = "press enter in textbox to apply setting (if auto update enabled)"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btn_defaults
        '
        Me.btn_defaults.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_defaults.Location = New System.Drawing.Point(8, 24)
        Me.btn_defaults.Name = "btn_defaults"
        Me.btn_defaults.Size = New System.Drawing.Size(120, 24)
        Me.btn_defaults.TabIndex = 22
        Me.btn_defaults.Text = "set to factory defaults"
        '
        'gb_setting_profile
        '
        Me.gb_setting_profile.Controls.Add(Me.btn_storage2comp)
        Me.gb_setting_profile.Controls.Add(Me.btn_comp2storage)
        Me.gb_setting_profile.Controls.Add(Me.pb_computer2)
        Me.gb_setting_profile.Controls.Add(Me.pb_storage)
        Me.gb_setting_profile.Controls.Add(Me.btn_defaults)
        Me.gb_setting_profile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gb_setting_profile.Location = New System.Drawing.Point(3, 642)
        Me.gb_setting_profile.Name = "gb_setting_profile"
        Me.gb_setting_profile.Size = New System.Drawing.Size(779, 90)
        Me.gb_setting_profile.TabIndex = 23
        Me.gb_setting_profile.TabStop = False
        Me.gb_setting_profile.Text = "Settings profiles"
        '
        'btn_storage2comp
        '
        Me.btn_storage2comp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_storage2comp.Location = New System.Drawing.Point(528, 61)
        Me.btn_storage2comp.Name = "btn_storage2comp"
        Me.btn_storage2comp.Size = New System.Drawing.Size(72, 22)
        Me.btn_storage2comp.TabIndex = 38
        Me.btn_storage2comp.Text = "<----"
        Me.btn_storage2comp.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btn_comp2storage
        '
        Me.btn_comp2storage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_comp2storage.Location = New System.Drawing.Point(528, 10)
        Me.btn_comp2storage.Name = "btn_comp2storage"
        Me.btn_comp2storage.Size = New System.Drawing.Size(72, 22)
        Me.btn_comp2storage.TabIndex = 37
        Me.btn_comp2storage.Text = "---->"
        Me.btn_comp2storage.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pb_computer2
        '
        Me.pb_computer2.BackgroundImage = CType(resources.GetObject("pb_computer2.BackgroundImage"), System.Drawing.Image)
        Me.pb_computer2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pb_computer2.Location = New System.Drawing.Point(451, 11)
        Me.pb_computer2.Name = "pb_computer2"
        Me.pb_computer2.Size = New System.Drawing.Size(71, 72)
        Me.pb_computer2.TabIndex = 36
        Me.pb_computer2.TabStop = False
        '
        'pb_storage
        '
        Me.pb_storage.BackgroundImage = CType(resources.GetObject("pb_storage.BackgroundImage"), System.Drawing.Image)
        Me.pb_storage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pb_storage.Location = New System.Drawing.Point(604, 14)
        Me.pb_storage.Name = "pb_storage"
        Me.pb_storage.Size = New System.Drawing.Size(66, 69)
        Me.pb_storage.TabIndex = 35
        Me.pb_storage.TabStop = False
        '
        'lbl_bottom_line
        '
        Me.lbl_bottom_line.BackColor = System.Drawing.SystemColors.InfoText
        Me.lbl_bottom_line.Location = New System.Drawing.Point(0, 747)
        Me.lbl_bottom_line.Name = "lbl_bottom_line"
        Me.lbl_bottom_line.Size = New System.Drawing.Size(800, 3)
        Me.lbl_bottom_line.TabIndex = 24
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(124, 319)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(463, 24)
        Me.Label9.TabIndex = 25
        Me.Label9.Text = "! Caution: incorrect settings in expert mode can damage the lamp and/or driver !"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gb_status
        '
        Me.gb_status.Controls.Add(Me.tb_diags)
        Me.gb_status.Location = New System.Drawing.Point(2, 218)
        Me.gb_status.Name = "gb_status"
        Me.gb_status.Size = New System.Drawing.Size(780, 98)
        Me.gb_status.TabIndex = 27
        Me.gb_status.TabStop = False
        '
        'tb_diags
        '
        Me.tb_diags.Location = New System.Drawing.Point(8, 12)
        Me.tb_diags.Multiline = True
        Me.tb_diags.Name = "tb_diags"
        Me.tb_diags.ReadOnly = True
        Me.tb_diags.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tb_diags.Size = New System.Drawing.Size(688, 74)
        Me.tb_diags.TabIndex = 17
        '
        'gb_trig_source
        '
        Me.gb_trig_source.Controls.Add(Me.rb_trigger_from_cam)
        Me.gb_trig_source.Controls.Add(Me.RB_trigger_from_enable)
        Me.gb_trig_source.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gb_trig_source.Location = New System.Drawing.Point(112, 149)
        Me.gb_trig_source.Name = "gb_trig_source"
        Me.gb_trig_source.Size = New System.Drawing.Size(107, 63)
        Me.gb_trig_source.TabIndex = 9
        Me.gb_trig_source.TabStop = False
        Me.gb_trig_source.Text = "Trigger from"
        '
        'rb_trigger_from_cam
        '
        Me.rb_trigger_from_cam.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb_trigger_from_cam.Location = New System.Drawing.Point(8, 35)
        Me.rb_trigger_from_cam.Name = "rb_trigger_from_cam"
        Me.rb_trigger_from_cam.Size = New System.Drawing.Size(93, 24)
        Me.rb_trigger_from_cam.TabIndex = 1
        Me.rb_trigger_from_cam.Text = "cam exposure"
        '
        'RB_trigger_from_enable
        '
        Me.RB_trigger_from_enable.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_trigger_from_enable.Location = New System.Drawing.Point(8, 16)
        Me.RB_trigger_from_enable.Name = "RB_trigger_from_enable"
        Me.RB_trigger_from_enable.Size = New System.Drawing.Size(85, 24)
        Me.RB_trigger_from_enable.TabIndex = 0
        Me.RB_trigger_from_enable.Text = "enable input"
        '
        'frm_main
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(794, 756)
        Me.Controls.Add(Me.gb_trig_source)
        Me.Controls.Add(Me.gb_status)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.lbl_bottom_line)
        Me.Controls.Add(Me.gb_setting_profile)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.gbx_limitations)
        Me.Controls.Add(Me.gb_pulse_timing)
        Me.Controls.Add(Me.gbx_limit_settings)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lbl_start_expert_area)
        Me.Controls.Add(Me.cb_enable_expert_mode)
        Me.Controls.Add(Me.gbx_working_mode)
        Me.Controls.Add(Me.gbx_set_current_pct)
        Me.Controls.Add(Me.gbx_connect)
        Me.Controls.Add(Me.gbx_pulse_mode_type)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frm_main"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Lightning config tool V1.9.0"
        Me.gbx_connect.ResumeLayout(False)
        Me.gb_selected_product.ResumeLayout(False)
        Me.gb_selected_product.PerformLayout()
        CType(Me.pb_computer1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_LM10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sld_current_pct, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbx_set_current_pct.ResumeLayout(False)
        Me.gbx_working_mode.ResumeLayout(False)
        Me.gbx_limit_settings.ResumeLayout(False)
        Me.gbx_pulse_mode_type.ResumeLayout(False)
        Me.gb_pulse_timing.ResumeLayout(False)
        Me.gbx_limitations.ResumeLayout(False)
        Me.gb_setting_profile.ResumeLayout(False)
        CType(Me.pb_computer2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_storage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gb_status.ResumeLayout(False)
        Me.gb_status.PerformLayout()
        Me.gb_trig_source.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
