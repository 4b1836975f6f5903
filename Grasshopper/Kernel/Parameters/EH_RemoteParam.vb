' Wraps another parameter and stands in for it: nearly every IEH_Param and EH_ActiveObject member
' reads from, writes to or calls the same member on Target. Only three things live on the proxy
' itself: its input/output role, its Exposure flags and its own floating attributes. Most members
' use Target without checking for Nothing, so a target has to be assigned before the proxy is
' solved, drawn, named or wired. Only ReleaseGripOverrides, Icon_24x24 and IsTarget tolerate a
' missing target. All four archive methods return False without touching the reader or writer, so
' the proxy persists nothing of its own.
Imports Grasshopper.Archive
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Special
Imports Grasshopper.Kernel.Attributes
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Canvas

Namespace Kernel.Parameters
    Public Class EH_RemoteParam
        Inherits EH_ActiveObject
        Implements IEH_Param

#Region " private members "

        ''' <summary>
        ''' Set once in the constructor and never changed afterwards; it alone decides Kind and
        ''' ActAsInputParameter, whatever the target's own kind is.
        ''' </summary>
        Protected m_bInput As Boolean
        ''' <summary>
        ''' The wrapped parameter that almost every member forwards to; it can be replaced later
        ''' through the Target property.
        ''' </summary>
        Protected m_Target As IEH_Param
        ''' <summary>
        ''' Kept on the proxy rather than the target, so two proxies of the same target can expose
        ''' it differently; starting at None means ExposeInput and ExposeOutput both read False
        ''' until set.
        ''' </summary>
        Protected m_Exposure As EH_ParamExposure = EH_ParamExposure.None

#End Region

#Region " constructors "

        ''' <summary>
        ''' The "-" names and "Hidden" category passed to the base are never what callers see,
        ''' because Name, NickName, Abbreviation, Description and Category are all overridden to
        ''' read from the target.
        ''' </summary>
        Public Sub New(ByVal nTarget As IEH_Param, bActAsInputParam As Boolean)
            MyBase.New("-", "-", "-", "Hidden")
            Me.m_Target = nTarget
            Me.m_bInput = bActAsInputParam
        End Sub


        ''' <summary>
        ''' Returns quietly when there is no target or the target has no attributes, so it is the
        ''' one forwarding member that can be called before a target is assigned.
        ''' </summary>
        Public Sub ReleaseGripOverrides() Implements IEH_Param.ReleaseGripOverrides
            If Target Is Nothing Then Return
            If Target.Attributes Is Nothing Then Return

            Target.Attributes.ReleaseGripOverrides()
        End Sub

#End Region

