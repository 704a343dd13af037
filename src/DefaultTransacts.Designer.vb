<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DefaultTransacts
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents grpSelectfeatureclass As System.Windows.Forms.GroupBox
    Friend WithEvents grpSetdataaccuracy As System.Windows.Forms.GroupBox
    Friend WithEvents lblShorelinedatefield As System.Windows.Forms.Label
    Friend WithEvents lblShorelineaccuracyfield As System.Windows.Forms.Label
    Friend WithEvents lblShorelinefeatureclass As System.Windows.Forms.Label
    Friend WithEvents lblBaselinefeatureclass As System.Windows.Forms.Label
    Friend WithEvents lblDefaultdataaccuracy As System.Windows.Forms.Label
    Friend WithEvents lblPlusminusmeters As System.Windows.Forms.Label
    Friend WithEvents cmbShorelineFC As System.Windows.Forms.ComboBox
    Friend WithEvents cmbBaselineFC As System.Windows.Forms.ComboBox
    Friend WithEvents cmbDateField As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAccuracyField As System.Windows.Forms.ComboBox
    Friend WithEvents txtDefaultAccuracy As AMS.TextBox.NumericTextBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnRestore As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboCI As System.Windows.Forms.ComboBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.grpSelectfeatureclass = New System.Windows.Forms.GroupBox()
        Me.cmbDateField = New System.Windows.Forms.ComboBox()
        Me.cmbAccuracyField = New System.Windows.Forms.ComboBox()
        Me.cmbShorelineFC = New System.Windows.Forms.ComboBox()
        Me.cmbBaselineFC = New System.Windows.Forms.ComboBox()
        Me.lblShorelinedatefield = New System.Windows.Forms.Label()
        Me.lblShorelineaccuracyfield = New System.Windows.Forms.Label()
        Me.lblShorelinefeatureclass = New System.Windows.Forms.Label()
        Me.lblBaselinefeatureclass = New System.Windows.Forms.Label()
        Me.grpSetdataaccuracy = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboCI = New System.Windows.Forms.ComboBox()
        Me.txtDefaultAccuracy = New AMS.TextBox.NumericTextBox()
        Me.lblDefaultdataaccuracy = New System.Windows.Forms.Label()
        Me.lblPlusminusmeters = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnRestore = New System.Windows.Forms.Button()
        Me.grpSelectfeatureclass.SuspendLayout()
        Me.grpSetdataaccuracy.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpSelectfeatureclass
        '
        Me.grpSelectfeatureclass.BackColor = System.Drawing.SystemColors.Control
        Me.grpSelectfeatureclass.Controls.Add(Me.cmbDateField)
        Me.grpSelectfeatureclass.Controls.Add(Me.cmbAccuracyField)
        Me.grpSelectfeatureclass.Controls.Add(Me.cmbShorelineFC)
        Me.grpSelectfeatureclass.Controls.Add(Me.cmbBaselineFC)
        Me.grpSelectfeatureclass.Controls.Add(Me.lblShorelinedatefield)
        Me.grpSelectfeatureclass.Controls.Add(Me.lblShorelineaccuracyfield)
        Me.grpSelectfeatureclass.Controls.Add(Me.lblShorelinefeatureclass)
        Me.grpSelectfeatureclass.Controls.Add(Me.lblBaselinefeatureclass)
        Me.grpSelectfeatureclass.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpSelectfeatureclass.Location = New System.Drawing.Point(16, 8)
        Me.grpSelectfeatureclass.Name = "grpSelectfeatureclass"
        Me.grpSelectfeatureclass.Size = New System.Drawing.Size(360, 192)
        Me.grpSelectfeatureclass.TabIndex = 27
        Me.grpSelectfeatureclass.TabStop = False
        Me.grpSelectfeatureclass.Text = "Select feature classes"
        '
        'cmbDateField
        '
        Me.cmbDateField.Location = New System.Drawing.Point(200, 160)
        Me.cmbDateField.Name = "cmbDateField"
        Me.cmbDateField.Size = New System.Drawing.Size(152, 24)
        Me.cmbDateField.Sorted = True
        Me.cmbDateField.TabIndex = 5
        '
        'cmbAccuracyField
        '
        Me.cmbAccuracyField.Location = New System.Drawing.Point(200, 128)
        Me.cmbAccuracyField.Name = "cmbAccuracyField"
        Me.cmbAccuracyField.Size = New System.Drawing.Size(152, 24)
        Me.cmbAccuracyField.Sorted = True
        Me.cmbAccuracyField.TabIndex = 4
        '
        'cmbShorelineFC
        '
        Me.cmbShorelineFC.Location = New System.Drawing.Point(40, 94)
        Me.cmbShorelineFC.Name = "cmbShorelineFC"
        Me.cmbShorelineFC.Size = New System.Drawing.Size(312, 24)
        Me.cmbShorelineFC.Sorted = True
        Me.cmbShorelineFC.TabIndex = 3
        '
        'cmbBaselineFC
        '
        Me.cmbBaselineFC.Location = New System.Drawing.Point(40, 44)
        Me.cmbBaselineFC.Name = "cmbBaselineFC"
        Me.cmbBaselineFC.Size = New System.Drawing.Size(312, 24)
        Me.cmbBaselineFC.Sorted = True
        Me.cmbBaselineFC.TabIndex = 2
        '
        'lblShorelinedatefield
        '
        Me.lblShorelinedatefield.AutoSize = True
        Me.lblShorelinedatefield.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShorelinedatefield.Location = New System.Drawing.Point(32, 164)
        Me.lblShorelinedatefield.Name = "lblShorelinedatefield"
        Me.lblShorelinedatefield.Size = New System.Drawing.Size(119, 18)
        Me.lblShorelinedatefield.TabIndex = 53
        Me.lblShorelinedatefield.Text = "Shoreline date field"
        Me.lblShorelinedatefield.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblShorelineaccuracyfield
        '
        Me.lblShorelineaccuracyfield.AutoSize = True
        Me.lblShorelineaccuracyfield.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShorelineaccuracyfield.Location = New System.Drawing.Point(32, 128)
        Me.lblShorelineaccuracyfield.Name = "lblShorelineaccuracyfield"
        Me.lblShorelineaccuracyfield.Size = New System.Drawing.Size(147, 18)
        Me.lblShorelineaccuracyfield.TabIndex = 52
        Me.lblShorelineaccuracyfield.Text = "Shoreline accuracy field"
        Me.lblShorelineaccuracyfield.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblShorelinefeatureclass
        '
        Me.lblShorelinefeatureclass.AutoSize = True
        Me.lblShorelinefeatureclass.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShorelinefeatureclass.Location = New System.Drawing.Point(24, 74)
        Me.lblShorelinefeatureclass.Name = "lblShorelinefeatureclass"
        Me.lblShorelinefeatureclass.Size = New System.Drawing.Size(113, 18)
        Me.lblShorelinefeatureclass.TabIndex = 51
        Me.lblShorelinefeatureclass.Text = "2.) Shoreline layer"
        Me.lblShorelinefeatureclass.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblBaselinefeatureclass
        '
        Me.lblBaselinefeatureclass.AutoSize = True
        Me.lblBaselinefeatureclass.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBaselinefeatureclass.Location = New System.Drawing.Point(24, 26)
        Me.lblBaselinefeatureclass.Name = "lblBaselinefeatureclass"
        Me.lblBaselinefeatureclass.Size = New System.Drawing.Size(108, 18)
        Me.lblBaselinefeatureclass.TabIndex = 50
        Me.lblBaselinefeatureclass.Text = "1.) Baseline layer"
        Me.lblBaselinefeatureclass.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'grpSetdataaccuracy
        '
        Me.grpSetdataaccuracy.Controls.Add(Me.Label2)
        Me.grpSetdataaccuracy.Controls.Add(Me.Label1)
        Me.grpSetdataaccuracy.Controls.Add(Me.cboCI)
        Me.grpSetdataaccuracy.Controls.Add(Me.txtDefaultAccuracy)
        Me.grpSetdataaccuracy.Controls.Add(Me.lblDefaultdataaccuracy)
        Me.grpSetdataaccuracy.Controls.Add(Me.lblPlusminusmeters)
        Me.grpSetdataaccuracy.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpSetdataaccuracy.Location = New System.Drawing.Point(16, 208)
        Me.grpSetdataaccuracy.Name = "grpSetdataaccuracy"
        Me.grpSetdataaccuracy.Size = New System.Drawing.Size(360, 80)
        Me.grpSetdataaccuracy.TabIndex = 26
        Me.grpSetdataaccuracy.TabStop = False
        Me.grpSetdataaccuracy.Text = "Set data accuracy"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(280, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(17, 18)
        Me.Label2.TabIndex = 58
        Me.Label2.Text = "%"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(48, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(120, 18)
        Me.Label1.TabIndex = 57
        Me.Label1.Text = "Confidence Interval"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'cboCI
        '
        Me.cboCI.Location = New System.Drawing.Point(208, 48)
        Me.cboCI.Name = "cboCI"
        Me.cboCI.Size = New System.Drawing.Size(64, 24)
        Me.cboCI.TabIndex = 56
        '
        'txtDefaultAccuracy
        '
        Me.txtDefaultAccuracy.AcceptsTab = True
        Me.txtDefaultAccuracy.AllowNegative = True
        Me.txtDefaultAccuracy.DigitsInGroup = 0
        Me.txtDefaultAccuracy.Flags = 0
        Me.txtDefaultAccuracy.Location = New System.Drawing.Point(208, 24)
        Me.txtDefaultAccuracy.MaxDecimalPlaces = 4
        Me.txtDefaultAccuracy.MaxWholeDigits = 9
        Me.txtDefaultAccuracy.Name = "txtDefaultAccuracy"
        Me.txtDefaultAccuracy.Prefix = ""
        Me.txtDefaultAccuracy.RangeMax = 1.7976931348623157E+308
        Me.txtDefaultAccuracy.RangeMin = -1.7976931348623157E+308
        Me.txtDefaultAccuracy.Size = New System.Drawing.Size(64, 22)
        Me.txtDefaultAccuracy.TabIndex = 6
        Me.txtDefaultAccuracy.Text = "6.0"
        '
        'lblDefaultdataaccuracy
        '
        Me.lblDefaultdataaccuracy.AutoSize = True
        Me.lblDefaultdataaccuracy.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDefaultdataaccuracy.Location = New System.Drawing.Point(32, 26)
        Me.lblDefaultdataaccuracy.Name = "lblDefaultdataaccuracy"
        Me.lblDefaultdataaccuracy.Size = New System.Drawing.Size(134, 18)
        Me.lblDefaultdataaccuracy.TabIndex = 54
        Me.lblDefaultdataaccuracy.Text = "Default data accuracy"
        Me.lblDefaultdataaccuracy.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblPlusminusmeters
        '
        Me.lblPlusminusmeters.AutoSize = True
        Me.lblPlusminusmeters.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPlusminusmeters.Location = New System.Drawing.Point(280, 26)
        Me.lblPlusminusmeters.Name = "lblPlusminusmeters"
        Me.lblPlusminusmeters.Size = New System.Drawing.Size(65, 18)
        Me.lblPlusminusmeters.TabIndex = 55
        Me.lblPlusminusmeters.Text = "+/- meters"
        Me.lblPlusminusmeters.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(304, 296)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(224, 296)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.TabIndex = 1
        Me.btnNext.Text = "Next >"
        '
        'btnRestore
        '
        Me.btnRestore.Location = New System.Drawing.Point(112, 296)
        Me.btnRestore.Name = "btnRestore"
        Me.btnRestore.Size = New System.Drawing.Size(104, 23)
        Me.btnRestore.TabIndex = 8
        Me.btnRestore.Text = "Restore Default"
        '
        'DefaultTransacts
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(386, 328)
        Me.Controls.Add(Me.btnRestore)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.grpSelectfeatureclass)
        Me.Controls.Add(Me.grpSetdataaccuracy)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DefaultTransacts"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Edit Default Parameters"
        Me.TopMost = True
        Me.grpSelectfeatureclass.ResumeLayout(False)
        Me.grpSetdataaccuracy.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
