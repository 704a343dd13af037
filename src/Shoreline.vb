' Stores transect and shoreline settings in a per-user registry key and provides an ArcMap command
' that starts transect recalculation. RegistryUtility loads either the current values or a
' parallel set of values whose names start with "Default" into private fields, exposes them
' through properties, and writes a full set back with Write or WriteDefaults. RecalculateTransects
' is registered as a COM command. OnCreate captures the ArcMap application, and OnClick reads the
' saved settings so it can leave the baseline and shoreline layers out of the list it shows in the
' ChooseTransectLayer dialog. Read must run before the properties are used, because the getters
' only return the loaded fields.
Imports System.Configuration.Install
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.DisplayUI
Imports System.IO
Imports ESRI.ArcGIS.DataSourcesGDB

''' <summary>
''' Keeps the transect settings for one user in a key under HKEY_CURRENT_USER. The fields only
''' change through Read, ReadDefaults or the setters, so the getters return whatever was
''' loaded or set last.
''' </summary>
Public Class RegistryUtility
    Private m_dsasReg As Microsoft.Win32.Registry
    ''' <summary>
    ''' Opened once in the constructor and kept for the life of the object; every read and write in
    ''' the class goes through this key.
    ''' </summary>
    Private m_dsasKey As Microsoft.Win32.RegistryKey

    ''' <summary>
    ''' Cached copies of the registry values. Read and ReadDefaults fill all of them, but Write and
    ''' WriteDefaults send their arguments straight to the key without touching these fields.
    ''' </summary>
    Private m_CI As String
    Private m_steps As Double
    Private m_transLength As Double
    Private m_transLegLength As Double
    Private m_transDir As String
    Private m_transLayerColor As Integer
    Private m_transWidth As Double
    Private m_baseLayer As String
    Private m_shoreLayer As String
    Private m_shoreLayerDateField As String
    Private m_shorelayerAccuracyField As String
    Private m_defaultAccuracy As Double
    Private m_offShore As Boolean
    Private m_furthest As Boolean
    Private m_OnOff As Boolean

    ''' <summary>
    ''' The levels come from the application configuration under these switch names, and a
    ''' TraceSwitch that is not configured is Off.
    ''' </summary>
    Private m_errorSwitch As New Diagnostics.TraceSwitch("ErrorTrace", "Error Trace")
    Private m_infoSwitch As New Diagnostics.TraceSwitch("InfoTrace", "Info Trace")


    ''' <summary>
    ''' CreateSubKey opens the key if it exists or creates it, and returns it writable, so later
    ''' SetValue calls need no second open; inSubkey is relative to HKEY_CURRENT_USER.
    ''' </summary>
    Public Sub New(ByVal inSubkey As String)
        m_dsasKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(inSubkey)
    End Sub

    ''' <summary>
    ''' GetValue returns Nothing for a value that is not there, and CDbl, CInt and CBool turn
    ''' Nothing into 0 or False, so a fresh key reads as zeros and False flags instead of failing.
    ''' Stored text that does not parse, such as a Spacing of "abc", raises an InvalidCastException.
    ''' </summary>
    Public Sub Read()
        m_steps = CDbl(m_dsasKey.GetValue("Spacing"))
        m_transLength = CDbl(m_dsasKey.GetValue("Length"))
        m_transLegLength = CDbl(m_dsasKey.GetValue("Two Leg Length"))
        m_baseLayer = CStr(m_dsasKey.GetValue("Baseline"))
        m_shoreLayer = CStr(m_dsasKey.GetValue("Shoreline"))
        m_shoreLayerDateField = CStr(m_dsasKey.GetValue("Shoreline Date Field"))
        m_shorelayerAccuracyField = CStr(m_dsasKey.GetValue("Shoreline Accuracy Field"))
        m_transDir = CStr(m_dsasKey.GetValue("Direction"))
        ' Write stores Color as a string and the TransectLayerColor setter stores it as an
        ' integer; CInt accepts either form, so "255" and 255 both give 255.
        m_transLayerColor = CInt(m_dsasKey.GetValue("Color"))
        m_transWidth = CDbl(m_dsasKey.GetValue("Width"))
        m_defaultAccuracy = CDbl(m_dsasKey.GetValue("Data Accuracy"))
        m_offShore = CBool(m_dsasKey.GetValue("Offshore"))
        m_furthest = CBool(m_dsasKey.GetValue("Farthest"))
        m_CI = CStr(m_dsasKey.GetValue("CI"))
        m_OnOff = CBool(m_dsasKey.GetValue("OnOff"))
    End Sub

    ''' <summary>
    ''' Doubles and Booleans are not native registry types, so SetValue stores them as their string
    ''' form, for example True as "True" and 2.5 as "2.5", and the conversions in Read parse them
    ''' back. The cached fields are not updated here, so call Read afterwards if the getters must
    ''' show what was written.
    ''' </summary>
    Public Sub Write(ByVal transDistance As Double, _
    ByVal transLength As Double, ByVal transLegLength As Double, ByVal transDir As String, ByVal transColor As String, _
    ByVal transWidth As Double, ByVal baseLyr As String, ByVal shoreLyr As String, ByVal shoreLyrDateField As String, _
    ByVal shoreLyrAcuracyField As String, ByVal dataAcuracy As Double, _
    ByVal offShore As Boolean, ByVal furthest As Boolean, ByVal CI As String, ByVal OnOff As Boolean)


        m_dsasKey.SetValue("Spacing", transDistance)
        m_dsasKey.SetValue("Length", transLength)
        m_dsasKey.SetValue("Two Leg Length", transLegLength)
        m_dsasKey.SetValue("Direction", transDir)
        m_dsasKey.SetValue("Color", transColor)
        m_dsasKey.SetValue("Width", transWidth)
        m_dsasKey.SetValue("Baseline", baseLyr)
        m_dsasKey.SetValue("Shoreline", shoreLyr)
        m_dsasKey.SetValue("Shoreline Date Field", shoreLyrDateField)
        m_dsasKey.SetValue("Shoreline Accuracy Field", shoreLyrAcuracyField)
        m_dsasKey.SetValue("Data Accuracy", dataAcuracy)
        m_dsasKey.SetValue("Offshore", offShore)
        m_dsasKey.SetValue("Farthest", furthest)
        m_dsasKey.SetValue("CI", CI)
        m_dsasKey.SetValue("OnOff", OnOff)
    End Sub

    ''' <summary>
    ''' Uses the same conversions and the same missing-value behaviour as Read, but on the "Default"
    ''' names. CI and OnOff have no default copies, so both methods read the same two values.
    ''' </summary>
    Public Sub ReadDefaults()
        m_steps = CDbl(m_dsasKey.GetValue("Default Spacing"))
        m_transLength = CDbl(m_dsasKey.GetValue("Default Length"))
        m_transLegLength = CDbl(m_dsasKey.GetValue("Default Two Leg Length"))
        m_baseLayer = CStr(m_dsasKey.GetValue("Default Baseline"))
        m_shoreLayer = CStr(m_dsasKey.GetValue("Default Shoreline"))
        m_shoreLayerDateField = CStr(m_dsasKey.GetValue("Default Shoreline Date Field"))
        m_shorelayerAccuracyField = CStr(m_dsasKey.GetValue("Default Shoreline Accuracy Field"))
        m_transDir = CStr(m_dsasKey.GetValue("Default Direction"))
        m_transLayerColor = CInt(m_dsasKey.GetValue("Default Color"))
        m_transWidth = CDbl(m_dsasKey.GetValue("Default Width"))
        m_defaultAccuracy = CDbl(m_dsasKey.GetValue("Default Data Accuracy"))
        m_offShore = CBool(m_dsasKey.GetValue("Default Offshore"))
        m_furthest = CBool(m_dsasKey.GetValue("Default Farthest"))
        m_CI = CStr(m_dsasKey.GetValue("CI"))
        m_OnOff = CBool(m_dsasKey.GetValue("OnOff"))
    End Sub

    ''' <summary>
    ''' Writes the default set without touching the current values, except CI and OnOff. Those two
    ''' are shared with Write, so saving defaults also replaces the current confidence interval and
    ''' on/off flag.
    ''' </summary>
    Public Sub WriteDefaults(ByVal transDistance As Double, _
    ByVal transLength As Double, ByVal transLegLength As Double, ByVal transDir As String, ByVal transColor As String, _
    ByVal transWidth As Double, ByVal baseLyr As String, ByVal shoreLyr As String, ByVal shoreLyrDateField As String, _
    ByVal shoreLyrAcuracyField As String, ByVal dataAcuracy As Double, _
    ByVal offShore As Boolean, ByVal furthest As Boolean, ByVal CI As String, ByVal OnOff As Boolean)


        m_dsasKey.SetValue("Default Spacing", transDistance)
        m_dsasKey.SetValue("Default Length", transLength)
        m_dsasKey.SetValue("Default Two Leg Length", transLegLength)
        m_dsasKey.SetValue("Default Direction", transDir)
        m_dsasKey.SetValue("Default Color", transColor)
        m_dsasKey.SetValue("Default Width", transWidth)
        m_dsasKey.SetValue("Default Baseline", baseLyr)
        m_dsasKey.SetValue("Default Shoreline", shoreLyr)
        m_dsasKey.SetValue("Default Shoreline Date Field", shoreLyrDateField)
        m_dsasKey.SetValue("Default Shoreline Accuracy Field", shoreLyrAcuracyField)
        m_dsasKey.SetValue("Default Data Accuracy", dataAcuracy)
        m_dsasKey.SetValue("Default Offshore", offShore)
        m_dsasKey.SetValue("Default Farthest", furthest)
        m_dsasKey.SetValue("CI", CI)
        m_dsasKey.SetValue("OnOff", OnOff)
    End Sub

    ''' <summary>
    ''' Does nothing unless InfoTrace is at Info or Verbose. Trace.WriteLine(value, category) puts
    ''' the category text in front of the value, so each line reads as a label followed by the
    ''' setting.
    ''' </summary>
    Public Sub TraceRegistryValues()
        If m_infoSwitch.TraceInfo Then
            writeLine("Transect parameters are::")
            Trace.WriteLine(m_baseLayer, vbTab & "Baseline feature layer: ")
            Trace.WriteLine(m_shoreLayer, vbTab & "Shoreline feature layer: ")
            Trace.WriteLine(m_shorelayerAccuracyField, vbTab & "Shore layer accuracy field name: ")
            Trace.WriteLine(m_shoreLayerDateField, vbTab & "Shore layer date field name: ")
            Trace.WriteLine(m_defaultAccuracy, vbTab & "Data accuracy: ")
            Trace.WriteLine(m_steps, vbTab & "Spacing: ")
            Trace.WriteLine(m_transLength, vbTab & "Length: ")
            Trace.WriteLine(m_transLegLength, vbTab & "Two-legged length: ")
            Trace.WriteLine(m_transLayerColor, vbTab & "Color: ")
            Trace.WriteLine(m_transWidth, vbTab & "Width: ")
            Trace.WriteLine(m_transDir, vbTab & "Direction: ")
            Trace.WriteLine(m_offShore, vbTab & "Offshore: ")
            Trace.WriteLine(m_furthest, vbTab & "Farthest: ")
            Trace.WriteLine(m_CI, vbTab & "Confidence Interval: ")
            Trace.WriteLine(m_OnOff, vbTab & "On-shore/Off-shore: ")
        End If
    End Sub

    ''' <summary>
    ''' Assigning Steps writes to the key immediately as well as updating the cache. The length, leg
    ''' length, direction, color, baseline and shoreline setters below do the same.
    ''' </summary>
    Public Property Steps() As Double
        Get
            Return m_steps
        End Get
        Set(ByVal Value As Double)
            m_dsasKey.SetValue("Spacing", Value)
            m_steps = Value
        End Set
    End Property

    Public Property TransectLength() As Double
        Get
            Return m_transLength
        End Get
        Set(ByVal Value As Double)
            m_dsasKey.SetValue("Length", Value)
            m_transLength = Value

        End Set
    End Property

    Public Property TransectLegLength() As Double
        Get
            Return m_transLegLength
        End Get
        Set(ByVal Value As Double)
            m_dsasKey.SetValue("Two Leg Length", Value)
            m_transLegLength = Value
        End Set
    End Property

    Public Property TransectDirection() As String
        Get
            Return m_transDir
        End Get
        Set(ByVal Value As String)
            m_dsasKey.SetValue("Direction", Value)
            m_transDir = Value
        End Set
    End Property

    Public Property TransectLayerColor() As Integer
        Get
            Return m_transLayerColor
        End Get
        Set(ByVal Value As Integer)
            ' Stored here as an integer, whereas Write stores the color as a string; Read accepts
            ' both.
            m_dsasKey.SetValue("Color", Value)
            m_transLayerColor = Value
        End Set
    End Property

    ''' <summary>
    ''' This setter and every setter after it change only the cached field. The new value reaches
    ''' the registry only when it is passed to Write or WriteDefaults.
    ''' </summary>
    Public Property TransectLayerWidth() As Double
        Get
            Return m_transWidth
        End Get
        Set(ByVal Value As Double)
            m_transWidth = Value
        End Set
    End Property

    Public Property BaselineFeatureLayer() As String
        Get
            Return m_baseLayer
        End Get
        Set(ByVal Value As String)
            m_dsasKey.SetValue("Baseline", Value)
            m_baseLayer = Value
        End Set
    End Property

    Public Property ShorelineFeatureLayer() As String
        Get
            Return m_shoreLayer
        End Get
        Set(ByVal Value As String)
            m_dsasKey.SetValue("Shoreline", Value)
            m_shoreLayer = Value
        End Set
    End Property

    Public Property ShoreLayerDateField() As String
        Get
            Return m_shoreLayerDateField
        End Get
        Set(ByVal Value As String)
            m_shoreLayerDateField = Value
        End Set
    End Property

    Public Property ShoreLayerAccuracyField() As String
        Get
            Return m_shorelayerAccuracyField
        End Get
        Set(ByVal Value As String)
            m_shorelayerAccuracyField = Value
        End Set
    End Property

    Public Property DefaultAccuracy() As Double
        Get
            Return m_defaultAccuracy
        End Get
        Set(ByVal Value As Double)
            m_defaultAccuracy = Value
        End Set
    End Property

    Public Property BaselineOffShore() As Boolean
        Get
            Return m_offShore
        End Get
        Set(ByVal Value As Boolean)
            m_offShore = Value
        End Set
    End Property

    Public Property ConfidenceInterval() As String
        Get
            Return m_CI
        End Get
        Set(ByVal Value As String)
            m_CI = Value
        End Set
    End Property
    Public Property OnOff() As Boolean
        Get
            Return m_OnOff
        End Get
        Set(ByVal Value As Boolean)
            m_OnOff = Value
        End Set
    End Property
    Public Property FurthestDistance() As Boolean
        Get
            Return m_furthest
        End Get
        Set(ByVal Value As Boolean)
            m_furthest = Value
        End Set
    End Property

    ''' <summary>
    ''' Uses the current time as the trace category, so each message is prefixed with a bracketed
    ''' timestamp.
    ''' </summary>
    Private Sub writeLine(ByVal inStr As String)
        Trace.WriteLine(inStr, "[" & Date.Now & "] ")
    End Sub