#Region " properties "
        ''' <summary>
        ''' The attributes are built around the proxy itself, not the target, so the proxy gets its
        ''' own canvas layout while its content comes from the target; it always reports success.
        ''' </summary>
        Public Overrides Function CreateStandAloneAttributes() As Boolean
            Attributes = New EH_FloatingParamAttributes(Me)
            Return True
        End Function

        ''' <summary>
        ''' Returning False keeps the proxy type out of the UI's object listings.
        ''' </summary>
        Public Overrides ReadOnly Property ExposeInUI As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' A fixed identifier reported by every instance; changing it changes the identity under
        ''' which this type is known.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{D5941BF8-5F52-4b59-95AC-E43D9AFB400D}")
            End Get
        End Property

        ''' <summary>
        ''' Borrows the target's icon when a target is set and returns Nothing otherwise, so it
        ''' never fails on a missing target.
        ''' </summary>
        Public Overrides ReadOnly Property Icon_24x24 As System.Drawing.Bitmap
            Get
                If (IsTarget = True) Then Return (Target.Icon_24x24)
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Dependency checks run against the target's wiring, so a proxy depends on whatever its
        ''' target depends on.
        ''' </summary>
        Public Overrides Function DependsOn(PotentialSource As IEH_ActiveObject) As Boolean
            Return Target.DependsOn(PotentialSource)
        End Function
        ''' <summary>
        ''' Source count, source list and adding or removing sources all act on the target's list,
        ''' so wiring a wire to the proxy wires the target.
        ''' </summary>
        Public ReadOnly Property SourceCount() As Integer Implements IEH_Param.SourceCount
            Get
                Return Target.SourceCount
            End Get
        End Property
        Public Sub AddSource(ByVal nSource As IEH_Param) Implements IEH_Param.AddSource
            Target.AddSource(nSource)
        End Sub
        Public Sub AddSource(ByVal nSource As IEH_Param, AtIndex As Integer) Implements IEH_Param.AddSource
            Target.AddSource(nSource, AtIndex)
        End Sub
        Public ReadOnly Property Sources() As System.Collections.Generic.List(Of IEH_Param) Implements IEH_Param.Sources
            Get
                Return Target.Sources
            End Get
        End Property
        Public Sub RemoveSource(ByVal iSource As IEH_Param) Implements IEH_Param.RemoveSource
            Target.RemoveSource(iSource)
        End Sub
        Public Sub RemoveAllSources() Implements IEH_Param.RemoveAllSources
            Target.RemoveAllSources()
        End Sub

        ''' <summary>
        ''' Proxy-source bookkeeping belongs entirely to the target; these members only relay the
        ''' calls and results.
        ''' </summary>
        Public ReadOnly Property HasProxySources() As Boolean Implements IEH_Param.HasProxySources
            Get
                Return Target.HasProxySources
            End Get
        End Property
        Public ReadOnly Property ProxySourceCount() As Integer Implements IEH_Param.ProxySourceCount
            Get
                Return Target.ProxySourceCount
            End Get
        End Property
        Public Sub ClearProxySources() Implements IEH_Param.ClearProxySources
            Target.ClearProxySources()
        End Sub
        Public Sub CreateProxySources() Implements IEH_Param.CreateProxySources
            Target.CreateProxySources()
        End Sub
        Public Function RelinkProxySources(Definition As EH_Definition) As Boolean Implements IEH_Param.RelinkProxySources
            Return Target.RelinkProxySources(Definition)
        End Function

        ''' <summary>
        ''' Returns the target's recipients list, not a separate list for the proxy.
        ''' </summary>
        Public ReadOnly Property Recipients As System.Collections.Generic.List(Of IEH_Param) Implements IEH_Param.Recipients
            Get
                Return Target.Recipients
            End Get
        End Property

        ''' <summary>
        ''' A plain field-backed property with no forwarding and no change notification; ExposeInput
        ''' and ExposeOutput are built on top of it.
        ''' </summary>
        Public Property Exposure() As EH_ParamExposure Implements IEH_Param.Exposure
            Get
                Return Me.m_Exposure
            End Get
            Set(value As EH_ParamExposure)
                Me.m_Exposure = value
            End Set
        End Property

#Region " PERSISTENT PROPERTIES "
        ''' <summary>
        ''' Gets the persistent value of IEH_Param.ExposeInput
        ''' </summary>
        ''' <value>If the parameter is set to Expose Input or Expose Both</value>
        Public Overridable Property ExposeInput() As Boolean Implements IEH_Param.ExposeInput
            Get
                ' VB compares left to right, so this reads as (Exposure = Hotwire_Input) = True;
                ' the getter is True for Hotwire_Input or Hotwire_Both.
                If (Exposure = EH_ParamExposure.Hotwire_Input = True) Then Return (True)
                If (Exposure = EH_ParamExposure.Hotwire_Both = True) Then Return (True)
                Return (False)
            End Get
            Set(value As Boolean)
                ' Exposure is handled as an input flag and an output flag packed into one value.
                ' Turning input on adds it to what is there, e.g. Hotwire_Output becomes
                ' Hotwire_Both; turning it off removes only input, e.g. Hotwire_Both becomes
                ' Hotwire_Output.
                If (value = True) Then
                    Select Case Me.Exposure
                        Case EH_ParamExposure.None
                            Exposure = EH_ParamExposure.Hotwire_Input
                        Case EH_ParamExposure.Hotwire_Output
                            Exposure = EH_ParamExposure.Hotwire_Both
                        ' Input is already exposed in these two states, so setting True leaves
                        ' Exposure unchanged.
                        Case EH_ParamExposure.Hotwire_Input
                        Case EH_ParamExposure.Hotwire_Both
                    End Select
                Else
                    Select Case Me.Exposure
                        Case EH_ParamExposure.Hotwire_Input
                            Exposure = EH_ParamExposure.None
                        Case EH_ParamExposure.Hotwire_Both
                            Exposure = EH_ParamExposure.Hotwire_Output
                        ' Input is already hidden in these two states, so setting False changes
                        ' nothing.
                        Case EH_ParamExposure.None
                        Case EH_ParamExposure.Hotwire_Output
                    End Select
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gets the persisten value of IEH_Param.ExposeOutput
        ''' </summary>
        ''' <value>If the parameter is set to Expose Output or Expose Both</value>
        Public Overridable Property ExposeOutput() As Boolean Implements IEH_Param.ExposeOutput
            Get
                ' Same left-to-right reading as in ExposeInput; True for Hotwire_Output or
                ' Hotwire_Both.
                If (Exposure = EH_ParamExposure.Hotwire_Output = True) Then Return (True)
                If (Exposure = EH_ParamExposure.Hotwire_Both = True) Then Return (True)
                Return (False)
            End Get
            Set(value As Boolean)
                ' Mirror of ExposeInput on the output flag. For example, with Hotwire_Input,
                ' setting True gives Hotwire_Both; with Hotwire_Both, setting False gives
                ' Hotwire_Input.
                If (value = True) Then
                    Select Case Me.Exposure
                        Case EH_ParamExposure.None
                            Exposure = EH_ParamExposure.Hotwire_Output
                        Case EH_ParamExposure.Hotwire_Input
                            Exposure = EH_ParamExposure.Hotwire_Both
                        ' Output is already exposed here, so nothing changes.
                        Case EH_ParamExposure.Hotwire_Output
                        Case EH_ParamExposure.Hotwire_Both
                    End Select
                Else
                    Select Case Me.Exposure
                        Case EH_ParamExposure.Hotwire_Output
                            Exposure = EH_ParamExposure.None
                        Case EH_ParamExposure.Hotwire_Both
                            Exposure = EH_ParamExposure.Hotwire_Input
                        ' Output is already hidden here, so nothing changes.
                        Case EH_ParamExposure.None
                        Case EH_ParamExposure.Hotwire_Input
                    End Select
                End If
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Reflects the constructor flag; there is no way to change the role after construction.
        ''' </summary>
        Public ReadOnly Property ActAsInputParameter() As Boolean Implements IEH_Param.ActAsInputParameter
            Get
                Return Me.m_bInput
            End Get
        End Property
        ''' <summary>
        ''' Reassigning the target redirects every forwarding member to the new parameter, while
        ''' Exposure and the input/output role stay with the proxy.
        ''' </summary>
        Public Property Target() As IEH_Param Implements IEH_Param.Target
            Get
                Return Me.m_Target
            End Get
            Set(ByVal value As IEH_Param)
                Me.m_Target = value
            End Set
        End Property
        ''' <summary>
        ''' True whenever a target is assigned; this is the guard that Icon_24x24 relies on.
        ''' </summary>
        Public ReadOnly Property IsTarget() As Boolean Implements IEH_Param.IsTarget
            Get
                Return (Not (Me.m_Target Is Nothing))
            End Get
        End Property

        ''' <summary>
        ''' Whether the proxy counts as a data provider depends entirely on its target.
        ''' </summary>
        Public Overrides ReadOnly Property IsDataProvider() As Boolean
            Get
                Return Target.IsDataProvider
            End Get
        End Property

        ''' <summary>
        ''' Ignores bForceRecompute and the target's own kind. A proxy built with bActAsInputParam =
        ''' True reports Input even when it wraps an output parameter.
        ''' </summary>
        Public ReadOnly Property Kind(Optional bForceRecompute As Boolean = False) As EH_ParamKind Implements IEH_Param.Kind
            Get
                If (Me.m_bInput) Then Return (EH_ParamKind.Input)
                Return (EH_ParamKind.Output)
            End Get
        End Property

