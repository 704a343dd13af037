' An ArcMap toolbar command fills two default-parameter forms from the registry and from the focus
' map's feature layers, then shows the transect form. OnCreate saves the application hook and
' looks up the extension, and OnClick relies on that hook to reach the document. The forms, the
' focus map and the registry reader are shared with other code through Globals. Errors raised
' while the forms are filled are shown in a message box and are also traced when the error switch
' allows it.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Utility.CATIDs
Imports ESRI.ArcGIS.Utility.BaseClasses
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports System.Data.OleDb

<ComClass(DefaultParams.ClassId, DefaultParams.InterfaceId, DefaultParams.EventsId)> _
Public Class DefaultParams
	Inherits BaseCommand
	Private m_app As IApplication
    Private m_ext As IExtension
    ''' <summary>
    ''' The levels of both switches come from the application's diagnostics configuration under
    ''' these names. Error traces are written only when the level is Error or higher.
    ''' </summary>
    Private m_errorSwitch As New  _
                TraceSwitch("ErrorTrace", "Error Trace")
    Private m_infoSwitch As New  _
                TraceSwitch("InfoTrace", "Info Trace")

#Region "COM GUIDs"
    ''' <summary>
    ''' These fixed GUIDs give the command its COM identity. Changing them makes existing
    ''' registrations stop matching this class.
    ''' </summary>
    Public Const ClassId As String = "DE874A1A-C4F1-4119-B147-EFD39EED9B0C"
    Public Const InterfaceId As String = "9C1574AF-757D-4907-9F5B-589971951738"
    Public Const EventsId As String = "4C77D87D-D73C-4B25-9F67-7E121801F829"
#End Region

#Region "Component Category Registration"
    ''' <summary>
    ''' Runs during COM registration and adds the class to ArcMap's command category, so it can be
    ''' placed on a toolbar.
    ''' </summary>
    <ComRegisterFunction()> _
    Public Shared Sub Reg(ByVal regKey As String)
        MxCommands.Register(regKey)
    End Sub

    <ComUnregisterFunction()> _
    Public Shared Sub Unreg(ByVal regKey As String)
        MxCommands.Unregister(regKey)
    End Sub