End Class


''' <summary>
''' The three GUIDs give the class, its interface and its events fixed COM identities. Changing them
''' turns the command into a different COM class from anything registered under the old ones.
''' </summary>
<ComClass(RecalculateTransects.ClassId, RecalculateTransects.InterfaceId, RecalculateTransects.EventsId)> _
Public Class RecalculateTransects
    Inherits ESRI.ArcGIS.Utility.BaseClasses.BaseCommand

    ''' <summary>
    ''' Set in OnCreate only when the host is ArcMap; OnClick relies on it to reach the document.
    ''' </summary>
    Private m_app As IApplication
    Private m_ext As IExtensionConfig

    Private m_errorSwitch As New Diagnostics.TraceSwitch("ErrorTrace", "Error Trace")
    Private m_infoSwitch As New Diagnostics.TraceSwitch("InfoTrace", "Info Trace")

#Region "COM GUIDs"

    ''' <summary>
    ''' The name and category are what ArcMap uses to list and find the command. The bitmap comes
    ''' from an embedded resource whose name includes the root namespace, so renaming either the
    ''' file or the namespace requires changing this string.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_category = "Shoreline Application"
        m_name = "Shoreline Application_Recalculate Transects"
        m_message = "Recalculate transects"
        m_toolTip = "Recalculate transects"
        m_caption = "Recalculate transects"
        'get the assembly handle
        Dim assemblyHandle As System.Reflection.Assembly = GetType(NormalCast).Assembly
        'get the resource stream
        Dim resourceStream As System.IO.Stream = assemblyHandle.GetManifestResourceStream("Shoreline.recalculate.bmp")
        'create the new bitmap using the resource stream
        m_bitmap = New Bitmap(resourceStream)
    End Sub

    Public Const ClassId As String = "D0BFE141-FE24-48AC-8073-444098817E5B"
    Public Const InterfaceId As String = "1B928A66-0592-4EE9-96ED-8D48CA361193"
    Public Const EventsId As String = "7CB17EB7-4112-4D44-B851-1FA78F577F08"
#End Region


#Region "IBaseCommand Members"

    ''' <summary>
    ''' Gathers candidate transect layers and passes them to a modeless dialog. Show returns
    ''' immediately, so the recalculation itself is driven from the dialog, not from here.
    ''' </summary>
    Public Overrides Sub OnClick()

        Dim selLayer As String
        Dim li As Integer
        Dim newDialog As New ChooseTransectLayer
        Try
            'Get the map to analyze
            Dim pMxDoc As IMxDocument = CType(m_app.Document, IMxDocument)
            fMap = pMxDoc.FocusMap

            'check that the map contains at least 3 layers, if not exit, because we cannot create transects

            If fMap.LayerCount < 3 Then
                If m_infoSwitch.TraceInfo Then writeLine("Less than 3 layers in map, cannot proceed!")
                Exit Sub
            End If

            ' Loads the saved baseline and shoreline layer names that the loop below excludes.
            regUtil.Read()

            For li = 0 To fMap.LayerCount - 1
                If TypeOf fMap.Layer(li) Is IFeatureLayer Then 'And skip the baseline and shoreline layers
                    ' Layers whose data source cannot be reached report Valid as False and are
                    ' left out.
                    If fMap.Layer(li).Valid Then
                        selLayer = fMap.Layer(li).Name

                        ' Both sides are upper-cased, so the match ignores case: with a saved
                        ' baseline name of "baseline", a layer called "Baseline" is excluded. The
                        ' empty Then branch means the Else adds only layers that match neither
                        ' name.
                        If selLayer.ToUpper = UCase(regUtil.BaselineFeatureLayer) Or _
                        selLayer.ToUpper = UCase(regUtil.ShorelineFeatureLayer) Then
                        Else
                            newDialog.lstLayers.Items.Add(selLayer)
                        End If
                    End If
                End If
            Next li

            newDialog.Show()

        Catch comex As COMException
            handleComException(comex)

        Catch ex As Exception
            handleException(ex)

        End Try
    End Sub

    ''' <summary>
    ''' ArcMap passes its application object as the hook. In any other host, m_app and m_ext stay
    ''' Nothing.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' Get the Application object 
        Try
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    ' Get the Application object from the hook. 
                    m_app = CType(hook, IApplication)
                    'Get the extension from the application
                    Dim shoreExtUID As UID = New UIDClass
                    ' The extension is looked up by its ProgID string, and FindExtensionByCLSID
                    ' returns Nothing when that extension is not loaded.
                    shoreExtUID.Value = "Shoreline.ShorelineExtension"

                    m_ext = m_app.FindExtensionByCLSID(shoreExtUID)
                End If
            End If
        Catch comex As COMException
            handleComException(comex)

        Catch ex As Exception
            handleException(ex)
        End Try
    End Sub
