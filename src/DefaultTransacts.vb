' A setup form that collects the baseline and shoreline layers, the shoreline accuracy and date
' fields, a default accuracy and a confidence interval. Next checks that each required choice is
' made, then hides the form and shows the miscFrm policy screen with its radio buttons and colour
' set from regUtil. Picking a shoreline layer fills both field lists from that layer in fMap and
' preselects the field names stored in regUtil. Restore loads the stored defaults into this form
' and into miscFrm. Load must run regUtil.Read before the other handlers use regUtil.
Option Explicit On

Public Class DefaultTransacts

    ''' <summary>
    ''' The form is hidden, not closed, so its selections remain when it is shown again.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click

        ' The checks run in order and stop at the first missing value; SelectedIndex -1 means
        ' nothing is chosen.
        If cmbBaselineFC.SelectedIndex = -1 Then
            MsgBox("Cannot proceed without a Baseline layer value!", Microsoft.VisualBasic.MsgBoxStyle.Critical)
            Exit Sub
        End If
        If cmbShorelineFC.SelectedIndex = -1 Then
            MsgBox("Cannot proceed without a Shoreline layer value!", Microsoft.VisualBasic.MsgBoxStyle.Critical)
            Exit Sub
        End If
        If cmbAccuracyField.SelectedIndex = -1 Then
            MsgBox("Cannot proceed without a Shoreline accuracy field value!", Microsoft.VisualBasic.MsgBoxStyle.Critical)
            Exit Sub
        End If

        If cmbDateField.SelectedIndex = -1 Then
            MsgBox("Cannot proceed without a Shoreline date field value!", Microsoft.VisualBasic.MsgBoxStyle.Critical)
            Exit Sub
        End If

        If txtDefaultAccuracy.Text = "" Then
            MsgBox("Cannot proceed without a Default data dccuracy value!", Microsoft.VisualBasic.MsgBoxStyle.Critical)
            Exit Sub
        End If

        'Show policy parameter screen.
        Me.Hide()

        ' OnOff takes precedence over BaselineOffShore, so if both are True only radOnOff is
        ' checked.
        Dim FD As Boolean = regUtil.FurthestDistance
        Dim BW As Boolean = regUtil.BaselineOffShore
        If regUtil.OnOff = True Then
            miscFrm.radOnOff.Checked = True
        Else
            If BW = True Then
                miscFrm.radOffshore.Checked = True
            Else
                miscFrm.radOnshore.Checked = True
            End If
        End If

        If FD = True Then
            miscFrm.radFurthest.Checked = True
        Else
            miscFrm.radClosest.Checked = True
        End If

        ' The stored colour is an integer in Win32 colour format, which FromWin32 turns into a
        ' Color for the panel.
        miscFrm.panColor.BackColor = System.Drawing.ColorTranslator.FromWin32(regUtil.TransectLayerColor)


        ' Show is not modal, so this handler ends as soon as the policy screen opens.
        miscFrm.Show()


    End Sub

    Private Sub cmbShorelineFC_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbShorelineFC.SelectedIndexChanged
        Dim AC As String = globals.regUtil.ShoreLayerAccuracyField 'Shoreline Accuracy
        Dim DT As String = globals.regUtil.ShoreLayerDateField 'Shoreline Date
        Dim pMap As ESRI.ArcGIS.Carto.IMap = fMap
        Dim FOUNDAC As Boolean = False
        Dim FOUNDDT As Boolean = False
        Dim shpFieldName As String
        Dim pFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim shpFLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pFields As ESRI.ArcGIS.Geodatabase.IFields
        Dim I, R As Integer
        Dim pFld As ESRI.ArcGIS.Geodatabase.IField

        ' Both lists are emptied before refilling so they hold only the current layer's fields.
        cmbAccuracyField.Items.Clear()
        cmbDateField.Items.Clear()
        ' The first feature layer whose name equals the selected text is used.
        For I = 0 To pMap.LayerCount - 1
            If TypeOf pMap.Layer(I) Is ESRI.ArcGIS.Carto.IFeatureLayer Then
                If pMap.Layer(I).Name = cmbShorelineFC.Items(cmbShorelineFC.SelectedIndex) Then
                    shpFLayer = pMap.Layer(I)
                    Exit For
                End If
            End If
        Next
        pFClass = shpFLayer.FeatureClass 'Get the feature class from the layer 
        pFields = pFClass.Fields 'Grab the field collection

        For I = 0 To pFields.FieldCount - 1
            ' Geometry fields whose alias starts with SHAPE, such as SHAPE_Length, and OBJECTID
            ' are skipped regardless of case. Both lists get the same items in the same order, so
            ' one index R fits both.
            If Not pFields.Field(I).AliasName.ToUpper Like "SHAPE*" And pFields.Field(I).AliasName.ToUpper <> "OBJECTID" Then
                shpFieldName = pFields.Field(I).AliasName
                cmbAccuracyField.Items.Add(shpFieldName)
                cmbDateField.Items.Add(shpFieldName)
            End If
        Next

        ' Stored names match regardless of case, for example stored "acc" matches field "ACC". An
        ' empty stored name is never matched, and if several fields match, the last one stays
        ' selected.
        For R = 0 To cmbAccuracyField.Items.Count - 1
            shpFieldName = cmbAccuracyField.Items(R)

            If AC <> "" Then
                If AC.ToUpper = shpFieldName.ToUpper Then
                    cmbAccuracyField.SelectedIndex = R
                    FOUNDAC = True
                End If
            End If
            If DT <> "" Then
                If DT.ToUpper = shpFieldName.ToUpper Then
                    cmbDateField.SelectedIndex = R
                    FOUNDDT = True
                End If
            End If
        Next R
        ' With no stored match, the first field is selected so Next's check passes.
        If FOUNDAC = False Then
            If cmbAccuracyField.Items.Count > 0 Then
                cmbAccuracyField.SelectedIndex = 0
            End If
        End If
        If FOUNDDT = False Then
            If cmbDateField.Items.Count > 0 Then
                cmbDateField.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Settings are read here before any other handler uses regUtil.
    ''' </summary>
    Private Sub DefaultTransacts_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        regUtil.Read()
        txtDefaultAccuracy.MaxDecimalPlaces = 3
        btnNext.Focus()
    End Sub

    Private Sub btnRestore_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRestore.Click
        ' ReadDefaults resets regUtil to default values. The lines below then push those values
        ' into the controls of both forms.
        regUtil.ReadDefaults()

        Dim strB, blExists, shExists, fieldName As String
        Dim L, iCI As Integer
        With miscFrm
            With regUtil
                blExists = regUtil.BaselineFeatureLayer
                shExists = regUtil.ShorelineFeatureLayer
                ' The loop reads cmbBaselineFC's items and uses the same index for cmbShorelineFC,
                ' so both combos must list the same layer names in the same order. Setting
                ' cmbShorelineFC.SelectedIndex raises its SelectedIndexChanged handler, which
                ' refills the field lists.
                For L = 0 To cmbBaselineFC.Items.Count - 1
                    strB = CType(cmbBaselineFC.Items(L), String)
                    If blExists IsNot Nothing Then
                        If strB.ToUpper = blExists.ToUpper Then
                            cmbBaselineFC.SelectedIndex = L
                        End If
                    End If
                    If shExists IsNot Nothing Then
                        If strB.ToUpper = shExists.ToUpper Then
                            cmbShorelineFC.SelectedIndex = L
                        End If
                    End If
                Next L

                txtDefaultAccuracy.Double = .DefaultAccuracy
                ' The first interval is the fallback and is replaced if an item equals the stored
                ' value exactly.
                cboCI.SelectedIndex = 0
                For iCI = 0 To cboCI.Items.Count - 1
                    fieldName = CType(cboCI.Items(iCI), String)
                    If fieldName = .ConfidenceInterval Then
                        cboCI.SelectedIndex = iCI
                    End If
                Next
            End With

            With miscFrm
                'Misc frm stuff
                .txtTransectSpacing.Double = regUtil.Steps
                .txtTransectLength.Double = regUtil.TransectLength
                .txtTwoLegLength.Double = regUtil.TransectLegLength

                ' "RIGHT" in any case picks the first direction, and any other value picks the
                ' second.
                If UCase(regUtil.TransectDirection) = "RIGHT" Then
                    .cmbCastDirection.SelectedIndex = 0
                Else
                    .cmbCastDirection.SelectedIndex = 1
                End If

                .panColor.BackColor = System.Drawing.ColorTranslator.FromWin32(regUtil.TransectLayerColor)
                ' The width is passed to the up-down control as text.
                .numUpDownWidth.Text = CType(regUtil.TransectLayerWidth, String)

                If regUtil.OnOff = True Then
                    .radOnOff.Checked = True
                Else
                    If regUtil.BaselineOffShore = True Then
                        .radOffshore.Checked = True
                    Else
                        .radOnshore.Checked = True
                    End If
                End If

                If regUtil.FurthestDistance = True Then
                    .radFurthest.Checked = True
                Else
                    .radClosest.Checked = True
                End If

            End With
        End With

    End Sub


End Class
