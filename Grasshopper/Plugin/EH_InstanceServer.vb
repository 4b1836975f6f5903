' Serves as the shared access point for the plugin's long-lived servers: the definition editor
' window plus the cursor, component, definition, settings and recent-file servers. Everything is
' Shared and the constructor is private, so no instance exists; every server except the editor,
' which is assigned from outside, is created on first access to its property and then kept.
' Convenience properties reach through these servers to the active canvas, definition and display
' conduit, returning Nothing when the chain is incomplete, and helpers redraw the canvas and Rhino
' document, locate the plugin folder, list its types and set the thread culture.
Imports System
Imports System.Collections.Generic
Imports System.IO

Imports RMA.Rhino

Imports Grasshopper.GUI
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.GUI.MRU
Imports Grasshopper.Kernel
Imports Grasshopper.Display

Namespace Plugin
Public NotInheritable Class EH_InstanceServer

#Region "Members"
#Region "Servers"
  ''' <summary>
  ''' The one server that is not created lazily; it stays Nothing until something assigns it, and
  ''' ActiveCanvas and RegenCanvas treat Nothing as no open editor.
  ''' </summary>
  Private Shared m_DefinitionEditor As GUI.EH_DefinitionEditor
  Private Shared m_CursorServer As GUI.EH_CursorServer
  Private Shared m_ComponentServer As Kernel.EH_ComponentServer
  Private Shared m_DefinitionServer As Kernel.EH_DefinitionServer
  Private Shared m_SettingsServer As EH_SettingsServer
  Private Shared m_MRU_Server As GUI.MRU.EH_MRU_Server
#End Region
#End Region

#Region "Constructors"
  Private Sub New()
    'Private constructor: No instances possible.
  End Sub
#End Region