#End Region

#Region "handle errors"
    ''' <summary>
    ''' Shows the message with the name of the method that threw as the title. The stack trace is
    ''' written only when ErrorTrace is at Error level or higher.
    ''' </summary>
    Private Sub handleComException(ByVal comex As COMException)
        MsgBox(comex.Message, MsgBoxStyle.Information, comex.TargetSite.Name)
        If m_errorSwitch.TraceError Then
            Trace.WriteLine(comex.StackTrace.ToString, "Error " & Date.Now.ToString & ":")
        End If
    End Sub
    ''' <summary>
    ''' Behaves the same as handleComException, for every exception that is not a COMException.
    ''' </summary>
    Private Sub handleException(ByVal ex As Exception)
        MsgBox(ex.Message, MsgBoxStyle.Information, ex.TargetSite.Name)
        If m_errorSwitch.TraceError Then
            Trace.WriteLine(ex.StackTrace.ToString, "Error " & Date.Now.ToString & ":")
        End If
    End Sub
#End Region

#Region "trace logging services"
    ''' <summary>
    ''' Adds the same timestamp prefix as RegistryUtility.writeLine.
    ''' </summary>
    Private Sub writeLine(ByVal inStr As String)
        Trace.WriteLine(inStr, "[" & Date.Now & "] ")
    End Sub
#End Region
End Class
