<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DefaultMisc
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents grpBaselineparameters As System.Windows.Forms.GroupBox
    Friend WithEvents grpShorelineparameters As System.Windows.Forms.GroupBox
    Friend WithEvents picOffshorebaselines As System.Windows.Forms.PictureBox
    Friend WithEvents picOnshorebaselines As System.Windows.Forms.PictureBox
    Friend WithEvents picClosestintersection As System.Windows.Forms.PictureBox
    Friend WithEvents picFurthestintersection As System.Windows.Forms.PictureBox
    Friend WithEvents radOnshore As System.Windows.Forms.RadioButton
    Friend WithEvents radOffshore As System.Windows.Forms.RadioButton
    Friend WithEvents radFurthest As System.Windows.Forms.RadioButton
    Friend WithEvents radClosest As System.Windows.Forms.RadioButton
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnDefaults As System.Windows.Forms.Button
    Friend WithEvents grpSettransectparameters As System.Windows.Forms.GroupBox
    Friend WithEvents txtTwoLegLength As AMS.TextBox.NumericTextBox
    Friend WithEvents txtTransectSpacing As AMS.TextBox.NumericTextBox
    Friend WithEvents lblTwoleggedtransectlength As System.Windows.Forms.Label
    Friend WithEvents txtTransectLength As AMS.TextBox.NumericTextBox
    Friend WithEvents cmbCastDirection As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblSimpletransectlength As System.Windows.Forms.Label
    Friend WithEvents lblDistancemeters As System.Windows.Forms.Label
    Friend WithEvents lblTwoleggedlength As System.Windows.Forms.Label
    Friend WithEvents lblSimplelengthmeters As System.Windows.Forms.Label
    Friend WithEvents lblDefaulttransectdistance As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DefaultMisc))
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOk = New System.Windows.Forms.Button
        Me.grpBaselineparameters = New System.Windows.Forms.GroupBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.radOnOff = New System.Windows.Forms.RadioButton
        Me.picOffshorebaselines = New System.Windows.Forms.PictureBox
        Me.picOnshorebaselines = New System.Windows.Forms.PictureBox
        Me.radOnshore = New System.Windows.Forms.RadioButton
        Me.radOffshore = New System.Windows.Forms.RadioButton
        Me.grpShorelineparameters = New System.Windows.Forms.GroupBox
        Me.picClosestintersection = New System.Windows.Forms.PictureBox
        Me.picFurthestintersection = New System.Windows.Forms.PictureBox
        Me.radFurthest = New System.Windows.Forms.RadioButton
        Me.radClosest = New System.Windows.Forms.RadioButton
        Me.btnBack = New System.Windows.Forms.Button
        Me.btnDefaults = New System.Windows.Forms.Button
        Me.grpSettransectparameters = New System.Windows.Forms.GroupBox
        Me.btnColor = New System.Windows.Forms.Button
        Me.panColor = New System.Windows.Forms.Panel
        Me.numUpDownWidth = New System.Windows.Forms.NumericUpDown
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtTwoLegLength = New AMS.TextBox.NumericTextBox
        Me.txtTransectSpacing = New AMS.TextBox.NumericTextBox
        Me.txtTransectLength = New AMS.TextBox.NumericTextBox
        Me.cmbCastDirection = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblSimpletransectlength = New System.Windows.Forms.Label
        Me.lblDistancemeters = New System.Windows.Forms.Label
        Me.lblTwoleggedtransectlength = New System.Windows.Forms.Label
        Me.lblTwoleggedlength = New System.Windows.Forms.Label
        Me.lblSimplelengthmeters = New System.Windows.Forms.Label
        Me.lblDefaulttransectdistance = New System.Windows.Forms.Label
        Me.grpBaselineparameters.SuspendLayout()
        Me.grpShorelineparameters.SuspendLayout()
        Me.grpSettransectparameters.SuspendLayout()
        CType(Me.numUpDownWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(304, 552)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 27
        Me.btnCancel.Text = "Cancel"
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(223, 552)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.TabIndex = 26
        Me.btnOk.Text = "OK"
        '
        'grpBaselineparameters
        '
        Me.grpBaselineparameters.Controls.Add(Me.PictureBox1)
        Me.grpBaselineparameters.Controls.Add(Me.radOnOff)
        Me.grpBaselineparameters.Controls.Add(Me.picOffshorebaselines)
        Me.grpBaselineparameters.Controls.Add(Me.picOnshorebaselines)
        Me.grpBaselineparameters.Controls.Add(Me.radOnshore)
        Me.grpBaselineparameters.Controls.Add(Me.radOffshore)
        Me.grpBaselineparameters.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpBaselineparameters.Location = New System.Drawing.Point(16, 200)
        Me.grpBaselineparameters.Name = "grpBaselineparameters"
        Me.grpBaselineparameters.Size = New System.Drawing.Size(360, 144)
        Me.grpBaselineparameters.TabIndex = 27
        Me.grpBaselineparameters.TabStop = False
        Me.grpBaselineparameters.Text = "Baseline parameters"
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(242, 64)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(104, 70)
        Me.PictureBox1.TabIndex = 15
        Me.PictureBox1.TabStop = False
        '
        'radOnOff
        '
        Me.radOnOff.Location = New System.Drawing.Point(240, 24)
        Me.radOnOff.Name = "radOnOff"
        Me.radOnOff.Size = New System.Drawing.Size(96, 32)
        Me.radOnOff.TabIndex = 14
        Me.radOnOff.Text = "On-shore/ Off-shore"
        '
        'picOffshorebaselines
        '
        Me.picOffshorebaselines.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picOffshorebaselines.Image = CType(resources.GetObject("picOffshorebaselines.Image"), System.Drawing.Image)
        Me.picOffshorebaselines.Location = New System.Drawing.Point(15, 64)
        Me.picOffshorebaselines.Name = "picOffshorebaselines"
        Me.picOffshorebaselines.Size = New System.Drawing.Size(105, 70)
        Me.picOffshorebaselines.TabIndex = 4
        Me.picOffshorebaselines.TabStop = False
        '
        'picOnshorebaselines
        '
        Me.picOnshorebaselines.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picOnshorebaselines.Image = CType(resources.GetObject("picOnshorebaselines.Image"), System.Drawing.Image)
        Me.picOnshorebaselines.Location = New System.Drawing.Point(129, 64)
        Me.picOnshorebaselines.Name = "picOnshorebaselines"
        Me.picOnshorebaselines.Size = New System.Drawing.Size(105, 70)
        Me.picOnshorebaselines.TabIndex = 3
        Me.picOnshorebaselines.TabStop = False
        '
        'radOnshore
        '
        Me.radOnshore.Checked = True
        Me.radOnshore.Location = New System.Drawing.Point(128, 24)
        Me.radOnshore.Name = "radOnshore"
        Me.radOnshore.Size = New System.Drawing.Size(104, 32)
        Me.radOnshore.TabIndex = 13
        Me.radOnshore.TabStop = True
        Me.radOnshore.Text = "  On-shore baselines"
        '
        'radOffshore
        '
        Me.radOffshore.Location = New System.Drawing.Point(16, 24)
        Me.radOffshore.Name = "radOffshore"
        Me.radOffshore.Size = New System.Drawing.Size(112, 32)
        Me.radOffshore.TabIndex = 12
        Me.radOffshore.Text = "  Off-shore baselines"
        '
        'grpShorelineparameters
        '
        Me.grpShorelineparameters.Controls.Add(Me.picClosestintersection)
        Me.grpShorelineparameters.Controls.Add(Me.picFurthestintersection)
        Me.grpShorelineparameters.Controls.Add(Me.radFurthest)
        Me.grpShorelineparameters.Controls.Add(Me.radClosest)
        Me.grpShorelineparameters.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpShorelineparameters.Location = New System.Drawing.Point(16, 352)
        Me.grpShorelineparameters.Name = "grpShorelineparameters"
        Me.grpShorelineparameters.Size = New System.Drawing.Size(360, 160)
        Me.grpShorelineparameters.TabIndex = 28
        Me.grpShorelineparameters.TabStop = False
        Me.grpShorelineparameters.Text = "Shoreline parameters"
        '
        'picClosestintersection
        '
        Me.picClosestintersection.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picClosestintersection.Image = CType(resources.GetObject("picClosestintersection.Image"), System.Drawing.Image)
        Me.picClosestintersection.Location = New System.Drawing.Point(16, 56)
        Me.picClosestintersection.Name = "picClosestintersection"
        Me.picClosestintersection.Size = New System.Drawing.Size(144, 96)
        Me.picClosestintersection.TabIndex = 4
        Me.picClosestintersection.TabStop = False
        '
        'picFurthestintersection
        '
        Me.picFurthestintersection.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picFurthestintersection.Image = CType(resources.GetObject("picFurthestintersection.Image"), System.Drawing.Image)
        Me.picFurthestintersection.Location = New System.Drawing.Point(200, 56)
        Me.picFurthestintersection.Name = "picFurthestintersection"
        Me.picFurthestintersection.Size = New System.Drawing.Size(144, 96)
        Me.picFurthestintersection.TabIndex = 3
        Me.picFurthestintersection.TabStop = False
        '
        'radFurthest
        '
        Me.radFurthest.Location = New System.Drawing.Point(200, 24)
        Me.radFurthest.Name = "radFurthest"
        Me.radFurthest.Size = New System.Drawing.Size(152, 24)
        Me.radFurthest.TabIndex = 15
        Me.radFurthest.Text = "  Farthest intersection"
        '
        'radClosest
        '
        Me.radClosest.Checked = True
        Me.radClosest.Location = New System.Drawing.Point(16, 24)
        Me.radClosest.Name = "radClosest"
        Me.radClosest.Size = New System.Drawing.Size(152, 24)
        Me.radClosest.TabIndex = 14
        Me.radClosest.TabStop = True
        Me.radClosest.Text = "  Closest intersection"
        '
        'btnBack
        '
        Me.btnBack.Location = New System.Drawing.Point(142, 552)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.TabIndex = 25
        Me.btnBack.Text = "< Back"
        '
        'btnDefaults
        '
        Me.btnDefaults.Location = New System.Drawing.Point(24, 552)
        Me.btnDefaults.Name = "btnDefaults"
        Me.btnDefaults.Size = New System.Drawing.Size(112, 23)
        Me.btnDefaults.TabIndex = 29
        Me.btnDefaults.Text = "Make Default"
        '
        'grpSettransectparameters
        '
        Me.grpSettransectparameters.BackColor = System.Drawing.SystemColors.Control
        Me.grpSettransectparameters.Controls.Add(Me.btnColor)
        Me.grpSettransectparameters.Controls.Add(Me.panColor)
        Me.grpSettransectparameters.Controls.Add(Me.numUpDownWidth)
        Me.grpSettransectparameters.Controls.Add(Me.Label4)
        Me.grpSettransectparameters.Controls.Add(Me.Label3)
        Me.grpSettransectparameters.Controls.Add(Me.txtTwoLegLength)
        Me.grpSettransectparameters.Controls.Add(Me.txtTransectSpacing)
        Me.grpSettransectparameters.Controls.Add(Me.txtTransectLength)
        Me.grpSettransectparameters.Controls.Add(Me.cmbCastDirection)
        Me.grpSettransectparameters.Controls.Add(Me.Label1)
        Me.grpSettransectparameters.Controls.Add(Me.lblSimpletransectlength)
        Me.grpSettransectparameters.Controls.Add(Me.lblDistancemeters)
        Me.grpSettransectparameters.Controls.Add(Me.lblTwoleggedtransectlength)
        Me.grpSettransectparameters.Controls.Add(Me.lblTwoleggedlength)
        Me.grpSettransectparameters.Controls.Add(Me.lblSimplelengthmeters)
        Me.grpSettransectparameters.Controls.Add(Me.lblDefaulttransectdistance)
        Me.grpSettransectparameters.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpSettransectparameters.Location = New System.Drawing.Point(16, 8)
        Me.grpSettransectparameters.Name = "grpSettransectparameters"
        Me.grpSettransectparameters.Size = New System.Drawing.Size(360, 184)
        Me.grpSettransectparameters.TabIndex = 30
        Me.grpSettransectparameters.TabStop = False
        Me.grpSettransectparameters.Text = "Set transect parameters"
        '
        'btnColor
        '
        Me.btnColor.Image = CType(resources.GetObject("btnColor.Image"), System.Drawing.Image)
        Me.btnColor.Location = New System.Drawing.Point(128, 152)
        Me.btnColor.Name = "btnColor"
        Me.btnColor.Size = New System.Drawing.Size(16, 22)
        Me.btnColor.TabIndex = 26
        '
        'panColor
        '
        Me.panColor.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.panColor.Location = New System.Drawing.Point(96, 152)
        Me.panColor.Name = "panColor"
        Me.panColor.Size = New System.Drawing.Size(32, 22)
        Me.panColor.TabIndex = 25
        '
        'numUpDownWidth
        '
        Me.numUpDownWidth.DecimalPlaces = 1
        Me.numUpDownWidth.Location = New System.Drawing.Point(296, 152)
        Me.numUpDownWidth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numUpDownWidth.Name = "numUpDownWidth"
        Me.numUpDownWidth.Size = New System.Drawing.Size(48, 22)
        Me.numUpDownWidth.TabIndex = 24
        Me.numUpDownWidth.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(240, 152)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(43, 18)
        Me.Label4.TabIndex = 23
        Me.Label4.Text = "Width:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(48, 152)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 18)
        Me.Label3.TabIndex = 22
        Me.Label3.Text = "Color:"
        '
        'txtTwoLegLength
        '
        Me.txtTwoLegLength.AllowNegative = True
        Me.txtTwoLegLength.DigitsInGroup = 0
        Me.txtTwoLegLength.Flags = 0
        Me.txtTwoLegLength.Location = New System.Drawing.Point(224, 88)
        Me.txtTwoLegLength.MaxDecimalPlaces = 4
        Me.txtTwoLegLength.MaxWholeDigits = 9
        Me.txtTwoLegLength.Name = "txtTwoLegLength"
        Me.txtTwoLegLength.Prefix = ""
        Me.txtTwoLegLength.RangeMax = 1.7976931348623157E+308
        Me.txtTwoLegLength.RangeMin = -1.7976931348623157E+308
        Me.txtTwoLegLength.Size = New System.Drawing.Size(64, 22)
        Me.txtTwoLegLength.TabIndex = 21
        Me.txtTwoLegLength.Text = "250.0"
        '
        'txtTransectSpacing
        '
        Me.txtTransectSpacing.AllowNegative = True
        Me.txtTransectSpacing.DigitsInGroup = 0
        Me.txtTransectSpacing.Flags = 0
        Me.txtTransectSpacing.Location = New System.Drawing.Point(224, 24)
        Me.txtTransectSpacing.MaxDecimalPlaces = 4
        Me.txtTransectSpacing.MaxWholeDigits = 9
        Me.txtTransectSpacing.Name = "txtTransectSpacing"
        Me.txtTransectSpacing.Prefix = ""
        Me.txtTransectSpacing.RangeMax = 1.7976931348623157E+308
        Me.txtTransectSpacing.RangeMin = -1.7976931348623157E+308
        Me.txtTransectSpacing.Size = New System.Drawing.Size(64, 22)
        Me.txtTransectSpacing.TabIndex = 20
        Me.txtTransectSpacing.Text = "100.0"
        '
        'txtTransectLength
        '
        Me.txtTransectLength.AllowNegative = True
        Me.txtTransectLength.DigitsInGroup = 0
        Me.txtTransectLength.Flags = 0
        Me.txtTransectLength.Location = New System.Drawing.Point(224, 56)
        Me.txtTransectLength.MaxDecimalPlaces = 4
        Me.txtTransectLength.MaxWholeDigits = 9
        Me.txtTransectLength.Name = "txtTransectLength"
        Me.txtTransectLength.Prefix = ""
        Me.txtTransectLength.RangeMax = 1.7976931348623157E+308
        Me.txtTransectLength.RangeMin = -1.7976931348623157E+308
        Me.txtTransectLength.Size = New System.Drawing.Size(64, 22)
        Me.txtTransectLength.TabIndex = 19
        Me.txtTransectLength.Text = "250.0"
        '
        'cmbCastDirection
        '
        Me.cmbCastDirection.Items.AddRange(New Object() {"Right", "Left"})
        Me.cmbCastDirection.Location = New System.Drawing.Point(224, 120)
        Me.cmbCastDirection.Name = "cmbCastDirection"
        Me.cmbCastDirection.Size = New System.Drawing.Size(128, 24)
        Me.cmbCastDirection.TabIndex = 17
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(32, 128)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(101, 18)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Direction of cast"
        '
        'lblSimpletransectlength
        '
        Me.lblSimpletransectlength.AutoSize = True
        Me.lblSimpletransectlength.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSimpletransectlength.Location = New System.Drawing.Point(112, 56)
        Me.lblSimpletransectlength.Name = "lblSimpletransectlength"
        Me.lblSimpletransectlength.Size = New System.Drawing.Size(97, 18)
        Me.lblSimpletransectlength.TabIndex = 4
        Me.lblSimpletransectlength.Text = "Transect length"
        Me.lblSimpletransectlength.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblDistancemeters
        '
        Me.lblDistancemeters.AutoSize = True
        Me.lblDistancemeters.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDistancemeters.Location = New System.Drawing.Point(296, 26)
        Me.lblDistancemeters.Name = "lblDistancemeters"
        Me.lblDistancemeters.Size = New System.Drawing.Size(46, 18)
        Me.lblDistancemeters.TabIndex = 13
        Me.lblDistancemeters.Text = "meters"
        Me.lblDistancemeters.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblTwoleggedtransectlength
        '
        Me.lblTwoleggedtransectlength.AutoSize = True
        Me.lblTwoleggedtransectlength.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTwoleggedtransectlength.Location = New System.Drawing.Point(32, 90)
        Me.lblTwoleggedtransectlength.Name = "lblTwoleggedtransectlength"
        Me.lblTwoleggedtransectlength.Size = New System.Drawing.Size(175, 18)
        Me.lblTwoleggedtransectlength.TabIndex = 5
        Me.lblTwoleggedtransectlength.Text = "Baseline smoothing distance"
        Me.lblTwoleggedtransectlength.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblTwoleggedlength
        '
        Me.lblTwoleggedlength.AutoSize = True
        Me.lblTwoleggedlength.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTwoleggedlength.Location = New System.Drawing.Point(296, 90)
        Me.lblTwoleggedlength.Name = "lblTwoleggedlength"
        Me.lblTwoleggedlength.Size = New System.Drawing.Size(46, 18)
        Me.lblTwoleggedlength.TabIndex = 15
        Me.lblTwoleggedlength.Text = "meters"
        Me.lblTwoleggedlength.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblSimplelengthmeters
        '
        Me.lblSimplelengthmeters.AutoSize = True
        Me.lblSimplelengthmeters.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSimplelengthmeters.Location = New System.Drawing.Point(296, 58)
        Me.lblSimplelengthmeters.Name = "lblSimplelengthmeters"
        Me.lblSimplelengthmeters.Size = New System.Drawing.Size(46, 18)
        Me.lblSimplelengthmeters.TabIndex = 14
        Me.lblSimplelengthmeters.Text = "meters"
        Me.lblSimplelengthmeters.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblDefaulttransectdistance
        '
        Me.lblDefaulttransectdistance.AutoSize = True
        Me.lblDefaulttransectdistance.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDefaulttransectdistance.Location = New System.Drawing.Point(104, 24)
        Me.lblDefaulttransectdistance.Name = "lblDefaulttransectdistance"
        Me.lblDefaulttransectdistance.Size = New System.Drawing.Size(107, 18)
        Me.lblDefaulttransectdistance.TabIndex = 3
        Me.lblDefaulttransectdistance.Text = "Transect spacing"
        Me.lblDefaulttransectdistance.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'DefaultMisc
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(386, 582)
        Me.Controls.Add(Me.grpSettransectparameters)
        Me.Controls.Add(Me.btnDefaults)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.grpShorelineparameters)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.grpBaselineparameters)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DefaultMisc"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Edit Default Parameters"
        Me.TopMost = True
        Me.grpBaselineparameters.ResumeLayout(False)
        Me.grpShorelineparameters.ResumeLayout(False)
        Me.grpSettransectparameters.ResumeLayout(False)
        CType(Me.numUpDownWidth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnColor As System.Windows.Forms.Button
    Friend WithEvents panColor As System.Windows.Forms.Panel
    Friend WithEvents numUpDownWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents radOnOff As System.Windows.Forms.RadioButton
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

End Class
