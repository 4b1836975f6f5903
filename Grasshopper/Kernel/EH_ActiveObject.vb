Option Strict On
Option Explicit On 
Option Infer Off

Imports Grasshopper.Display
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports System.Windows.Forms
Imports GH_IO.Serialization
Imports Grasshopper.Archive
Imports Grasshopper.Attributes
Imports Grasshopper.Kernel.Parameters

Namespace Kernel
    ''' <summary>
    ''' Base for canvas objects that take part in solutions. It tracks the phase reached in the last
    ''' solution, keeps runtime warnings and errors, and persists the preview flag in both archive
    ''' formats.
    ''' </summary>
    Public MustInherit Class EH_ActiveObject
        Inherits EH_DefinitionObject
        Implements IEH_ActiveObject


#Region " Members "

        ''' <summary>
        ''' Starts at Blank and is set by the Solution_* methods. After Solution_Compute it reads
        ''' Completed, not Compute.
        ''' </summary>
        Protected m_Phase As EH_SolutionPhase = EH_SolutionPhase.Blank
        Protected m_RuntimeWarnings As New List(Of String)
        Protected m_RuntimeErrors As New List(Of String)
        ''' <summary>
        ''' New instances show preview geometry until the flag is switched off or a saved value is
        ''' read.
        ''' </summary>
        Protected m_Preview As Boolean = True

#End Region 'Members

        Public MustOverride Function DependsOn(ByVal PotentialSource As IEH_ActiveObject) As Boolean Implements IEH_ActiveObject.DependsOn
        ''' <summary>
        ''' True for objects that supply data of their own rather than only pass on what they get.
        ''' False unless a derived class says otherwise.
        ''' </summary>
        Public Overridable ReadOnly Property IsDataProvider() As Boolean Implements IEH_ActiveObject.IsDataProvider
            Get
                Return False
            End Get
        End Property

#Region " Constructors "

        Protected Sub New(ByVal Tag As IEH_InstanceDescription)
            MyBase.New(Tag)
        End Sub

        Protected Sub New(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, _
                          ByVal sCategory As String)
            Me.New(New EH_InstanceDescription(sName, sAbbreviation, sDescription, sCategory))
        End Sub

#End Region 'Constructors

#Region " Events "

        ''' <summary>
        ''' This method will be called when Grasshopper requires the preview geometry to be cleared.
        ''' Overriders can overwrite this method, but needs to call it before doing anything else.
        ''' </summary>
        ''' <remarks>Default behaviour is to clear the preview conduit of this document or definition</remarks>
        Public Overridable Sub OnPreviewExpired() Implements IEH_ActiveObject.OnPreviewExpired
            ' Does nothing unless IsDefinition is true, so preview geometry is only cleared
            ' through the definition's conduit.
            If Not IsDefinition Then Return

            'Clear any preview geometry.
            ClearPreviewGeometry(Definition.Conduit)
            ' Runs after ClearPreviewGeometry, so the conduit is already empty when the
            ' definition's preview is expired.
            Definition.ExpirePreview(False)

        End Sub

        ''' <summary>
        ''' This method will be called whenever Grasshopper marks the current solution expired.
        ''' This method should clear any output caches if appropriate and invalidate the preview
        ''' display.
        ''' Default behaviours marks the solution for recomputation if the instance is bound to a
        ''' Grasshopper document through its definition.
        ''' </summary>
        Public Overridable Sub OnSolutionExpired(ByVal bAutoRecompute As Boolean) Implements IEH_ActiveObject.OnSolutionExpired

            ' Unbound instances have no definition to notify, so an expiry is ignored.
            If Definition Is Nothing Then Return

            'Mark the definition as modified
            Definition.ExpireSolution(Me)

            ' The definition is marked expired even when bAutoRecompute is False. Only the new
            ' solution request depends on the flag.
            If bAutoRecompute Then
                'Mark the definition for a new solution
                Definition.NewSolution(False, EH_SolutionCause.CanvasEvent)

                If Not Definition.RespondToGrasshopperEvents Then

                    'If this definition does not respond to GH events 
                    'we need to force a redraw of the entire canvas.
                    'This call does not in any way trigger a recompute of the definition.
                    Plugin.EH_InstanceServer.RegenCanvas()

                End If
            End If

        End Sub

#End Region 'Events

#Region " Implementation of IEH_ActiveObject "

        ' ReSharper disable InconsistentNaming

        ''' <summary>
        ''' Gets the progress status of this instance during the last solution in which it participated
        ''' </summary>
        Public Overridable ReadOnly Property Phase() As EH_SolutionPhase Implements IEH_ActiveObject.Phase
            Get
                Return m_Phase
            End Get
        End Property

        ''' <summary>
        ''' Called by Grasshopper when the current object instance needs to carry out a partial solution.
        ''' This corresponds to either one of the following method calls:
        ''' <para>Solution_Blank()   (corresponds to EH_SolutionPhase.Blank)</para>
        ''' <para>Solution_Collect() (corresponds to EH_SolutionPhase.Collect)</para>
        ''' <para>Solution_Compute() (corresponds to EH_SolutionPhase.Compute)</para>
        ''' </summary>
        ''' <remarks>Overriding this method is <em>strongly</em> discouraged.</remarks>
        Public Overridable Sub PerformSolution(ByVal iPhase As EH_SolutionPhase) Implements IEH_ActiveObject.PerformSolution
            ' Blank, Collect and Compute are the only phases handled. Any other value, including
            ' Completed, only raises the assertion.
            Select Case iPhase
                Case EH_SolutionPhase.Blank : Solution_Blank()
                Case EH_SolutionPhase.Collect : Solution_Collect()
                Case EH_SolutionPhase.Compute : Solution_Compute()
                Case Else
                    ASSERT(False, "EH_ActiveObject.PerformSolution() called with invalid phase flag")
            End Select
        End Sub

        ''' <summary>
        ''' Called when minimal preparation of the solution is necessary.
        ''' Note:
        ''' Overriders <em>must</em> call this base class method, which maintains runtime messages.
        ''' </summary>
        ''' <remarks>Users should only implement once of either Solution_Blank or PerformSolution.
        ''' If Solution_Blank is implemented, it will override PerformSolution.
        ''' </remarks>
        Protected Friend Overridable Sub Solution_Blank()
            ' Messages are cleared here, so each solution starts with empty warning and error
            ' lists. Overrides that skip the base call keep old messages.
            ClearRuntimeMessages()
            m_Phase = EH_SolutionPhase.Blank
        End Sub

        ''' <summary>
        ''' Called when all inputs need to be processed and any runtime messages or errors converted into output data.
        ''' Note:
        ''' Overriders <em>must</em> call this base class method in case some internal monitoring is going to be added.
        ''' </summary>
        ''' <remarks>Users should only implement once of either Solution_Collect or PerformSolution.
        ''' If Solution_Collect is implemented, it will override PerformSolution.
        ''' </remarks>
        Protected Friend Overridable Sub Solution_Collect()
            m_Phase = EH_SolutionPhase.Collect
        End Sub

        ''' <summary>
        ''' Called when the main calculation of a component is required.
        ''' Note:
        ''' Overriders <em>are strongly encouraged</em> to call this base class method in case some internal monitoring is going to be added.
        ''' </summary>
        ''' <remarks>Users should only implement once of either Solution_Compute or PerformSolution.
        ''' If Solution_Compute is implemented, it will override PerformSolution.
        ''' </remarks>
        Protected Friend Overridable Sub Solution_Compute()
            m_Phase = EH_SolutionPhase.Completed
        End Sub

        ''' <summary>
        ''' Called to ensure that Remote UUIDs are in memory and associated with the correct RDK components.
        ''' </summary>
        ''' <remarks>Overriding this method is rarely if ever necessary.</remarks>
        Public Overridable Sub RegisterRemoteUUIDs(ByVal iList As EH_UUID_Lut) Implements IEH_ActiveObject.RegisterRemoteUUIDs
        End Sub

        ''' <summary>
        ''' Forces a runtime message cleanup.
        ''' </summary>
        ''' <remarks>
        ''' This method should be considered Private. It is only used by Phase Solutions to clear runtime messages.
        ''' Overriding this method is <em>strongly</em> discouraged. Instead, derive from PerformSolution directly.
        ''' </remarks>
        Public Overridable Sub ClearRuntimeMessages() Implements IEH_ActiveObject.ClearRuntimeMessages
            m_RuntimeWarnings.Clear()
            m_RuntimeErrors.Clear()
        End Sub

        ''' <summary>
        ''' Adds a runtime message to this object.
        ''' </summary>
        ''' <remarks>
        ''' This method can be overridden but it is discouraged.
        ''' </remarks>
        Public Overridable Sub AddRuntimeMessage(ByVal Type As EH_RuntimeMessageLevel, ByVal Message As String) _
            Implements IEH_ActiveObject.AddRuntimeMessage
            ' Null and empty messages are dropped silently.
            If Message Is Nothing Then Return
            If Message.Length = 0 Then Return

            ' Each accepted message is stored on this instance and also sent to EH_LogServer. Any
            ' level other than Warning or Error is neither stored nor logged.
            Select Case Type
                Case EH_RuntimeMessageLevel.Blank
                    ASSERT(False, "RuntimeMessageLevel.Blank is not a valid flag when adding messages")
                    ' Blank is rejected and nothing is stored.
                    Return

                Case EH_RuntimeMessageLevel.Warning
                    m_RuntimeWarnings.Add(Message)
                    EH_LogServer.AddMessage(Message, EH_RuntimeMessageType.Warning, Nothing)

                Case EH_RuntimeMessageLevel.Error
                    m_RuntimeErrors.Add(Message)
                    EH_LogServer.AddMessage(Message, EH_RuntimeMessageType.Error, Nothing)
            End Select
        End Sub

        ''' <summary>
        ''' Retrieves the List of runtime errors
        ''' </summary>
        ''' <remarks>
        ''' This property can be overridden but it is discouraged.
        ''' </remarks>
        Public Overridable ReadOnly Property RuntimeErrors() As List(Of String) Implements IEH_ActiveObject.RuntimeErrors
            Get
                ' The live list is returned, not a copy, so callers that change it change this
                ' object's state.
                Return m_RuntimeErrors
            End Get
        End Property

        ''' <summary>
        ''' Retrieves the List of runtime warnings
        ''' </summary>
        ''' <remarks>
        ''' This property can be overridden but it is discouraged.
        ''' </remarks>
        Public Overridable ReadOnly Property RuntimeWarnings() As List(Of String) Implements IEH_ActiveObject.RuntimeWarnings
            Get
                Return m_RuntimeWarnings
            End Get
        End Property

        ''' <summary>
        ''' Retrieves the worst runtime message level
        ''' </summary>
        ''' <remarks>
        ''' This property can be overridden but it is discouraged.
        ''' </remarks>
        Public Overridable ReadOnly Property RuntimeMessageLevel() As EH_RuntimeMessageLevel Implements IEH_ActiveObject.RuntimeMessageLevel
            Get
                ' Errors outrank warnings. One error gives Error whatever the warning count.
                If m_RuntimeErrors.Count > 0 Then Return EH_RuntimeMessageLevel.Error
                If m_RuntimeWarnings.Count > 0 Then Return EH_RuntimeMessageLevel.Warning
                Return EH_RuntimeMessageLevel.Blank
            End Get
        End Property

        ' ReSharper restore InconsistentNaming

#End Region 'Implementation of IEH_ActiveObject

#Region " Appending menu items "


        ''' <summary>
        ''' Appends the Instance-Specific context menu to the iMenu ToolStripDropDown.
        ''' </summary>
        Public Overrides Function AppendToInstanceMenu(ByVal iMenu As ToolStripDropDown) As Boolean

            ' Menu order is name, optional preview toggle, messages, items from derived classes,
            ' then help, with separators between the groups.
            Menu_AppendObjectName(iMenu)

            'Append the preview check-box (tops-level objects only)
            If PreviewCapable AndAlso Attributes.IsTopLevel Then
                Menu_AppendPreviewItem(iMenu)
            End If

            Menu_AppendSeparator(iMenu)
            Menu_AppendWarningsAndErrors(iMenu)
            Menu_AppendSeparator(iMenu)
            Menu_AppendDerivedItems(iMenu)

            Menu_AppendSeparator(iMenu)
            Menu_AppendObjectHelp(iMenu)
            Return True
        End Function

        Protected Sub Menu_AppendWarningsAndErrors(ByVal iMenu As ToolStripDropDown)

            If RuntimeMessageLevel = EH_RuntimeMessageLevel.Blank Then
                Menu_AppendGenericMenuItem(iMenu, "No Runtime messages", Nothing, My.Resources.NoRuntimeMessage, Nothing, True, False)
                Exit Sub
            End If

            If m_RuntimeWarnings.Count > 0 Then
                Dim item As ToolStripMenuItem = Menu_AppendGenericMenuItem(iMenu, "Runtime warnings", Nothing, My.Resources.RuntimeWarning, Nothing, True, False)

                ' At most 40 entries are listed, numbered from 1. For example, 55 warnings list
                ' items 1 to 40 and then an ellipsis entry.
                For i As Integer = 0 To Math.Min(m_RuntimeWarnings.Count - 1, 39)
                    Menu_AppendGenericMenuItem(item.DropDown, String.Format("{0}. {1}", i + 1, m_RuntimeWarnings(i)), Nothing, My.Resources.RuntimeWarning, Nothing, True, False)
                Next
                ' The ellipsis appears whenever there are 40 or more warnings, including exactly
                ' 40.
                If m_RuntimeWarnings.Count >= 40 Then Menu_AppendGenericMenuItem(item.DropDown, "……", Nothing, My.Resources.RuntimeWarning, Nothing, True, False)
            End If

            If m_RuntimeErrors.Count > 0 Then
                Dim item As ToolStripMenuItem = Menu_AppendGenericMenuItem(iMenu, "Runtime errors", Nothing, My.Resources.RuntimeError, Nothing, True, False)

                ' Errors use the same 40-entry cap as warnings.
                For i As Integer = 0 To Math.Min(m_RuntimeErrors.Count - 1, 39)
                    Menu_AppendGenericMenuItem(item.DropDown, String.Format("{0}. {1}", i + 1, m_RuntimeErrors(i)), Nothing, My.Resources.RuntimeError, Nothing, True, False)
                Next
                If m_RuntimeErrors.Count >= 40 Then Menu_AppendGenericMenuItem(item.DropDown, "……", Nothing, My.Resources.RuntimeError, Nothing, True, False)
            End If

        End Sub

        ''' <summary>
        ''' Appends the derived context menu items to the iMenu ToolStripDropDown.
        ''' </summary>
        Public Overridable Sub Menu_AppendDerivedItems(ByVal iMenu As ToolStripDropDown)

        End Sub

        Protected Sub Menu_AppendPreviewItem(ByVal iMenu As ToolStripDropDown)
            ' The check state comes from the current PreviewGeometry value when the menu is built.
            Menu_AppendGenericMenuItem(iMenu, "Preview", AddressOf Menu_PreviewItemCheckChanged, _
                                       Nothing, _
                                       Nothing, _
                                       True, _
                                       PreviewGeometry)
        End Sub

        Private Sub Menu_PreviewItemCheckChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Toggle first, then expire the preview so the conduit is cleared, then regenerate so
            ' the new state is drawn.
            PreviewGeometry = Not PreviewGeometry
            OnPreviewExpired()

            Plugin.EH_InstanceServer.RegenAll()
        End Sub

#End Region 'Appending menu items

#Region " Conduit methods "

        ''' <summary>
        ''' Returns true only if this object has direct preview elements.
        ''' </summary>
        Public Overridable ReadOnly Property PreviewCapable() As Boolean Implements IEH_ActiveObject.PreviewCapable
            Get
                ' Returns False by default, so the preview toggle is hidden unless a derived class
                ' overrides this.
                Return False
            End Get
        End Property

        Public Overridable Property PreviewGeometry() As Boolean Implements IEH_ActiveObject.PreviewGeometry
            Get
                Return m_Preview
            End Get
            Set(ByVal value As Boolean)
                m_Preview = value
            End Set
        End Property

        ''' <summary>
        ''' Called whenever Grasshopper/Rhino triggers a DrawConduit event 
        ''' and determines that the preview geometry needs to be recalculated.
        ''' Override this method to draw custom geometry.
        ''' </summary>
        Public Overridable Sub BakePreview(ByVal iConduit As EH_Conduit) Implements IEH_ActiveObject.BakePreview

        End Sub

        ''' <summary>
        ''' Called whenever the preview geometry needs to be cleared.
        ''' Top-level objects need to make sure any overloaded versions of this
        ''' method will call this base class method.
        ''' </summary>
        ''' <remarks>
        ''' Default behaviour is nothing at all.
        ''' </remarks>
        Public Overridable Sub ClearPreviewGeometry(ByVal iConduit As EH_Conduit) Implements IEH_ActiveObject.ClearPreviewGeometry

        End Sub

#End Region '

#Region " Geometry methods "


        ''' <summary>
        ''' Does nothing by default. obj_att may be Nothing when callers omit it.
        ''' </summary>
        Public Overridable Sub BakeGeometry( _
            ByVal iDoc As MRhinoDoc, _
            Optional ByVal obj_att As IRhinoObjectAttributes = Nothing) Implements IEH_ActiveObject.BakeGeometry

        End Sub

        ''' <summary>
        ''' Builds attributes from the host's defaults, places new objects on the active document's
        ''' current layer and applies the isoparm setting.
        ''' </summary>
        Public Shared Function BakeGeometryDefaultAttributes() As MRhinoObjectAttributes
            Dim obj_att As New MRhinoObjectAttributes()
            obj_att.Default()

            obj_att.m_layer_index = RhUtil.RhinoApp().ActiveDoc().m_layer_table.CurrentLayerIndex()
            ' When surface isoparms are shown, the configured count for new objects is copied.
            ' Otherwise -1 is stored.
            If RhUtil.RhinoApp().AppSettings().GeneralSettings().m_show_surface_isoparms Then
                obj_att.m_wire_density = RhUtil.RhinoApp().AppSettings().GeneralSettings().m_new_object_isoparm_count
            Else
                obj_att.m_wire_density = -1
            End If

            Return obj_att
        End Function

#End Region '

#Region " IO methods "

        Public Overrides Function Write_WRM(ByVal iWriter As IEH_ArchiveWriter) As Boolean

            ' The preview flag is written after the base data. Read_WRM must read in the same
            ' order.
            Write_WRM = MyBase.Write_WRM(iWriter)
            iWriter.WriteBoolean(PreviewGeometry)

        End Function
        Public Overrides Function Read_WRM(ByVal iReader As IEH_ArchiveReader) As Boolean

            ' Messages and phase are reset before loading, so nothing from an earlier solution
            ' survives a read.
            PerformSolution(EH_SolutionPhase.Blank)
            Read_WRM = MyBase.Read_WRM(iReader)
            ' Read after the base data to match the order used by Write_WRM.
            PreviewGeometry = iReader.ReadBoolean

        End Function
        Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean
            Write = MyBase.Write(writer)
            ' The "Preview" key must stay identical in Read.
            writer.SetBoolean("Preview", PreviewGeometry)
        End Function
        Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean
            Read = MyBase.Read(reader)
            PreviewGeometry = reader.GetBoolean("Preview")
        End Function

#End Region 'IO methods

    End Class
End Namespace
