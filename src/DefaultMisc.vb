' Settings page for transect generation that gathers spacing, lengths, cast direction, line color
' and width and other options, then saves them along with the baseline, shoreline, date, accuracy
' and CI choices held on the transect form through regutil. OK checks the required entries on both
' forms before hiding and saving; Defaults saves the same values through WriteDefaults without
' those checks; Back returns to the transect form; Cancel hides without saving. The chosen color
' lives only in the panel's back color until saving converts it.
Imports System.Math
Imports System.Resources
Imports System.Drawing
Imports Microsoft.Win32
Imports System.ComponentModel
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.esriSystem.SystemUIClass
Imports ESRI.ArcGIS.Utility
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Display

Public Class DefaultMisc
    Inherits System.Windows.Forms.Form
    Private m_errorSwitch As New TraceSwitch("ErrorTrace", "Error Trace")
    Private m_infoSwitch As New TraceSwitch("InfoTrace", "Info Trace")

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Hide()
    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Hide()
        transectFrm.Show()
    End Sub

    ''' <summary>
    ''' Checks run in this order and stop at the first failure, so only one message shows at a time;
    ''' a text box counts as missing only when its text is exactly empty.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If txtTransectSpacing.Text = "" Then
            MsgBox("Cannot proceed without a Default transect spacing value!", MsgBoxStyle.Critical)
        ElseIf txtTransectLength.Text = "" Then
            MsgBox("Cannot proceed without a Simple transect length value!", MsgBoxStyle.Critical)
        ElseIf txtTwoLegLength.Text = "" Then
            MsgBox("Cannot proceed without a Two-legged transect length value!", MsgBoxStyle.Critical)
        ElseIf transectFrm.cmbAccuracyField.SelectedIndex = -1 Then
            MsgBox("Must select a shoreline accuracy field to continue.", MsgBoxStyle.Critical)
        ElseIf transectFrm.cmbDateField.SelectedIndex = -1 Then
            MsgBox("Must select a shoreline date field to continue.", MsgBoxStyle.Critical)
        Else
            Hide()
            ' An empty string sends the save through regutil.Write rather than WriteDefaults.
            setRegistryValues("")
        End If
    End Sub

    ''' <summary>
    ''' The comparison uses ToUpper, so "default" in any case picks WriteDefaults and every other
    ''' value picks Write; both receive the same arguments in the same order.
    ''' </summary>
    Private Sub setRegistryValues(ByVal valueType As String)
        Try

            'code added to convert System.Drawing.Color to integer
            Dim iColor As Integer
            ' Panels hold a System.Drawing.Color, but the value is saved as a Win32 color integer,
            ' the same form btnColor_Click reads back with FromWin32.
            iColor = ColorTranslator.ToWin32(panColor.BackColor)

            ' Controls are read through the shared Globals.transectFrm and Globals.miscFrm
            ' instances rather than Me, so those instances must hold the user's entries.
            Dim transect As DefaultTransacts = Globals.transectFrm

            With Globals.miscFrm
                If valueType.ToUpper = "DEFAULT" Then
                    ' Each combo value is read with Items(SelectedIndex); when a combo has no
                    ' selection the index is -1, the lookup throws, and the Catch below reports it
                    ' instead of saving.
                    regutil.WriteDefaults(.txtTransectSpacing.Text, .txtTransectLength.Text, _
                    .txtTwoLegLength.Text, .cmbCastDirection.Items(.cmbCastDirection.SelectedIndex), iColor, .numUpDownWidth.Text, _
                    transect.cmbBaselineFC.Items(transect.cmbBaselineFC.SelectedIndex), transect.cmbShorelineFC.Items(transect.cmbShorelineFC.SelectedIndex), _
                    transect.cmbDateField.Items(transect.cmbDateField.SelectedIndex), transect.cmbAccuracyField.Items(transect.cmbAccuracyField.SelectedIndex), _
                    transect.txtDefaultAccuracy.Text, .radOffshore.Checked, .radFurthest.Checked, transect.cboCI.SelectedItem, .radOnOff.Checked)

                Else
                    regutil.Write(.txtTransectSpacing.Text, .txtTransectLength.Text, _
                    .txtTwoLegLength.Text, .cmbCastDirection.Items(.cmbCastDirection.SelectedIndex), iColor, .numUpDownWidth.Text, _
                    transect.cmbBaselineFC.Items(transect.cmbBaselineFC.SelectedIndex), transect.cmbShorelineFC.Items(transect.cmbShorelineFC.SelectedIndex), _
                    transect.cmbDateField.Items(transect.cmbDateField.SelectedIndex), transect.cmbAccuracyField.Items(transect.cmbAccuracyField.SelectedIndex), _
                    transect.txtDefaultAccuracy.Text, .radOffshore.Checked, .radFurthest.Checked, transect.cboCI.SelectedItem, .radOnOff.Checked)
                End If
            End With
        Catch err As Exception
            ' The message box title is the name of the method that threw.
            MsgBox(err.Message, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, err.TargetSite.Name)
            ' The stack trace is written only when the ErrorTrace switch is set to Error level or
            ' higher.
            If m_errorSwitch.TraceError Then Trace.WriteLine(err.StackTrace.ToString, "Error " + DateTime.Now.ToString + ":")
            Exit Sub
        End Try
    End Sub

    Private Sub btnDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefaults.Click
        setRegistryValues("DEFAULT")
    End Sub

    Private Sub btnColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnColor.Click
        Dim rgbColor As IRgbColor
        rgbColor = New RgbColorClass
        rgbColor.Red = 255
        rgbColor.Green = 255
        rgbColor.Blue = 0
        Dim popupColor As IColorPalette
        popupColor = New ColorPaletteClass
        Dim mRECT As tagRECT
        ' The palette opens with yellow as its starting color; when the popup returns False
        ' nothing changes.
        If Not popupColor.TrackPopupMenu(mRECT, rgbColor, False, 0) Then Exit Sub
        ' A null color from the palette leaves the panel's existing color in place.
        If Not popupColor.Color.NullColor Then
            Dim myColor As IColor
            myColor = popupColor.Color
            panColor.BackColor = ColorTranslator.FromWin32(myColor.RGB)
        End If
        If Not rgbColor Is Nothing Then rgbColor = Nothing
        If Not popupColor Is Nothing Then popupColor = Nothing
    End Sub

    Private Sub DefaultMisc_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'set the default selection to "right"
        If cmbCastDirection.SelectedIndex = -1 Then cmbCastDirection.SelectedIndex = 0

        ' The three distance boxes accept at most three decimal places.
        txtTransectLength.MaxDecimalPlaces = 3
        txtTransectSpacing.MaxDecimalPlaces = 3
        txtTwoLegLength.MaxDecimalPlaces = 3
    End Sub


End Class
