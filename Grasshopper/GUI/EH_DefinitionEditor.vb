Imports System.ComponentModel
Imports Grasshopper.Kernel.Expressions
Imports System.Threading
Imports Grasshopper.Kernel
Imports Grasshopper.GUI.Gradient
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.GUI.Canvas.Interaction
Imports Grasshopper.Utility
Imports Grasshopper.GUI.RibbonControl
Imports Grasshopper.GUI.Script
Imports Grasshopper.Kernel.Attributes
Imports Grasshopper.Kernel.Expressions.Variables
Imports Grasshopper.GUI.Base
Imports Grasshopper.Components
Imports System.Drawing.Drawing2D
Imports Rhino.Geometry
Imports Grasshopper.Kernel.Special
Imports GH_IO.Serialization
Imports Grasshopper.Kernel.Data

Namespace GUI

    ''' <summary>
    ''' EH_DefinitionEditor represents a form that is used to edit a Grasshopper Definition.
    ''' </summary>
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class EH_DefinitionEditor
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Holds the designer-created items that need disposal. Dispose releases them as one group.
        ''' </summary>
        Private components As System.ComponentModel.IContainer

#Region " Members "

        ''' <summary>
        ''' The window starts expanded. This flag is meant to agree with which of the two stored
        ''' heights is in use.
        ''' </summary>
        Protected m_Collapsed As Boolean = False

        ''' <summary>
        ''' Expanded height (the one you see more).
        ''' </summary>
        Protected m_ExpandedHeight As Integer = -1

        ''' <summary>
        ''' Collapsed height (aka the caption bar).
        ''' </summary>
        Protected m_CollapsedHeight As Integer = -1

        ''' <summary>
        ''' Nothing until a definition is recorded. Readers must check for that before using it.
        ''' </summary>
        Private m_last_used_def As EH_Definition = Nothing

#End Region

#Region " Curve Editor Handlers "
        ''' <summary>
        ''' Starts at 0 on each new editor instance. It is not shared between windows.
        ''' </summary>
        Private m_PasteOffset As Integer = 0

#End Region

        ''' <summary>
        ''' A Windows Forms timer raises Tick on the UI thread, so its handler may touch the status
        ''' bar controls directly. It is built in the field initializer, which runs before the
        ''' constructor body, so it exists before InitializeComponent. It is not added to
        ''' components.
        ''' </summary>
        Protected WithEvents m_statusbar_timer As System.Windows.Forms.Timer = New System.Windows.Forms.Timer
        ''' <summary>
        ''' Nothing until a status message is stored. Any code that reads it has to allow for that.
        ''' </summary>
        Protected m_statusbar_message As EH_RuntimeMessage

        ''' <summary>
        ''' Win32 SetFocus gives keyboard focus only to a window attached to the calling thread's
        ''' message queue, so call it from the UI thread with a handle owned by that thread. The
        ''' native function returns the previous focus handle. Declaring it as a Sub throws that
        ''' value away. Being Private, it can only be reached from inside this class.
        ''' </summary>
        Private Declare Sub SetFocus Lib "user32" Alias "SetFocus" (ByVal hWnd As IntPtr)

        ''' <summary>
        ''' InitializeComponent creates every control field declared above. Any code that touches
        ''' those fields must come after this call, or it will find them still Nothing.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' The Finally block makes sure the base form is disposed even if releasing components
        ''' throws. When disposing is False, the call comes from finalization, so managed components
        ''' are left alone and only the base class cleans up.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                ' components is Nothing when the designer created no items that need it, so it is
                ' checked before Dispose is called.
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
                ' Mono's ContextMenuStrip(IContainer) does not join the container, so the MRU drop-down
                ' and its timeline are disposed here, not left to the finalizer (which ends the host).
                If disposing Then mnuMRU.Dispose()
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

    End Class

End Namespace
