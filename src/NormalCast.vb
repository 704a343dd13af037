Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Utility
Imports ESRI.ArcGIS.Utility.BaseClasses
Imports ESRI.ArcGIS.Utility.CATIDs

<ComClass(NormalCast.ClassId, NormalCast.InterfaceId, NormalCast.EventsId)> _
Public NotInheritable Class NormalCast
  Inherits BaseCommand

#Region "COM GUIDs"
  ' These GUIDs provide the COM identity for this class 
  ' and its COM interfaces. If you change them, existing 
  ' clients will no longer be able to access the class.
  Public Const ClassId As String = "EE503236-A8E7-4DA0-83A2-28E7CB216596"
  Public Const InterfaceId As String = "3C8475CA-4EE9-4508-A25B-D2FAE55B76F1"
  Public Const EventsId As String = "CA019E37-A554-4E57-92E5-5887A4DD31E6"
#End Region

#Region "COM Registration Function(s)"
  <ComRegisterFunction()> _
  Public Shared Sub Reg(ByVal regKey As String)
    ' Registers in the ArcMap command category so the command appears in Customize.
    MxCommands.Register(regKey)
  End Sub

  <ComUnregisterFunction()> _
  Public Shared Sub Unreg(ByVal regKey As String)
    MxCommands.Unregister(regKey)
  End Sub
#End Region

#Region "Class Members"
  Private m_app As IApplication
  Private m_ext As IExtensionConfig
  ''' <summary>
  ''' Switches are read from the application config under these names; unconfigured, they stay off.
  ''' </summary>
  Private m_errorSwitch As System.Diagnostics.TraceSwitch = New System.Diagnostics.TraceSwitch("ErrorTrace", "Error Trace")
  Private m_infoSwitch As System.Diagnostics.TraceSwitch = New System.Diagnostics.TraceSwitch("InfoTrace", "Info Trace")

  'Class constructor
  Public Sub New()
    MyBase.New()
    'Set the various properties of the button here
    m_category = "Shoreline Application"
    m_name = m_category & "_" & "Normal Cast"
    m_message = "Cast transects"
    m_toolTip = "Cast transects"
    m_caption = "Cast transects"

    'Retrieve the bitmap resource for the button
    m_bitmap = New Bitmap(Me.GetType(), "castnormal.bmp")

  End Sub

#End Region

    ''' <summary>
    ''' Needs at least two layers. Lists every layer except the configured baseline and shoreline
    ''' layers in the ThemeNames form.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim i As Integer
        Dim lyrName As String
        Dim pDoc As IMxDocument
        Dim castThms As ThemeNames
        Try
            pDoc = CType(m_app.Document, IMxDocument)
            fMap = pDoc.FocusMap
            castThms = New ThemeNames
            ' Only assigned when still Nothing, so an existing status bar is kept.
            If statusBar Is Nothing Then statusBar = m_app.StatusBar
            ' Returns without a message box; the reason is only traced when InfoTrace is on.
            If fMap.LayerCount < 2 Then
                If m_infoSwitch.TraceInfo Then
                    writeLine("Less than two layers in map, cannot procced!")
                End If

                Return
            End If
            ' Must run before the loop, which compares against the layer names it loads.
            regutil.Read()
            For i = 0 To fMap.LayerCount - 1
                lyrName = fMap.Layer(i).Name
                ' Case-insensitive, so a layer matching either configured name in any case is left
                ' out.
                If Not (lyrName.ToUpper = UCase(regutil.BaselineFeatureLayer)) And _
                  Not (lyrName.ToUpper = UCase(regutil.ShorelineFeatureLayer)) Then
                    castThms.cmbExistingLayer.Items.Add(lyrName)
                End If
            Next
            castThms.Show()
        Catch ex As COMException
            handleComException(ex)
        Catch ex As Exception
            handleException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' m_app is only set for an ArcMap hook. OnClick depends on it.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            If Not hook Is Nothing Then
                'Check the type of hook to find out how the command has been called.
                If TypeOf hook Is IMxApplication Then
                    ' Called from ArcMap
                    m_app = CType(hook, IApplication) ' Explicit Cast

                    ' Looks up the Shoreline extension by its ProgID.
                    Dim extensionUid As New UID
                    extensionUid.Value = "Shoreline.ShorelineExtension"
                    ' Get the extension from the application
                    m_ext = m_app.FindExtensionByCLSID(extensionUid)
                End If
            End If
        Catch ex As COMException
            handleComException(ex)
        Catch ex As Exception
            handleException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the message with the failing method as title. The stack trace is written only when
    ''' ErrorTrace is enabled.
    ''' </summary>
    Private Sub handleComException(ByVal comex As System.Runtime.InteropServices.COMException)
    'Log the error message and provide a user friendly message to the user
        MsgBox(comex.Message, MsgBoxStyle.Information + MsgBoxStyle.OKOnly, comex.TargetSite.Name)
        If m_errorSwitch.TraceError Then Trace.WriteLine(comex.StackTrace.ToString(), "Error " & Date.Now.ToString() & ":")
        Return
    End Sub
    Private Sub handleException(ByVal ex As System.Exception)
        'Log the error message and provide a user friendly message to the user
        MsgBox(ex.Message, MsgBoxStyle.Information + MsgBoxStyle.OKOnly, ex.TargetSite.Name)
        If m_errorSwitch.TraceError Then Trace.WriteLine(ex.StackTrace.ToString(), "Error " & Date.Now.ToString() & ":")
        Return
    End Sub
    Private Sub writeLine(ByVal inStr As String)
        Trace.WriteLine(inStr, "[" & Date.Now & "] ")
    End Sub
End Class