#Region " PARAM SETTINGS PROPERTIES "
        ''' <summary>
        ''' Both directions act on the target, so changing the list setting through the proxy
        ''' changes the target's setting.
        ''' </summary>
        Public Property IsListParameter() As Boolean Implements IEH_Param.IsListParameter
            Get
                Return Target.IsListParameter
            End Get
            Set(value As Boolean)
                Target.IsListParameter = value
            End Set
        End Property
        ''' <summary>
        ''' Goes through the field rather than the Target property, with the same effect: the
        ''' target's optional flag is read and written.
        ''' </summary>
        Public Property OptionalParameter() As Boolean Implements IEH_Param.OptionalParameter
            Get
                Return Me.m_Target.OptionalParameter
            End Get
            Set(ByVal value As Boolean)
                Me.m_Target.OptionalParameter = value
            End Set
        End Property
#End Region

#Region " NOMENCLATURE PROPERTIES "
        ''' <summary>
        ''' Renaming through the proxy renames the target, and every proxy of that target shows the
        ''' new name.
        ''' </summary>
        Public Overrides Property Name() As String
            Get
                Return Target.Name
            End Get
            Set(ByVal Value As String)
                Target.Name = Value
            End Set
        End Property
        Public Overrides Property NickName() As String
            Get
                Return Target.NickName
            End Get
            Set(ByVal Value As String)
                Target.NickName = Value
            End Set
        End Property
        Public Overrides Property Abbreviation() As String
            Get
                Return Target.Abbreviation
            End Get
            Set(ByVal Value As String)
                Target.Abbreviation = Value
            End Set
        End Property
        Public Overrides Property Description() As String
            Get
                Return Target.Description
            End Get
            Set(ByVal Value As String)
                Target.Description = Value
            End Set
        End Property
        ''' <summary>
        ''' Reports the target's category, not the "Hidden" value given to the base constructor.
        ''' </summary>
        Public Overrides ReadOnly Property Category() As String
            Get
                Return Target.Category
            End Get
        End Property
        ''' <summary>
        ''' The instance menu is filled by the target, and its return value is passed back
        ''' unchanged.
        ''' </summary>
        Public Overrides Function AppendToInstanceMenu(ByVal iMenu As System.Windows.Forms.ToolStripDropDown) As Boolean
            Return Target.AppendToInstanceMenu(iMenu)
        End Function
#End Region

#Region " DATA ACCESS "
        ''' <summary>
        ''' Type information comes from the target, so a proxy carries whatever data type its
        ''' current target carries.
        ''' </summary>
        Public ReadOnly Property DataType() As EH_ParamData Implements IEH_Param.DataType
            Get
                Return Target.DataType
            End Get
        End Property
        Public ReadOnly Property Type() As System.Type Implements IEH_Param.Type
            Get
                Return Target.Type()
            End Get
        End Property
        Public ReadOnly Property TypeName() As String Implements IEH_Param.TypeName
            Get
                Return Target.TypeName()
            End Get
        End Property
        ''' <summary>
        ''' Data added through the proxy lands in the target's volatile store, and VolatileData and
        ''' VolatileDataCount read that same store.
        ''' </summary>
        Public Function AddVolatileData(ByVal iData As Object) As Boolean Implements IEH_Param.AddVolatileData
            Return Target.AddVolatileData(iData)
        End Function
        Public ReadOnly Property VolatileData() As System.Collections.IList Implements IEH_Param.VolatileData
            Get
                Return Target.VolatileData
            End Get
        End Property
        Public ReadOnly Property VolatileDataCount() As Integer Implements IEH_Param.VolatileDataCount
            Get
                Return Target.VolatileDataCount
            End Get
        End Property
        ''' <summary>
        ''' The target's description is used as the proxy's own.
        ''' </summary>
        Public Overrides ReadOnly Property InstanceDescription() As System.String
            Get
                Return Target.InstanceDescription
            End Get
        End Property
        ''' <summary>
        ''' DirectCast requires the target to implement IEH_ActiveObject; otherwise the call throws
        ''' InvalidCastException.
        ''' </summary>
        Public Overrides Sub BakeGeometry(ByVal iDoc As RMA.Rhino.MRhinoDoc, Optional ByVal obj_att As RMA.Rhino.IRhinoObjectAttributes = Nothing)
            DirectCast(Target, IEH_ActiveObject).BakeGeometry(iDoc, obj_att)
        End Sub
        ''' <summary>
        ''' Preview drawing and clearing both act on the target's geometry in the given conduit.
        ''' </summary>
        Public Overrides Sub BakePreview(iConduit As Display.EH_Conduit)
            Target.BakePreview(iConduit)
        End Sub
        Public Overrides Sub ClearPreviewGeometry(iConduit As Display.EH_Conduit)
            Target.ClearPreviewGeometry(iConduit)
        End Sub
        ''' <summary>
        ''' The target registers its own remote identifiers in the lookup table.
        ''' </summary>
        Public Overrides Sub RegisterRemoteUUIDs(ByVal iList As EH_UUID_Lut)
            Target.RegisterRemoteUUIDs(iList)
        End Sub