#Region "Server Access"

  Public Shared Property DefinitionEditor() As GUI.EH_DefinitionEditor
    Get
      Return m_DefinitionEditor
    End Get
    Set(ByVal Value As GUI.EH_DefinitionEditor)
      m_DefinitionEditor = Value
    End Set
  End Property

  Public Shared ReadOnly Property CursorServer() As GUI.EH_CursorServer
    Get

      If (m_CursorServer Is Nothing) Then
        m_CursorServer = New GUI.EH_CursorServer
      End If

      Return m_CursorServer
    End Get
  End Property

  Public Shared ReadOnly Property ComponentServer() As Kernel.EH_ComponentServer
    Get

      If (m_ComponentServer Is Nothing) Then
        ' On first access a banner is shown on the Rhino main window while all assemblies are
        ' parsed; it is hidden after the Try block whether or not parsing failed.
        Dim b As New EH_Banner
        EH_FormPlacementUtil.CenterFormOnScreen(b, True)
        b.AutoHide = False : b.Show(RMA.Rhino.RhUtil.RhinoApp.MainWnd)
        RMA.Rhino.RhUtil.RhinoApp.Wait(1)
        ' Assigned before parsing, so even if parsing throws, the partly loaded server is kept and
        ' later accesses do not parse again.
        m_ComponentServer = New Kernel.EH_ComponentServer
        Try
          ' Reading the LoadCOFFImages setting also creates the settings server if it does not
          ' exist yet; the setting defaults to True.
          m_ComponentServer.ParseAllAssemblies(SettingsServer.GetValue("LoadCOFFImages", True))
        Catch ex As Exception
          ' Walks the exception and its inner exceptions, outermost first, adding one "source:
          ' message" line for each to the warning text.
          Dim lm As New List(Of String)
          Do
            lm.Add(String.Format("{0}: {1}", ex.Source, ex.Message) & vbNewLine)
            ex = ex.InnerException
          Loop While (ex IsNot Nothing)

          System.Windows.Forms.MessageBox.Show("An error occured during Assembly Parsing." & vbNewLine & _
                                               "Plugin may not function as expected." & vbNewLine & vbNewLine & _
                                               String.Join(vbNewLine, lm.ToArray), _
                                               "Grasshopper Loading Error", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
        End Try

        b.HideBanner()
      End If

      Return m_ComponentServer
    End Get
  End Property
  Public Shared ReadOnly Property DefinitionServer() As Kernel.EH_DefinitionServer
    Get
      If (m_DefinitionServer Is Nothing) Then
        m_DefinitionServer = New Kernel.EH_DefinitionServer
      End If

      Return m_DefinitionServer
    End Get
  End Property
  Public Shared ReadOnly Property SettingsServer() As EH_SettingsServer
    Get
      If (m_SettingsServer Is Nothing) Then
        m_SettingsServer = New EH_SettingsServer
      End If
      Return m_SettingsServer
    End Get
  End Property
  Public Shared ReadOnly Property MRU_Server() As Grasshopper.GUI.MRU.EH_MRU_Server
    Get
      If (m_MRU_Server Is Nothing) Then
        m_MRU_Server = New Grasshopper.GUI.MRU.EH_MRU_Server
        ' The stored list is read only once, when the server is first created.
        m_MRU_Server.ReadList()
      End If
      Return m_MRU_Server
    End Get
  End Property

  Public Shared ReadOnly Property ActiveWindow() As GUI.EH_DefinitionEditor
    Get
      Return DefinitionEditor
    End Get
  End Property
  Public Shared ReadOnly Property ActiveCanvas() As Canvas.EH_Canvas
    Get
      If (DefinitionEditor Is Nothing) Then Return Nothing
      Return DefinitionEditor.Canvas
    End Get
  End Property

  ''' <summary>
  ''' The tooltip cache is cleared even when no editor exists, so cached tooltips are rebuilt after
  ''' any regen request.
  ''' </summary>
  Public Shared Sub RegenCanvas()
    '// Clear the Tooltip cache
    GUI.EH_Tooltip.Clear()

    If (DefinitionEditor Is Nothing) Then Return
    DefinitionEditor.Canvas.Regen()
  End Sub
  Public Shared Sub RegenAll()
    RegenAll(True)
  End Sub
  ''' <summary>
  ''' Both paths regen the canvas first; True then regenerates the active Rhino document at once,
  ''' while False only asks it for a deferred redraw.
  ''' </summary>
  Public Shared Sub RegenAll(ByVal bForceRegen As Boolean)
    RegenCanvas()
    If bForceRegen Then
      RMA.Rhino.RhUtil.RhinoApp.ActiveDoc.Regen()
    Else
      RMA.Rhino.RhUtil.RhinoApp.ActiveDoc.DeferredRedraw()
    End If
  End Sub

  Public Shared ReadOnly Property ActiveDefinition() As Kernel.EH_Definition
    Get
      If (DefinitionServer Is Nothing) Then Return Nothing
      Return DefinitionServer.ActiveDefinition
    End Get
  End Property
  Public Shared ReadOnly Property ActiveConduit() As Display.EH_Conduit
    Get
      If (DefinitionServer Is Nothing) Then Return Nothing
      ' Checking IsActiveDefinition first avoids dereferencing an absent active definition.
      If (DefinitionServer.IsActiveDefinition = False) Then Return Nothing
      Return DefinitionServer.ActiveDefinition.Conduit
    End Get
  End Property
#End Region

#Region "Paths"
  Public Shared ReadOnly Property BaseDirectory() As String
    Get
      ' Uses the location of the assembly containing this class, so the result is the plugin's own
      ' folder rather than the working directory.
      Dim sAssembly As String = System.Reflection.Assembly.GetAssembly(GetType(EH_InstanceServer)).Location
      Return Path.GetDirectoryName(sAssembly)
    End Get
  End Property
  Public Shared ReadOnly Property DesktopDirectory() As String
    Get
      Return My.Computer.FileSystem.SpecialDirectories.Desktop
    End Get
  End Property
#End Region

#Region "Class type/Assembly methods"
  ''' <summary>
  ''' Returns every type defined in this plugin's assembly, non-public ones included.
  ''' </summary>
  Public Shared Function MyTypes() As System.Type()
    Dim [lib] As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(GetType(EH_InstanceServer))
    ASSERT_Util.ASSERT(([lib] Is Nothing = False), "EH_Assembly could not be constructed")
    Return [lib].GetTypes
  End Function
#End Region

#Region "Culture"
  ''' <summary>
  ''' Changes only the calling thread's CurrentCulture, so each thread whose parsing and formatting
  ''' should be culture-neutral must call it itself; the EnforceInvariantCulture setting, default
  ''' True, can turn this off.
  ''' </summary>
  Public Shared Sub EnforceInvariantCulture()
    If (SettingsServer.GetValue("EnforceInvariantCulture", True) = False) Then Return
    Dim activeThread As System.Threading.Thread = System.Threading.Thread.CurrentThread
    activeThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture
  End Sub
#End Region

End Class
End Namespace