#End Region

    Public Sub New()
		MyBase.New()
		m_category = "Shoreline Application" 'localizable text
		m_name = "Shoreline Application_Default Params" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
		m_message = "Set/Edit default parameters" 'localizable text
		m_toolTip = "Set/Edit default parameters" 'localizable text
		m_caption ="Default Parameters"
		' The image is an embedded resource of the assembly that holds NormalCast. The resource
		' name must match exactly, or no stream is found and construction fails.
		m_bitmap = New System.Drawing.Bitmap(GetType(NormalCast).Assembly.GetManifestResourceStream("Shoreline.defaults.bmp"))
	End Sub

	Public Overrides Sub OnCreate(ByVal hook As Object)
		If Not hook Is Nothing Then
			' m_app is set only for an ArcMap hook, and OnClick depends on it.
			If TypeOf hook Is IMxApplication Then
				m_app = hook
				Dim extensionUid As UID = New UIDClass
				extensionUid.Value = "Shoreline.ShorelineExtension"
				m_ext = m_app.FindExtensionByCLSID(extensionUid)
			End If
		End If
	End Sub

	Public Overrides Sub OnClick()
		Dim transactsForm As New DefaultTransacts
		Dim miscForm As New DefaultMisc
		Dim doc As IMxDocument = m_app.Document
		Dim loopcnt As Integer
		Dim shortname As String
		Dim foundBL, foundSL As Boolean
        Dim existingBL, existingSL, transectDirection As String
		foundBL = False
		foundSL = False
        Try
            ' The forms are published before they are filled so other code can read the user's
            ' choices after the non-modal form closes.
            Globals.transectFrm = transactsForm
            Globals.miscFrm = miscForm
            Globals.fMap = doc.FocusMap
            ' The command needs at least two layers, one for the baseline and one for the
            ' shoreline. With fewer it stops before any form is shown.
            If Globals.fMap.LayerCount < 2 Then
                If m_infoSwitch.TraceInfo Then writeLine("Less than two layers in map, cannot procced!")
                Exit Sub
            End If

            ' read default transaction values from registry
            Call Globals.regutil.Read()

            existingBL = Globals.regutil.BaselineFeatureLayer
            ' Set baseline feature class name ( or user selected listitem) 
            ' into default names from registry or other processing
            existingSL = Globals.regutil.ShorelineFeatureLayer

            ' Clear out the fc comboboxes because we are going to reload them
            transactsForm.cmbBaselineFC.Items.Clear()
            transactsForm.cmbShorelineFC.Items.Clear()

            ' Clear the CI combo box and reload it each time
            transactsForm.cboCI.Items.Clear()
            transactsForm.cboCI.Items.Add("90")
            transactsForm.cboCI.Items.Add("95")
            transactsForm.cboCI.Items.Add("98")
            transactsForm.cboCI.Items.Add("99")
            transactsForm.cboCI.Items.Add("99.8")
            transactsForm.cboCI.Items.Add("99.9")

            ' Look at each layer, if it is a featureclass (for now)
            ' then add its name to the combo boxes
            For loopcnt = 0 To Globals.fMap.LayerCount - 1
                ' Only feature layers are listed. Both combos get the same names in the same
                ' order, so one index is valid in both lists.
                If TypeOf (Globals.fMap.Layer(loopcnt)) Is IFeatureLayer Then
                    shortname = Globals.fMap.Layer(loopcnt).Name
                    ' Add layer to combo box 
                    transactsForm.cmbBaselineFC.Items.Add(shortname)
                    transactsForm.cmbShorelineFC.Items.Add(shortname)
                End If
            Next

            ' after the layers are added to the combo box look for default layer names (from registry)
            For loopcnt = 0 To transactsForm.cmbBaselineFC.Items.Count - 1
                shortname = transactsForm.cmbBaselineFC.Items(loopcnt)
                If Not existingBL Is Nothing Then
                    ' Names match without regard to case, and the loop does not stop at a match.
                    ' With layers "Base" and "base" and a saved "BASE", index 1 ends up selected.
                    If shortname.ToUpper = existingBL.ToUpper Then

                        transactsForm.cmbBaselineFC.SelectedIndex = loopcnt
                        foundBL = True
                    End If
                End If
                If Not existingSL Is Nothing Then
                    If shortname.ToUpper = existingSL.ToUpper Then
                        transactsForm.cmbShorelineFC.SelectedIndex = loopcnt
                        foundSL = True
                    End If
                End If
            Next

            ' Without a saved match the first layer is used. If the map has no feature layers,
            ' index 0 is out of range and the error reaches handleException.
            If foundBL = False Then
                transactsForm.cmbBaselineFC.SelectedIndex = 0
            End If

            If foundSL = False Then
                transactsForm.cmbShorelineFC.SelectedIndex = 0
            End If

            ' set default text values
            If Globals.regutil.DefaultAccuracy > 0 Then
                transactsForm.txtDefaultAccuracy.Text = Globals.regutil.DefaultAccuracy
            End If

            If Globals.regutil.Steps > 0 Then
                miscForm.txtTransectSpacing.Text = Globals.regutil.Steps
            End If
            If Globals.regutil.TransectLength > 0 Then
                miscForm.txtTransectLength.Text = Globals.regutil.TransectLength
            End If
            If Globals.regutil.TransectLegLength > 0 Then
                miscForm.txtTwoLegLength.Text = Globals.regutil.TransectLegLength
            End If
            
            transectDirection = Globals.regutil.TransectDirection
            If Not transectDirection Is Nothing Then
                ' This assumes the direction combo already holds at least two items. The match is
                ' exact and case-sensitive, and a miss leaves the existing selection.
                For loopcnt = 0 To 1
                    If CStr(miscForm.cmbCastDirection.Items.Item(loopcnt)) = transectDirection Then
                        miscForm.cmbCastDirection.SelectedIndex = loopcnt
                    End If
                Next
            End If

            ' Selection of CI value in combo box
            Dim CI As String = Globals.regutil.ConfidenceInterval
            If Not CI Is Nothing Then
                ' Indexes 0 to 5 are the six CI values added above. The match is plain string
                ' equality, so a saved "99.80" selects nothing.
                For loopcnt = 0 To 5
                    If transactsForm.cboCI.Items.Item(loopcnt) = CI Then
                        transactsForm.cboCI.SelectedIndex = loopcnt
                    End If
                Next
            Else
                transactsForm.cboCI.SelectedIndex = 0
            End If


            ' Show is non-modal, so OnClick returns at once while the form stays open.
            transactsForm.Show()
        Catch comex As COMException
			handleComException(comex)
		Catch ex As Exception
			handleException(ex)
		End Try
	End Sub


    Private Sub handleComException(ByVal comex As COMException)
        ' The message box caption is the name of the method that threw.
        MsgBox(comex.Message, MsgBoxStyle.Information, comex.TargetSite.Name)
        If m_errorSwitch.TraceError = True Then
            Trace.WriteLine(comex.StackTrace.ToString, "Error " & DateTime.Now.ToString & ":")
        End If
    End Sub

    Private Sub handleException(ByVal ex As Exception)
        MsgBox(ex.Message, MsgBoxStyle.Information, ex.TargetSite.Name)
        If m_errorSwitch.TraceError = True Then
            Trace.WriteLine(ex.StackTrace.ToString, "Error " & DateTime.Now.ToString & ":")
        End If
    End Sub
    ''' <summary>
    ''' Writes a timestamped line whatever the switch level, so callers check the switch first.
    ''' </summary>
    Private Sub writeLine(ByVal inStr As String)
        Trace.WriteLine(inStr, "[" & DateTime.Now & "] ")
    End Sub

End Class
