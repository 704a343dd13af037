Option Strict Off
Option Explicit On

Partial Public Class ThemeNames
    Inherits System.Windows.Forms.Form

    Friend WithEvents grpTransectstorageparameters As System.Windows.Forms.GroupBox
    Friend WithEvents lblNewtransect As System.Windows.Forms.Label
    Friend WithEvents lblSelectexistingtransect As System.Windows.Forms.Label
    Friend WithEvents lblOutputgeodatabase As System.Windows.Forms.Label
    Friend WithEvents grpSetcastingmethod As System.Windows.Forms.GroupBox
    Friend WithEvents picSimplecast As System.Windows.Forms.PictureBox
    Friend WithEvents picTwoleggedcast As System.Windows.Forms.PictureBox
    Friend WithEvents buttonCancel As System.Windows.Forms.Button
    Friend WithEvents buttonOk As System.Windows.Forms.Button
    Friend WithEvents radioButtonSimpleCast As System.Windows.Forms.RadioButton
    Friend WithEvents radioButtonTwoleggedCast As System.Windows.Forms.RadioButton
    Friend WithEvents btnOpenGeodatabase As System.Windows.Forms.Button
    Friend WithEvents ofdGeodatabase As System.Windows.Forms.OpenFileDialog
    Friend WithEvents cmbExistingLayer As System.Windows.Forms.ComboBox
    Friend WithEvents txtTransectName As AMS.TextBox.AlphanumericTextBox
    Friend WithEvents txtPersonalDb As System.Windows.Forms.TextBox
    Friend WithEvents chkFlip As System.Windows.Forms.CheckBox
    Friend WithEvents radLogNormal As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents radLogExtended As System.Windows.Forms.RadioButton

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ThemeNames))
        Me.grpTransectstorageparameters = New System.Windows.Forms.GroupBox
        Me.txtTransectName = New AMS.TextBox.AlphanumericTextBox
        Me.cmbExistingLayer = New System.Windows.Forms.ComboBox
        Me.lblNewtransect = New System.Windows.Forms.Label
        Me.lblSelectexistingtransect = New System.Windows.Forms.Label
        Me.txtPersonalDb = New System.Windows.Forms.TextBox
        Me.lblOutputgeodatabase = New System.Windows.Forms.Label
        Me.btnOpenGeodatabase = New System.Windows.Forms.Button
        Me.buttonCancel = New System.Windows.Forms.Button
        Me.buttonOk = New System.Windows.Forms.Button
        Me.grpSetcastingmethod = New System.Windows.Forms.GroupBox
        Me.chkFlip = New System.Windows.Forms.CheckBox
        Me.picSimplecast = New System.Windows.Forms.PictureBox
        Me.picTwoleggedcast = New System.Windows.Forms.PictureBox
        Me.radioButtonTwoleggedCast = New System.Windows.Forms.RadioButton
        Me.radioButtonSimpleCast = New System.Windows.Forms.RadioButton
        Me.ofdGeodatabase = New System.Windows.Forms.OpenFileDialog
        Me.radLogNormal = New System.Windows.Forms.RadioButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.radLogExtended = New System.Windows.Forms.RadioButton
        Me.grpTransectstorageparameters.SuspendLayout()
        Me.grpSetcastingmethod.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpTransectstorageparameters
        '
        Me.grpTransectstorageparameters.BackColor = System.Drawing.SystemColors.Control
        Me.grpTransectstorageparameters.Controls.Add(Me.txtTransectName)
        Me.grpTransectstorageparameters.Controls.Add(Me.cmbExistingLayer)
        Me.grpTransectstorageparameters.Controls.Add(Me.lblNewtransect)
        Me.grpTransectstorageparameters.Controls.Add(Me.lblSelectexistingtransect)
        Me.grpTransectstorageparameters.Controls.Add(Me.txtPersonalDb)
        Me.grpTransectstorageparameters.Controls.Add(Me.lblOutputgeodatabase)
        Me.grpTransectstorageparameters.Controls.Add(Me.btnOpenGeodatabase)
        Me.grpTransectstorageparameters.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpTransectstorageparameters.Location = New System.Drawing.Point(16, 8)
        Me.grpTransectstorageparameters.Name = "grpTransectstorageparameters"
        Me.grpTransectstorageparameters.Size = New System.Drawing.Size(392, 168)
        Me.grpTransectstorageparameters.TabIndex = 27
        Me.grpTransectstorageparameters.TabStop = False
        Me.grpTransectstorageparameters.Text = "Transect storage parameters"
        '
        'txtTransectName
        '
        Me.txtTransectName.Flags = 0
        Me.txtTransectName.InvalidChars = New Char() {Global.Microsoft.VisualBasic.ChrW(37), Global.Microsoft.VisualBasic.ChrW(39), Global.Microsoft.VisualBasic.ChrW(42), Global.Microsoft.VisualBasic.ChrW(34), Global.Microsoft.VisualBasic.ChrW(43), Global.Microsoft.VisualBasic.ChrW(63), Global.Microsoft.VisualBasic.ChrW(62), Global.Microsoft.VisualBasic.ChrW(60), Global.Microsoft.VisualBasic.ChrW(58), Global.Microsoft.VisualBasic.ChrW(92)}
        Me.txtTransectName.Location = New System.Drawing.Point(48, 136)
        Me.txtTransectName.Name = "txtTransectName"
        Me.txtTransectName.Size = New System.Drawing.Size(296, 22)
        Me.txtTransectName.TabIndex = 30
        '
        'cmbExistingLayer
        '
        Me.cmbExistingLayer.Location = New System.Drawing.Point(48, 88)
        Me.cmbExistingLayer.Name = "cmbExistingLayer"
        Me.cmbExistingLayer.Size = New System.Drawing.Size(296, 24)
        Me.cmbExistingLayer.Sorted = True
        Me.cmbExistingLayer.TabIndex = 29
        '
        'lblNewtransect
        '
        Me.lblNewtransect.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNewtransect.Location = New System.Drawing.Point(24, 120)
        Me.lblNewtransect.Name = "lblNewtransect"
        Me.lblNewtransect.Size = New System.Drawing.Size(256, 16)
        Me.lblNewtransect.TabIndex = 0
        Me.lblNewtransect.Text = "New transect layer name"
        Me.lblNewtransect.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblSelectexistingtransect
        '
        Me.lblSelectexistingtransect.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectexistingtransect.Location = New System.Drawing.Point(24, 72)
        Me.lblSelectexistingtransect.Name = "lblSelectexistingtransect"
        Me.lblSelectexistingtransect.Size = New System.Drawing.Size(288, 16)
        Me.lblSelectexistingtransect.TabIndex = 0
        Me.lblSelectexistingtransect.Text = "Select existing transect layer name"
        Me.lblSelectexistingtransect.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'txtPersonalDb
        '
        Me.txtPersonalDb.Enabled = False
        Me.txtPersonalDb.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPersonalDb.Location = New System.Drawing.Point(48, 44)
        Me.txtPersonalDb.Name = "txtPersonalDb"
        Me.txtPersonalDb.Size = New System.Drawing.Size(296, 22)
        Me.txtPersonalDb.TabIndex = 28
        Me.txtPersonalDb.Text = ""
        Me.txtPersonalDb.WordWrap = False
        '
        'lblOutputgeodatabase
        '
        Me.lblOutputgeodatabase.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutputgeodatabase.Location = New System.Drawing.Point(24, 26)
        Me.lblOutputgeodatabase.Name = "lblOutputgeodatabase"
        Me.lblOutputgeodatabase.Size = New System.Drawing.Size(248, 16)
        Me.lblOutputgeodatabase.TabIndex = 0
        Me.lblOutputgeodatabase.Text = "Output Geodatabase"
        Me.lblOutputgeodatabase.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'btnOpenGeodatabase
        '
        Me.btnOpenGeodatabase.Location = New System.Drawing.Point(346, 42)
        Me.btnOpenGeodatabase.Name = "btnOpenGeodatabase"
        Me.btnOpenGeodatabase.Size = New System.Drawing.Size(24, 24)
        Me.btnOpenGeodatabase.TabIndex = 24
        Me.btnOpenGeodatabase.Text = "..."
        '
        'buttonCancel
        '
        Me.buttonCancel.Location = New System.Drawing.Point(336, 408)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.TabIndex = 34
        Me.buttonCancel.Text = "Cancel"
        '
        'buttonOk
        '
        Me.buttonOk.Location = New System.Drawing.Point(256, 408)
        Me.buttonOk.Name = "buttonOk"
        Me.buttonOk.TabIndex = 33
        Me.buttonOk.Text = "OK"
        '
        'grpSetcastingmethod
        '
        Me.grpSetcastingmethod.Controls.Add(Me.chkFlip)
        Me.grpSetcastingmethod.Controls.Add(Me.picSimplecast)
        Me.grpSetcastingmethod.Controls.Add(Me.picTwoleggedcast)
        Me.grpSetcastingmethod.Controls.Add(Me.radioButtonTwoleggedCast)
        Me.grpSetcastingmethod.Controls.Add(Me.radioButtonSimpleCast)
        Me.grpSetcastingmethod.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpSetcastingmethod.Location = New System.Drawing.Point(16, 224)
        Me.grpSetcastingmethod.Name = "grpSetcastingmethod"
        Me.grpSetcastingmethod.Size = New System.Drawing.Size(392, 176)
        Me.grpSetcastingmethod.TabIndex = 24
        Me.grpSetcastingmethod.TabStop = False
        Me.grpSetcastingmethod.Text = "Set casting method"
        '
        'chkFlip
        '
        Me.chkFlip.Location = New System.Drawing.Point(32, 152)
        Me.chkFlip.Name = "chkFlip"
        Me.chkFlip.Size = New System.Drawing.Size(328, 16)
        Me.chkFlip.TabIndex = 33
        Me.chkFlip.Text = "   Flip Baseline Orientation (where applicable)"
        '
        'picSimplecast
        '
        Me.picSimplecast.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picSimplecast.Image = CType(resources.GetObject("picSimplecast.Image"), System.Drawing.Image)
        Me.picSimplecast.Location = New System.Drawing.Point(32, 48)
        Me.picSimplecast.Name = "picSimplecast"
        Me.picSimplecast.Size = New System.Drawing.Size(144, 96)
        Me.picSimplecast.TabIndex = 4
        Me.picSimplecast.TabStop = False
        '
        'picTwoleggedcast
        '
        Me.picTwoleggedcast.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picTwoleggedcast.Image = CType(resources.GetObject("picTwoleggedcast.Image"), System.Drawing.Image)
        Me.picTwoleggedcast.Location = New System.Drawing.Point(216, 48)
        Me.picTwoleggedcast.Name = "picTwoleggedcast"
        Me.picTwoleggedcast.Size = New System.Drawing.Size(144, 96)
        Me.picTwoleggedcast.TabIndex = 3
        Me.picTwoleggedcast.TabStop = False
        '
        'radioButtonTwoleggedCast
        '
        Me.radioButtonTwoleggedCast.Location = New System.Drawing.Point(216, 24)
        Me.radioButtonTwoleggedCast.Name = "radioButtonTwoleggedCast"
        Me.radioButtonTwoleggedCast.Size = New System.Drawing.Size(168, 24)
        Me.radioButtonTwoleggedCast.TabIndex = 32
        Me.radioButtonTwoleggedCast.Text = "Smoothed baseline cast"
        '
        'radioButtonSimpleCast
        '
        Me.radioButtonSimpleCast.Checked = True
        Me.radioButtonSimpleCast.Location = New System.Drawing.Point(48, 24)
        Me.radioButtonSimpleCast.Name = "radioButtonSimpleCast"
        Me.radioButtonSimpleCast.TabIndex = 31
        Me.radioButtonSimpleCast.TabStop = True
        Me.radioButtonSimpleCast.Text = "  Simple cast"
        '
        'ofdGeodatabase
        '
        Me.ofdGeodatabase.Filter = "Personal Geodatabase (*.mdb) |*.mdb"
        '
        'radLogNormal
        '
        Me.radLogNormal.Checked = True
        Me.radLogNormal.Location = New System.Drawing.Point(48, 16)
        Me.radLogNormal.Name = "radLogNormal"
        Me.radLogNormal.Size = New System.Drawing.Size(72, 24)
        Me.radLogNormal.TabIndex = 31
        Me.radLogNormal.TabStop = True
        Me.radLogNormal.Text = "Regular"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.radLogExtended)
        Me.GroupBox1.Controls.Add(Me.radLogNormal)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(16, 176)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(392, 48)
        Me.GroupBox1.TabIndex = 35
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Log File Output Format"
        '
        'radLogExtended
        '
        Me.radLogExtended.Location = New System.Drawing.Point(216, 16)
        Me.radLogExtended.Name = "radLogExtended"
        Me.radLogExtended.Size = New System.Drawing.Size(88, 24)
        Me.radLogExtended.TabIndex = 32
        Me.radLogExtended.Text = "Extended"
        '
        'ThemeNames
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(424, 440)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.grpTransectstorageparameters)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.buttonOk)
        Me.Controls.Add(Me.grpSetcastingmethod)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ThemeNames"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cast Transects"
        Me.TopMost = True
        Me.grpTransectstorageparameters.ResumeLayout(False)
        Me.grpSetcastingmethod.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