#End Region

        ''' <summary>
        ''' The solution phase is the target's, so the proxy looks solved or expired exactly when
        ''' the target does.
        ''' </summary>
        Public Overrides ReadOnly Property Phase() As EH_SolutionPhase
            Get
                Return Target.Phase
            End Get
        End Property
        ''' <summary>
        ''' The preview toggle read and set through the proxy is the target's toggle.
        ''' </summary>
        Public Overrides Property PreviewGeometry() As Boolean
            Get
                Return Target.PreviewGeometry
            End Get
            Set(ByVal Value As Boolean)
                Target.PreviewGeometry = Value
            End Set
        End Property
        Public Overrides Sub OnPreviewExpired()
            Target.OnPreviewExpired()
        End Sub
        ''' <summary>
        ''' Expiry is passed on with the same auto-recompute flag.
        ''' </summary>
        Public Overrides Sub OnSolutionExpired(bAutoRecompute As Boolean)
            Target.OnSolutionExpired(bAutoRecompute)
        End Sub
        Public Overrides Sub ClearRuntimeMessages()
            Target.ClearRuntimeMessages()
        End Sub
        ''' <summary>
        ''' Runtime messages are stored on the target, and the level and lists read back below are
        ''' the target's.
        ''' </summary>
        Public Overrides Sub AddRuntimeMessage(ByVal Type As EH_RuntimeMessageLevel, ByVal Message As String)
            Target.AddRuntimeMessage(Type, Message)
        End Sub
        Public Overrides ReadOnly Property RuntimeMessageLevel() As EH_RuntimeMessageLevel
            Get
                Return Target.RuntimeMessageLevel
            End Get
        End Property
        Public Overrides ReadOnly Property RuntimeErrors() As System.Collections.Generic.List(Of String)
            Get
                Return Target.RuntimeErrors
            End Get
        End Property
        Public Overrides ReadOnly Property RuntimeWarnings() As System.Collections.Generic.List(Of String)
            Get
                Return Target.RuntimeWarnings
            End Get
        End Property
        ''' <summary>
        ''' Solving the proxy runs the target's solution for the given phase.
        ''' </summary>
        Public Overrides Sub PerformSolution(iPhase As EH_SolutionPhase)
            Target.PerformSolution(iPhase)
        End Sub
        ''' <summary>
        ''' These members are Protected Friend, so they are reached by casting to EH_ActiveObject;
        ''' the target must derive from it or CType throws.
        ''' </summary>
        Protected Friend Overrides Sub Solution_Blank()
            CType(Target, EH_ActiveObject).Solution_Blank()
        End Sub
        Protected Friend Overrides Sub Solution_Collect()
            CType(Target, EH_ActiveObject).Solution_Collect()
        End Sub
        Protected Friend Overrides Sub Solution_Compute()
            CType(Target, EH_ActiveObject).Solution_Compute()
        End Sub

#End Region

#Region " canvas interaction "
        ''' <summary>
        ''' Each canvas handler casts the target to IEH_ResponsiveCanvasObject and returns its
        ''' response unchanged, so keys and mouse input are handled by the target's logic.
        ''' </summary>
        Public Overrides Function RespondToKeyDown(ByVal sender As EH_Canvas, ByVal e As System.Windows.Forms.KeyEventArgs) As EH_ObjectResponse
            Return CType(Target, IEH_ResponsiveCanvasObject).RespondToKeyDown(sender, e)
        End Function
        Public Overrides Function RespondToKeyUp(ByVal sender As EH_Canvas, ByVal e As System.Windows.Forms.KeyEventArgs) As EH_ObjectResponse
            Return CType(Target, IEH_ResponsiveCanvasObject).RespondToKeyUp(sender, e)
        End Function

        Public Overrides Function RespondToMouseDoubleClick(ByVal sender As Canvas.EH_Canvas, ByVal e As GUI.EH_CanvasMouseEvent) As Canvas.EH_ObjectResponse
            Return CType(Target, IEH_ResponsiveCanvasObject).RespondToMouseDoubleClick(sender, e)
        End Function
        Public Overrides Function RespondToMouseDown(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
            Return CType(Target, IEH_ResponsiveCanvasObject).RespondToMouseDown(sender, e)
        End Function
        Public Overrides Function RespondToMouseMove(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
            Return CType(Target, IEH_ResponsiveCanvasObject).RespondToMouseMove(sender, e)
        End Function
        Public Overrides Function RespondToMouseUp(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
            Return CType(Target, IEH_ResponsiveCanvasObject).RespondToMouseUp(sender, e)
        End Function
#End Region

#Region " i/o "
        ''' <summary>
        ''' The target appends its derived menu items; the cast requires the target to derive from
        ''' EH_ActiveObject.
        ''' </summary>
        Public Overrides Sub Menu_AppendDerivedItems(ByVal iMenu As ToolStripDropDown)
            DirectCast(Target, EH_ActiveObject).Menu_AppendDerivedItems(iMenu)
        End Sub
        ''' <summary>
        ''' All four archive methods report failure and read or write nothing, in both the WRM and
        ''' GH_IO formats.
        ''' </summary>
        Public Overrides Function Read_WRM(ByVal iReader As IEH_ArchiveReader) As Boolean
            Return (False)
        End Function
        Public Overrides Function Write_WRM(iWriter As IEH_ArchiveWriter) As Boolean
            Return (False)
        End Function
        Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
            Return (False)
        End Function
        Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
            Return (False)
        End Function
#End Region

#Region " OBSOLETE "
        ''' <summary>
        ''' Severing connections acts on the target's wiring.
        ''' </summary>
        Public Sub SeverAllConnections() Implements IEH_Param.SeverAllConnections
            Me.m_Target.SeverAllConnections()
        End Sub

        ''' <summary>
        ''' Each OnParamEvent overload passes its arguments straight to the same overload on the
        ''' target, through the field rather than the Target property.
        ''' </summary>
        Public Sub OnParamEvent() Implements IEH_Param.OnParamEvent
            m_Target.OnParamEvent()
        End Sub
        Public Sub OnParamEvent(ByVal e As EH_ParamEventArgs) Implements IEH_Param.OnParamEvent
            m_Target.OnParamEvent(e)
        End Sub
        Public Sub OnParamEvent(ByVal sCode As String) Implements IEH_Param.OnParamEvent
            m_Target.OnParamEvent(sCode)
        End Sub
        Public Sub OnParamEvent(ByVal sCode As String, ByVal sTag As Object) Implements IEH_Param.OnParamEvent
            m_Target.OnParamEvent(sCode, sTag)
        End Sub
        Public Event ParamEvent(ByVal obj As IEH_Param, ByVal e As EH_ParamEventArgs) Implements IEH_Param.ParamEvent
#End Region

    End Class
End Namespace
