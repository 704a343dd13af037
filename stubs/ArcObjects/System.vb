' Stand-in for ArcObjects' esriSystem, Framework, ArcMapUI and Utility libraries, written for this
' project from how its code calls them. It holds only the members the project calls; the host
' program (stubs/ArcMap) implements the application, document and status bar.

Namespace ESRI.ArcGIS.esriSystem
    ''' <summary>A class identifier; Value holds a GUID in braces or a ProgID.</summary>
    Public Class UID
        Public Property Value As Object
    End Class

    Public Class UIDClass
        Inherits UID
    End Class

    Public Interface IStepProgressor
        Property MinRange As Integer
        Property MaxRange As Integer
        Property StepValue As Integer
        Sub [Step]()
        Sub Show()
        Sub Hide()
    End Interface

    Public Structure tagRECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure
End Namespace

Namespace ESRI.ArcGIS.Framework
    Public Interface IDocument
    End Interface

    Public Interface IExtension
    End Interface

    Public Interface IExtensionConfig
    End Interface

    Public Interface IStatusBar
        ReadOnly Property ProgressBar As ESRI.ArcGIS.esriSystem.IStepProgressor
    End Interface

    Public Interface IApplication
        ReadOnly Property Document As IDocument
        ReadOnly Property StatusBar As IStatusBar
        Function FindExtensionByCLSID(ByVal extensionCLSID As ESRI.ArcGIS.esriSystem.UID) As IExtension
    End Interface

    Public Interface IColorPalette
        ReadOnly Property Color As ESRI.ArcGIS.Display.IColor
        Function TrackPopupMenu(ByRef rect As ESRI.ArcGIS.esriSystem.tagRECT, ByVal currentColor As ESRI.ArcGIS.Display.IColor, ByVal horizontal As Boolean, ByVal hWnd As Integer) As Boolean
    End Interface

    ''' <summary>
    ''' The colour palette. The host serves it through Chooser, which gets the current colour and
    ''' returns the chosen one, or Nothing when the user cancels. With no host it is dismissed.
    ''' </summary>
    Public Class ColorPaletteClass
        Implements IColorPalette

        Public Shared Property Chooser As Func(Of ESRI.ArcGIS.Display.IColor, ESRI.ArcGIS.Display.IColor)
        Private m_color As ESRI.ArcGIS.Display.IColor

        Public ReadOnly Property Color As ESRI.ArcGIS.Display.IColor Implements IColorPalette.Color
            Get
                Return m_color
            End Get
        End Property

        Public Function TrackPopupMenu(ByRef rect As ESRI.ArcGIS.esriSystem.tagRECT, ByVal currentColor As ESRI.ArcGIS.Display.IColor, ByVal horizontal As Boolean, ByVal hWnd As Integer) As Boolean Implements IColorPalette.TrackPopupMenu
            If Chooser Is Nothing Then Return False
            m_color = Chooser(currentColor)
            Return m_color IsNot Nothing
        End Function
    End Class
End Namespace

Namespace ESRI.ArcGIS.ArcMapUI
    Public Interface IMxApplication
    End Interface

    Public Interface IMxDocument
        Inherits ESRI.ArcGIS.Framework.IDocument
        ReadOnly Property FocusMap As ESRI.ArcGIS.Carto.IMap
    End Interface
End Namespace

Namespace ESRI.ArcGIS.Utility.BaseClasses
    ''' <summary>
    ''' Base of a toolbar command: the derived class fills the protected fields in its constructor,
    ''' the host reads them through the properties, calls OnCreate once with the application and
    ''' OnClick on each press.
    ''' </summary>
    Public MustInherit Class BaseCommand
        Protected m_category As String
        Protected m_name As String
        Protected m_message As String
        Protected m_toolTip As String
        Protected m_caption As String
        Protected m_bitmap As System.Drawing.Bitmap

        Public ReadOnly Property Caption As String
            Get
                Return m_caption
            End Get
        End Property

        Public ReadOnly Property Bitmap As System.Drawing.Bitmap
            Get
                Return m_bitmap
            End Get
        End Property

        Public ReadOnly Property Tooltip As String
            Get
                Return m_toolTip
            End Get
        End Property

        Public MustOverride Sub OnCreate(ByVal hook As Object)
        Public MustOverride Sub OnClick()
    End Class
End Namespace

Namespace ESRI.ArcGIS.Utility.CATIDs
    ''' <summary>
    ''' The ArcMap commands component category. Register marks a COM class key as implementing it;
    ''' regKey is the class key that COM registration passes, under HKEY_CLASSES_ROOT.
    ''' </summary>
    Public Class MxCommands
        Private Const CategoryKey As String = "\Implemented Categories\{B56A7C42-83D4-11D2-A2E9-080009B6F22B}"

        Public Shared Sub Register(ByVal regKey As String)
            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(ClassKey(regKey) & CategoryKey)
        End Sub

        Public Shared Sub Unregister(ByVal regKey As String)
            Microsoft.Win32.Registry.ClassesRoot.DeleteSubKey(ClassKey(regKey) & CategoryKey, False)
        End Sub

        Private Shared Function ClassKey(ByVal regKey As String) As String
            Return regKey.Substring(regKey.IndexOf("\") + 1)
        End Function
    End Class
End Namespace
