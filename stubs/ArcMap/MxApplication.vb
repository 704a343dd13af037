' Stand-in host for ArcMap written for this project: the application, document and status bar
' that ArcMap hands to the plug-in's commands.

Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework

''' <summary>The ArcMap application: one document and one status bar, and no extensions.</summary>
Public Class MxApplication
    Implements IApplication, IMxApplication

    Public ReadOnly Property Document As New MxDocument
    Public ReadOnly Property StatusBar As New StatusBar

    Private ReadOnly Property IApplication_Document As IDocument Implements IApplication.Document
        Get
            Return Document
        End Get
    End Property

    Private ReadOnly Property IApplication_StatusBar As IStatusBar Implements IApplication.StatusBar
        Get
            Return StatusBar
        End Get
    End Property

    ''' <summary>Always Nothing: no Shoreline extension is installed here.</summary>
    Public Function FindExtensionByCLSID(extensionCLSID As UID) As IExtension Implements IApplication.FindExtensionByCLSID
        Return Nothing
    End Function
End Class

''' <summary>The map document; its focus map is its only map.</summary>
Public Class MxDocument
    Implements IMxDocument

    Public ReadOnly Property Map As New Map

    Public ReadOnly Property FocusMap As IMap Implements IMxDocument.FocusMap
        Get
            Return Map
        End Get
    End Property
End Class

''' <summary>The status bar, holding the step progressor.</summary>
Public Class StatusBar
    Implements IStatusBar

    Public ReadOnly Property ProgressBar As New StepProgressor

    Private ReadOnly Property IStatusBar_ProgressBar As IStepProgressor Implements IStatusBar.ProgressBar
        Get
            Return ProgressBar
        End Get
    End Property
End Class

''' <summary>
''' The status bar's progressor. It keeps its range, step and position, and shows them on the
''' progress bar that the main form attaches, if any.
''' </summary>
Public Class StepProgressor
    Implements IStepProgressor

    ''' <summary>The progress bar to drive, or Nothing.</summary>
    Public Property Bar As ToolStripProgressBar
    ''' <summary>The current position; Step moves it by StepValue, held within the range.</summary>
    Public Property Position As Integer
    Public Property MinRange As Integer Implements IStepProgressor.MinRange
    Public Property MaxRange As Integer = 100 Implements IStepProgressor.MaxRange
    Public Property StepValue As Integer = 1 Implements IStepProgressor.StepValue

    Public Sub [Step]() Implements IStepProgressor.Step
        Position = Math.Max(MinRange, Math.Min(MaxRange, Position + StepValue))
        Sync()
    End Sub

    Public Sub Show() Implements IStepProgressor.Show
        If Bar IsNot Nothing Then Bar.Visible = True
        Sync()
    End Sub

    Public Sub Hide() Implements IStepProgressor.Hide
        If Bar IsNot Nothing Then Bar.Visible = False
    End Sub

    ' Copies the range and position to the bar and repaints it, as commands step in a loop.
    Private Sub Sync()
        If Bar Is Nothing Then Return
        Bar.Maximum = Math.Max(MinRange, MaxRange)
        Bar.Minimum = Math.Min(MinRange, MaxRange)
        Bar.Value = Math.Max(Bar.Minimum, Math.Min(Bar.Maximum, Position))
        Bar.ProgressBar.Refresh()
    End Sub
End Class
