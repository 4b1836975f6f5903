' Generic base for a typed parameter that holds a list of T values and is wired to other
' parameters. Each parameter keeps a list of its sources, and each of those sources keeps this
' parameter in its recipients; the connector methods update both sides together. During a
' solution, Solution_Collect fills the volatile data in one of three ways: outputs force their
' owning component to run, connected inputs and floating parameters pull and cast data from every
' source, and unconnected ones use the subclass's custom data. Archives store only source guids,
' so reading produces proxy parameters that RelinkProxySources later swaps for the real parameters
' found in the definition.
Imports Grasshopper.Plugin
Imports Grasshopper.Archive
Imports Grasshopper.Kernel.Attributes
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types

Imports GH_IO.Serialization

Imports System.Windows.Forms

Namespace Kernel
Partial Public MustInherit Class EH_Param(Of T As Types.IEH_Goo)
    Inherits EH_ActiveObject
    Implements IEH_Param

#Region "members"
    ''' <summary>
    ''' Raised only through the OnParamEvent overloads below, which differ only in how they build
    ''' the event arguments.
    ''' </summary>
    Public Event ParamEvent(ByVal sender As IEH_Param, ByVal e As EH_ParamEventArgs) Implements IEH_Param.ParamEvent
    Public Sub OnParamEvent() Implements IEH_Param.OnParamEvent
        RaiseEvent ParamEvent(Me, New EH_ParamEventArgs())
    End Sub
    Public Sub OnParamEvent(ByVal e As EH_ParamEventArgs) Implements IEH_Param.OnParamEvent
        RaiseEvent ParamEvent(Me, e)
    End Sub
    Public Sub OnParamEvent(ByVal sCode As String) Implements IEH_Param.OnParamEvent
        RaiseEvent ParamEvent(Me, New EH_ParamEventArgs(sCode))
    End Sub
    Public Sub OnParamEvent(ByVal sCode As String, ByVal sTag As Object) Implements IEH_Param.OnParamEvent
        RaiseEvent ParamEvent(Me, New EH_ParamEventArgs(sCode, sTag))
    End Sub

    ''' <summary>
    ''' Sources and recipients mirror each other: if B is in A's sources, A should be in B's
    ''' recipients. AddSource, RemoveSource and RemoveAllSources keep both lists in step, so edit
    ''' them through those methods rather than through the Sources and Recipients lists directly.
    ''' </summary>
    Protected m_Sources As New List(Of IEH_Param)
    Protected m_Recipients As New List(Of IEH_Param)

    Protected m_IsList As Boolean = False
    Protected m_IsOptional As Boolean = False
    Protected m_Exposure As EH_ParamExposure = EH_ParamExposure.None

    ''' <summary>
    ''' The collected data for the current solution. It is cleared by Solution_Blank and refilled by
    ''' Solution_Collect; items added directly through the T overload of AddVolatileData may be
    ''' null.
    ''' </summary>
    Protected m_VolatileData As New List(Of T)

    ''' <summary>
    ''' Used for an exact runtime type comparison in AddVolatileData, so an object of a subclass of
    ''' T does not match here and goes through Cast_Object instead.
    ''' </summary>
    Protected static_type As Type = GetType(T)
#End Region

#Region "initialization"
    Protected Sub New(ByVal nTag As IEH_InstanceDescription, Optional ByVal IsListParameter As Boolean = False)
        MyBase.New(nTag)
        ' The list flag is only stored here; within this class it is read by IsListParameter and
        ' written to both archive formats.
        m_IsList = IsListParameter
    End Sub
    Public Overrides Function CreateStandAloneAttributes() As Boolean
        ' Attributes created here make Kind report Floating.
        Attributes = New EH_FloatingParamAttributes(Me)
        Return True
    End Function
#End Region

#Region "connector management"
    Public ReadOnly Property SourceCount() As Integer Implements IEH_Param.SourceCount
        Get
            Return Me.m_Sources.Count
        End Get
    End Property
    Public ReadOnly Property Sources() As List(Of IEH_Param) Implements IEH_Param.Sources
        Get
            Return Me.m_Sources
        End Get
    End Property
    Public ReadOnly Property Recipients() As List(Of IEH_Param) Implements IEH_Param.Recipients
        Get
            Return Me.m_Recipients
        End Get
    End Property

    Public Overridable Sub AddSource(ByVal nSource As IEH_Param) Implements IEH_Param.AddSource
        ' Integer.MaxValue is clamped to SourceCount in the overload below, so this overload
        ' always appends.
        AddSource(nSource, Integer.MaxValue)
    End Sub
    Public Overridable Sub AddSource(ByVal nSource As IEH_Param, ByVal AtIndex As Integer) Implements IEH_Param.AddSource
        'Guard against null, selfsource and the case where the item is already present in the list.
        If nSource Is Nothing Then Return
        If Me Is nSource Then Return
        If Sources.Contains(nSource) Then Return

        ' The index is clamped into the range 0 to SourceCount. With 3 sources, AtIndex -5 becomes
        ' 0 and the source is inserted at the front, while Integer.MaxValue becomes 3 and the
        ' source is appended.
        AtIndex = Math.Max(AtIndex, 0)
        AtIndex = Math.Min(AtIndex, SourceCount)
        If AtIndex = SourceCount Then
            Sources.Add(nSource)
        Else
            Sources.Insert(AtIndex, nSource)
        End If

        ' This keeps the recipient link in step with the new source entry without creating a
        ' duplicate.
        If Not (nSource.Recipients.Contains(Me)) Then nSource.Recipients.Add(Me)
        OnSolutionExpired(False)
    End Sub

    Public Sub RemoveSource(ByVal nSource As IEH_Param) Implements IEH_Param.RemoveSource
        If nSource Is Nothing Then Return
        If Me Is nSource Then Return

        ' The source and recipient links are both removed, and the solution is still expired even
        ' if nSource was not a source of this parameter.
        Sources.Remove(nSource)
        nSource.Recipients.Remove(Me)

        OnSolutionExpired(False)
    End Sub
    Public Sub RemoveAllSources() Implements IEH_Param.RemoveAllSources
        ' Only the other parameters' recipient lists change inside this loop, so enumerating
        ' Sources is valid; the list itself is cleared afterwards.
        For Each Source As IEH_Param In Sources
            Source.Recipients.Remove(Me)
        Next Source
        m_Sources.Clear()

        OnSolutionExpired(False)
    End Sub

    Public Overridable Sub SeverAllConnections() Implements IEH_Param.SeverAllConnections
        RemoveAllSources()

        ' The loop works on a copy because each Recipient.RemoveSource(Me) call removes that
        ' recipient from m_Recipients, and changing the list during its own enumeration would
        ' throw.
        Dim Recipients As New List(Of IEH_Param)
        Recipients.AddRange(m_Recipients)
        For Each Recipient As IEH_Param In Recipients
            Recipient.RemoveSource(Me)
        Next Recipient
    End Sub

    ''' <summary>
    ''' Returns true when any source belongs to the same top-level object as PotentialSource, so a
    ''' connection from any parameter of a component counts as depending on that component.
    ''' </summary>
    Public Overrides Function DependsOn(ByVal PotentialSource As IEH_ActiveObject) As Boolean Implements IEH_InputDependant.DependsOn

        If SourceCount = 0 Then Return False
        Dim ToplevelSource As IEH_Attributes = PotentialSource.Attributes.GetTopLevel
        For Each SourceParam As IEH_Param In m_Sources
            If SourceParam.Attributes.GetTopLevel Is ToplevelSource Then
                Return True
            End If
        Next SourceParam

        Return False
    End Function

    Public ReadOnly Property HasProxySources() As Boolean Implements IEH_Param.HasProxySources
        Get
            For Each sourceparam As IEH_Param In m_Sources
                If TypeOf (sourceparam) Is EH_ProxyParameter Then
                    Return True
                End If
            Next sourceparam

            Return False
        End Get
    End Property
    Public ReadOnly Property ProxySourceCount() As Integer Implements IEH_Param.ProxySourceCount
        Get
            Dim proxysources As Integer = 0
            For Each sourceparam As IEH_Param In m_Sources
                If TypeOf (sourceparam) Is EH_ProxyParameter Then
                    proxysources += 1
                End If
            Next sourceparam

            Return proxysources
        End Get
    End Property
    ''' <summary>
    ''' Replaces each proxy source with the parameter in iDef whose guid matches, and registers this
    ''' parameter as that parameter's recipient. Proxies with no match stay in place, and the result
    ''' is then False. The solution is expired only if at least one proxy was replaced.
    ''' </summary>
    Public Function RelinkProxySources(ByVal iDef As EH_Definition) As Boolean Implements IEH_Param.RelinkProxySources
        Dim relinksucces As Boolean = True
        Dim relinkspresent As Boolean = False
        For srcnum As Integer = 0 To SourceCount - 1
            Dim sourceparam As IEH_Param = Sources(srcnum)
            If (TypeOf (sourceparam) Is EH_ProxyParameter) Then
                Dim proxysource As IEH_ProxyParameter = sourceparam
                Dim relinktarget As IEH_Param = iDef.FindParameter(proxysource.ProxyGuid)
                If (relinktarget Is Nothing) Then
                    relinksucces = False
                Else
                    Sources(srcnum) = relinktarget
                    ' The recipient is added without a Contains check, unlike in AddSource.
                    relinktarget.Recipients.Add(Me)
                    relinkspresent = True
                End If

            End If
        Next srcnum

        If relinkspresent Then
            OnSolutionExpired(False)
        End If
        Return relinksucces
    End Function
    ''' <summary>
    ''' This is the inverse of RelinkProxySources: each live source is detached from its recipient
    ''' list and replaced by a proxy that keeps only its InstanceGuid, so the link can be restored
    ''' later by guid.
    ''' </summary>
    Public Sub CreateProxySources() Implements IEH_Param.CreateProxySources
        For srcnum As Integer = 0 To SourceCount - 1
            Dim sourceparam As IEH_Param = Sources(srcnum)
            If Not (TypeOf (sourceparam) Is EH_ProxyParameter) Then
                sourceparam.Recipients.Remove(Me)
                Sources(srcnum) = New EH_ProxyParameter(sourceparam.InstanceGuid)
            End If
        Next srcnum

        OnSolutionExpired(False)
    End Sub
    ''' <summary>
    ''' Drops every proxy source and keeps the real ones. The field gets a new list, so any
    ''' reference taken earlier from Sources still points to the old list. Recipient lists are not
    ''' touched here.
    ''' </summary>
    Public Sub ClearProxySources() Implements IEH_Param.ClearProxySources
        Dim nSourceList As New List(Of IEH_Param)
        For Each sourceparam As IEH_Param In m_Sources
            If Not (TypeOf (sourceparam) Is EH_ProxyParameter) Then
                nSourceList.Add(sourceparam)
            End If
        Next sourceparam

        m_Sources = nSourceList
    End Sub
#End Region

#Region "specific properties"
    Public Overridable ReadOnly Property Type() As System.Type Implements IEH_Param.Type
        Get
            Return GetType(T)
        End Get
    End Property
    ''' <summary>
    ''' The result is computed from the attributes and cached in a Static local, which Visual Basic
    ''' keeps per instance for an instance member. Unknown is never cached, so an unresolved kind is
    ''' recomputed on the next call, and bForceRecompute discards the cached value.
    ''' </summary>
    Public Overridable ReadOnly Property Kind(Optional ByVal bForceRecompute As Boolean = False) As EH_ParamKind Implements IEH_Param.Kind
        Get
            Static m_Kind As EH_ParamKind = EH_ParamKind.Unknown

            If bForceRecompute Then m_Kind = EH_ParamKind.Unknown
            If Not (m_Kind = EH_ParamKind.Unknown) Then Return m_Kind

            If Attributes Is Nothing Then Return EH_ParamKind.Unknown
            If (TypeOf (Attributes) Is EH_FloatingParamAttributes) Then
                m_Kind = EH_ParamKind.Floating
                Return m_Kind
            ElseIf TypeOf (Attributes) Is EH_LinkedParamAttributes Then
                If Attributes.IsTopLevel Then
                    ASSERT(False, "Attributes are both linked and top-level at the same time.")
                    Return EH_ParamKind.Unknown
                Else
                    Dim topdef As IEH_Attributes = Attributes.GetTopLevel
                    ' For linked attributes the kind comes from the component at the top level,
                    ' which is asked whether this parameter is one of its inputs or one of its
                    ' outputs.
                    If TypeOf (topdef.Owner) Is IEH_Component Then
                        Dim topobj As IEH_Component = CType(topdef.Owner, IEH_Component)
                        If topobj.IsInputParam(Me) Then
                            m_Kind = EH_ParamKind.Input
                            Return m_Kind
                        ElseIf topobj.IsOutputParam(Me) Then
                            m_Kind = EH_ParamKind.Output
                            Return m_Kind
                        Else
                            'Do nothing at the moment, the kind will be resolved on a later call.
                        End If
                    Else
                        ASSERT(False, "Parameter has linked attributes but it lacks an owner object.")
                        Return EH_ParamKind.Unknown
                    End If
                End If
            End If

            ASSERT(False, "Parameter kind could not be resolved")
            Return EH_ParamKind.Unknown
        End Get
    End Property
    Public Overridable Property IsListParameter() As Boolean Implements IEH_Param.IsListParameter
        Get
            Return Me.m_IsList
        End Get
        Set(ByVal value As Boolean)
            m_IsList = value
        End Set
    End Property
    Public Property OptionalParameter() As Boolean Implements IEH_Param.OptionalParameter
        Get
            Return m_IsOptional
        End Get
        Set(ByVal value As Boolean)
            m_IsOptional = value
        End Set
    End Property

    Public Overridable Property Exposure() As EH_ParamExposure Implements IEH_Param.Exposure
        Get
            Return m_Exposure
        End Get
        Set(ByVal value As EH_ParamExposure)
            m_Exposure = value
        End Set
    End Property
    ''' <summary>
    ''' Exposure acts as two independent flags. Setting ExposeInput True turns None into
    ''' Hotwire_Input and Hotwire_Output into Hotwire_Both; setting it False reverses those steps.
    ''' Values that already match are left unchanged.
    ''' </summary>
    Public Overridable Property ExposeInput() As Boolean Implements IEH_ExposableParam.ExposeInput
        Get
            If Exposure = EH_ParamExposure.Hotwire_Input Then Return True
            If Exposure = EH_ParamExposure.Hotwire_Both Then Return True
            Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Select Case Exposure
                    Case EH_ParamExposure.None : Exposure = EH_ParamExposure.Hotwire_Input
                    Case EH_ParamExposure.Hotwire_Output : Exposure = EH_ParamExposure.Hotwire_Both
                End Select
            Else
                Select Case Exposure
                    Case EH_ParamExposure.Hotwire_Input : Exposure = EH_ParamExposure.None
                    Case EH_ParamExposure.Hotwire_Both : Exposure = EH_ParamExposure.Hotwire_Output
                End Select
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mirrors ExposeInput for the output flag. For example, setting it False on Hotwire_Both
    ''' leaves Hotwire_Input.
    ''' </summary>
    Public Overridable Property ExposeOutput() As Boolean Implements IEH_ExposableParam.ExposeOutput
        Get
            If Exposure = EH_ParamExposure.Hotwire_Output Then Return True
            If Exposure = EH_ParamExposure.Hotwire_Both Then Return True
            Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Select Case Exposure
                    Case EH_ParamExposure.None : Exposure = EH_ParamExposure.Hotwire_Output
                    Case EH_ParamExposure.Hotwire_Input : Exposure = EH_ParamExposure.Hotwire_Both
                End Select
            Else
                Select Case Exposure
                    Case EH_ParamExposure.Hotwire_Output : Exposure = EH_ParamExposure.None
                    Case EH_ParamExposure.Hotwire_Both : Exposure = EH_ParamExposure.Hotwire_Input
                End Select
            End If
        End Set
    End Property
#End Region

#Region "instance management"
    Public Overrides ReadOnly Property InstanceDescription() As String
        Get
            ' The wording depends on whether the data is local (no sources) or inherited. For
            ' example, 2 sources with 5 collected values give "5 values inherited from 2 sources…"
            ' followed by the value list.
            Select Case SourceCount
                Case 0 'Stand-alone
                    Select Case VolatileDataCount()
                        Case 0 : Return String.Format("Empty {0} list", TypeName)
                        Case 1 : Return String.Format("{0} locally defined value…", VolatileDataCount) & ControlChars.NewLine & VolatileDataDescription()
                        Case Else : Return String.Format("{0} locally defined values…", VolatileDataCount) & ControlChars.NewLine & VolatileDataDescription()
                    End Select
                Case 1
                    Return String.Format("{0} values inherited from 1 source…", VolatileDataCount) & ControlChars.NewLine & VolatileDataDescription()
                Case Else
                    Return String.Format("{0} values inherited from {1} sources…", VolatileDataCount, SourceCount) & ControlChars.NewLine & VolatileDataDescription()
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Lists every value when there are at most 12. With 13 or more, nMax is cut to 9, so the first
    ''' ten values are shown, then a marker line, then the last value. For example, 13 values give
    ''' items 0 to 9, the marker, and item 12.
    ''' </summary>
    Protected Overridable Function VolatileDataDescription() As String
        If VolatileDataCount = 0 Then Return ""

        Dim sItems As New List(Of String)
        Dim nMax As Integer = Me.VolatileDataCount - 1
        If nMax > 11 Then nMax = 9
        For i As Integer = 0 To nMax
            sItems.Add(Format(m_VolatileData(i)))
        Next i
        If Me.VolatileDataCount > 12 Then
            sItems.Add("    " & ChrW(8595))
            sItems.Add(Format(m_VolatileData(VolatileDataCount - 1)))
        End If
        Return String.Join(ControlChars.NewLine, sItems.ToArray)
    End Function
#End Region

#Region "data management - inherited methods"
    ''' <summary>
    ''' Only outputs and floating parameters provide data; inputs and unresolved kinds do not.
    ''' </summary>
    Public NotOverridable Overrides ReadOnly Property IsDataProvider() As Boolean
        Get
            Select Case Kind()
                Case EH_ParamKind.Output, EH_ParamKind.Floating : Return True
                Case Else : Return False
            End Select
        End Get
    End Property
    Public Overridable ReadOnly Property DataType() As EH_ParamData Implements IEH_Param.DataType
        Get
            If SourceCount = 0 Then Return EH_ParamData.Void
            Return EH_ParamData.Remote
        End Get
    End Property
#End Region

#Region "data management - base methods"
    ''' <summary>
    ''' A null object is rejected. An object of exactly type T is added directly; otherwise
    ''' Cast_Object is tried, and a non-null result goes to the T overload. Visual Basic picks that
    ''' overload because cast is typed T. The result is False when the cast yields nothing.
    ''' </summary>
    Public Function AddVolatileData(ByVal iData As Object) As Boolean Implements IEH_Param.AddVolatileData
        If iData Is Nothing Then Return False
        If iData.GetType().Equals(static_type) Then
            m_VolatileData.Add(CType(iData, T))
            Return True
        End If

        Dim cast As T = Cast_Object(iData)
        If cast IsNot Nothing Then
            Return AddVolatileData(cast)
        End If

        Return False
    End Function
    ''' <summary>
    ''' Unlike the Object overload, this overload accepts Nothing, so the volatile list can contain
    ''' null items; Format and TypeName skip or label them.
    ''' </summary>
    Public Function AddVolatileData(ByVal iData As T) As Boolean
        m_VolatileData.Add(iData)
        Return True
    End Function
    Public ReadOnly Property VolatileDataCount() As Integer Implements IEH_Param.VolatileDataCount
        Get
            Return m_VolatileData.Count
        End Get
    End Property
    Public ReadOnly Property VolatileData() As IList Implements IEH_Param.VolatileData
        Get
            Return Me.m_VolatileData
        End Get
    End Property

    ''' <summary>
    ''' Requires T to be a concrete type with a default constructor. On failure it asserts and
    ''' returns Nothing.
    ''' </summary>
    Protected Overridable Function InstantiateT() As T
        Try
            Dim Instance As Object = Activator.CreateInstance(GetType(T))
            ASSERT(Not (Instance Is Nothing), "InstantiateT could not instantiate an instance of the template <T>.")
            Return CType(Instance, T)
        Catch ex As Exception
            ASSERT(False, "InstantiateT() cannot be called if T is an abstract type or if T has no default constructor. " & ControlChars.NewLine & ex.Message)
            Return Nothing
        End Try
    End Function
#End Region

#Region "solution management"
    Protected Friend Overrides Sub Solution_Blank()
        MyBase.Solution_Blank()
        Me.m_VolatileData.Clear()
    End Sub
    ''' <summary>
    ''' The phase doubles as a cycle guard. A parameter reached again while it is still in Collect
    ''' or Compute is part of a loop, so it reports an error and returns instead of recursing. A
    ''' parameter that is already Completed or Failed is not collected again.
    ''' </summary>
    Protected Friend NotOverridable Overrides Sub Solution_Collect()
        Select Case Me.Phase
            Case EH_SolutionPhase.Blank 'Continue the collect operation
            Case EH_SolutionPhase.Collect, EH_SolutionPhase.Compute
                MyBase.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("Cyclical data stream detected, parameter {0} is recursive.", NickName))
                Return
            Case EH_SolutionPhase.Completed, EH_SolutionPhase.Failed
                Return 'Already collected/computed - due to a cyclical data stream, collection cannot be done
        End Select

        ' Data that is already present, for example data pushed in by the owning component, counts
        ' as a finished collection.
        If (VolatileDataCount > 0) Then
            Me.m_Phase = EH_SolutionPhase.Completed
            Return
        End If

        ' The phase is set to Collect before any upstream work, so that a cycle leading back to
        ' this parameter is caught by the check above.
        Me.m_Phase = EH_SolutionPhase.Collect

        Dim paramKind As EH_ParamKind = Kind()
        Select Case paramKind
            Case EH_ParamKind.Output 'Coerce owning component to run now.
                ' An output gets its data from its component, so the owner is made to collect and
                ' compute now. The data check below then decides whether that succeeded.
                Dim owner As IEH_DefinitionObject = m_Attributes.GetTopLevel.Owner
                If TypeOf (owner) Is IEH_ActiveObject Then
                    Dim obj As IEH_ActiveObject = CType(owner, IEH_ActiveObject)
                    obj.PerformSolution(EH_SolutionPhase.Collect)
                    obj.PerformSolution(EH_SolutionPhase.Compute)
                Else
                    ASSERT(False, "Unhandled EH_ActiveObject found at attribute toplevel.")
                End If

            Case EH_ParamKind.Floating, EH_ParamKind.Input
                If SourceCount > 0 Then
                    'This one has sources but we do not allow an override to
                    'this procedure, so classes can cherry-pick which method
                    'of loading things up they wish to combine with sources. 
                    CollectVolatileData_FromSources()
                Else
                    'This piece collects user data from the user interface
                    'and the embedded stream. 
                    CollectVolatileData_Custom()
                End If
                OnVolatileDataCollected()
        End Select

        ' An empty result fails the parameter unless it is optional. Outputs fail silently, while
        ' inputs, floating parameters and unresolved kinds also add a warning.
        If (Me.m_VolatileData.Count = 0 AndAlso Not (m_IsOptional)) Then
            Select Case paramKind
                Case EH_ParamKind.Input : AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, String.Format("Input parameter {0} failed to collect data", NickName))
                Case EH_ParamKind.Output 'No need to issue worried comments.
                Case EH_ParamKind.Floating : AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, String.Format("Floating parameter {0} failed to collect data", NickName))
                Case EH_ParamKind.Unknown
                    ASSERT(False, String.Format("Unknown parameter kind encountered: {0}", paramKind))
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, String.Format("Parameter {0} of unknown type failed to collect data", NickName))
            End Select
            Me.m_Phase = EH_SolutionPhase.Failed
        Else
            Me.m_Phase = EH_SolutionPhase.Completed
        End If
    End Sub

    ''' <summary>
    ''' All work for a parameter happens in Solution_Collect, so this phase is empty and sealed
    ''' against overrides.
    ''' </summary>
    Protected Friend NotOverridable Overrides Sub Solution_Compute()
        'Do not override Solution_Compute, override CollectVolatileData______() instead.
    End Sub

    ''' <summary>
    ''' Each source is asked to collect first, which recurses upstream; sources that do not end
    ''' Completed contribute nothing. The list is pre-sized to 500 and trimmed at the end.
    ''' </summary>
    Protected Sub CollectVolatileData_FromSources()
        VolatileData.Clear()
        If SourceCount = 0 Then Return

        Me.m_VolatileData.Capacity = 500
        For Each source As IEH_Param In m_Sources
            source.PerformSolution(EH_SolutionPhase.Collect)
            If source.Phase = EH_SolutionPhase.Completed Then
                ' When the source has the same runtime class, its volatile list is a List(Of T),
                ' so the whole list is copied without converting each item.
                If source.GetType().Equals(Me.GetType) Then 'only perform the data cast if necessary. 
                    Me.m_VolatileData.AddRange(CType(source.VolatileData, List(Of T)))
                Else
                    ' For a different parameter class, each non-null item is converted with
                    ' Cast_Object. An item that fails conversion is skipped with an error message,
                    ' and the remaining items are still collected.
                    For Each sgoo As Types.IEH_Goo In source.VolatileData 'Perform a brute-force attempt to translate the data
                        If (sgoo Is Nothing) Then Continue For
                        Dim target As T = Cast_Object(sgoo)
                        If target IsNot Nothing Then
                            Me.m_VolatileData.Add(target)
                        Else
                            AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("Data conversion failed from {0} to {1}", sgoo.TypeName, TypeName))
                        End If
                    Next sgoo
                End If
            End If
        Next source

        Me.m_VolatileData.TrimExcess()
    End Sub 'CollectVolatileData_FromSources

    ''' <summary>
    ''' Called when the parameter has no sources. Subclasses supply local data here; the base adds
    ''' none, which makes a non-optional unconnected parameter fail.
    ''' </summary>
    Protected Overridable Sub CollectVolatileData_Custom()
        'does nothing... 
    End Sub

    Protected Overridable Sub OnVolatileDataCollected()
        'Do nothing
    End Sub

    ''' <summary>
    ''' Used by VolatileDataDescription; null items are shown as "Null" instead of throwing.
    ''' </summary>
    Protected Function Format(ByVal Data As T) As String
        If Data Is Nothing Then Return "Null"
        Return Data.ToString()
    End Function
#End Region

#Region "context menu management"
    ''' <summary>
    ''' Prefers the type name of the first non-null collected item, which may be more specific than
    ''' T. With no such item, it builds a fresh T through InstantiateT to ask for its name.
    ''' </summary>
    Public Overridable ReadOnly Property TypeName() As String Implements IEH_Param.TypeName
        Get
            For Each cur_goo As T In m_VolatileData
                If cur_goo Is Nothing Then Continue For
                Return cur_goo.TypeName
            Next cur_goo
            Return InstantiateT().TypeName
        End Get
    End Property

    Public Overrides Sub Menu_AppendDerivedItems(ByVal iMenu As ToolStripDropDown)
        'Output params do not display the disconnect items.
        If (Me.Kind() = EH_ParamKind.Output) Then Return

        Me.Menu_AppendDisconnectAll(iMenu)
        Me.Menu_AppendDisconnectIndividual(iMenu)

        EH_DefinitionObject.Menu_AppendSeparator(iMenu)
    End Sub

    Protected Sub Menu_AppendDisconnectAll(ByVal iMenu As ToolStripDropDown)
        ' The item is enabled only when there is at least one source to disconnect.
        EH_DefinitionObject.Menu_AppendGenericMenuItem( _
         iMenu, _
         "Disconnect All", _
         AddressOf Menu_DisconnectAllItemClicked, _
         Nothing, _
         Nothing, _
         SourceCount > 0, _
         False _
         )
    End Sub
    Private Sub Menu_DisconnectAllItemClicked(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.RemoveAllSources()
        Definition.NewSolution(False, EH_SolutionCause.CanvasEvent)
        OnObjectChanged_Direct(EH_ObjectEventType.user_solution)
    End Sub

    Protected Sub Menu_AppendDisconnectIndividual(ByVal iMenu As ToolStripDropDown)
        ' With no sources a disabled "Disconnect" item is still shown. Otherwise each source
        ' becomes a sub-item carrying the source itself in its Tag, which
        ' Menu_DisconnectItemClicked uses to find it again.
        If SourceCount = 0 Then
            EH_DefinitionObject.Menu_AppendGenericMenuItem( _
             iMenu, _
             "Disconnect", _
             Nothing, _
             Nothing, _
             Nothing, _
             False, _
             False _
             )
        Else
            'Create a dropdown menu of all potential sources.
            Dim item As ToolStripMenuItem = EH_DefinitionObject.Menu_AppendGenericMenuItem( _
             iMenu, _
             "Disconnect", _
             Nothing, _
             Nothing, _
             Nothing, _
             True, _
             False _
             )
            For Each source As IEH_Param In m_Sources

                EH_DefinitionObject.Menu_AppendGenericMenuItem( _
                 item.DropDown, _
                 source.Attributes.PathName, _
                 AddressOf Menu_DisconnectItemClicked, _
                 source.Icon_24x24, _
                 source, _
                 True, _
                 False _
                 )

            Next source
        End If
    End Sub
    Private Sub Menu_DisconnectItemClicked(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tsi As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        ' The loop returns right after RemoveSource, because the removal changes m_Sources and
        ' continuing the enumeration would throw.
        For Each source As IEH_Param In m_Sources
            If source Is tsi.Tag Then
                Me.RemoveSource(source)
                ' Disconnecting from the menu starts a new solution and reports a user change;
                ' RemoveSource itself does neither.
                Definition.NewSolution(False, EH_SolutionCause.CanvasEvent)
                OnObjectChanged_Direct(EH_ObjectEventType.user_solution)
                Return
            End If
        Next source
    End Sub
#End Region

#Region "(de)serialisation"

#Region "WRM"
    Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean
        Dim GoodRead As Boolean = MyBase.Write_WRM(iWriter)

        ' Field order is the format: list flag, source count, one guid per source, then an
        ' exposure code from 0 to 3. Read_WRM reads the fields in the same order.
        iWriter.WriteBoolean(IsListParameter)
        iWriter.WriteInt32(SourceCount)
        ' Only identities are stored; reading turns them into proxies that RelinkProxySources
        ' resolves later.
        For Each source As IEH_Param In Sources 'Store only the guids of sources. 
            iWriter.WriteGuid(source.InstanceGuid)
        Next source

        Select Case Exposure
            Case EH_ParamExposure.None : iWriter.WriteInt32(0)
            Case EH_ParamExposure.Hotwire_Input : iWriter.WriteInt32(1)
            Case EH_ParamExposure.Hotwire_Output : iWriter.WriteInt32(2)
            Case EH_ParamExposure.Hotwire_Both : iWriter.WriteInt32(3)
        End Select

        Return GoodRead
    End Function
    Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
        ' State is reset before reading so that nothing from earlier links or data survives.
        ' Recipients are cleared only locally; other parameters are not told.
        Sources.Clear()
        Recipients.Clear()
        VolatileData.Clear()

        Dim GoodRead As Boolean = MyBase.Read_WRM(iReader)

        Me.IsListParameter = iReader.ReadBoolean()
        Dim SourceCount As Integer = iReader.ReadInt32()
        For i As Integer = 0 To SourceCount - 1 'Retrieve only the guids of sources and make proxies available. 
            Dim tmp_proxy As New EH_ProxyParameter(iReader.ReadGUID())
            ' AddSource also registers this parameter as the proxy's recipient and expires the
            ' solution.
            Me.AddSource(tmp_proxy)
        Next i

        Exposure = EH_ParamExposure.None
        ' The exposure integer is read only when the archive version compares as newer than 0,3,0;
        ' otherwise nothing is read and Exposure stays None.
        If iReader.Archive.Version.CompareTo(0, 3, 0) = EH_VersionComparison.IAmNewer Then
            Select Case iReader.ReadInt32()
                Case 0 : Exposure = EH_ParamExposure.None
                Case 1 : Exposure = EH_ParamExposure.Hotwire_Input
                Case 2 : Exposure = EH_ParamExposure.Hotwire_Output
                Case 3 : Exposure = EH_ParamExposure.Hotwire_Both
                ' Any code outside 0 to 3 is reported as an error and falls back to None, and
                ' reading goes on.
                Case Else
                    iReader.Archive.AddMessage("Exposure flag on EH_Param failed to deserialize", EH_ArchiveMessageLevel.Error)
                    Exposure = EH_ParamExposure.None
            End Select
        End If

        Return GoodRead
    End Function
#End Region

#Region "GH_I[OW]"
    ''' <summary>
    ''' The same fields as Write_WRM, but keyed by name. Sources use the indexed "Source" key from 0
    ''' to SourceCount-1, and an unknown exposure value is written as -1.
    ''' </summary>
    Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean
        Dim GoodRead As Boolean = MyBase.Write(writer)

        writer.SetBoolean("List", IsListParameter)
        writer.SetInt32("SourceCount", SourceCount)
        For i As Integer = 0 To SourceCount - 1
            writer.SetGuid("Source", i, Sources(i).InstanceGuid)
        Next i

        Select Case Exposure
            Case EH_ParamExposure.None : writer.SetInt32("Exposure", 0)
            Case EH_ParamExposure.Hotwire_Input : writer.SetInt32("Exposure", 1)
            Case EH_ParamExposure.Hotwire_Output : writer.SetInt32("Exposure", 2)
            Case EH_ParamExposure.Hotwire_Both : writer.SetInt32("Exposure", 3)
            Case Else : writer.SetInt32("Exposure", -1)
        End Select

        Return GoodRead
    End Function
    Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean
        Dim GoodRead As Boolean = MyBase.Read(reader)

        Me.IsListParameter = reader.GetBoolean("List")
        ' RemoveAllSources unhooks this parameter from the recipient lists of its current sources
        ' before the stored sources come back as proxies.
        Me.RemoveAllSources()
        Dim SourceCount As Integer = reader.GetInt32("SourceCount")
        For i As Integer = 0 To SourceCount - 1
            Dim sourceguid As Guid = reader.GetGuid("Source", i)
            Dim tmp_proxy As New EH_ProxyParameter(sourceguid)
            Me.AddSource(tmp_proxy)
        Next i

        Dim iExposure = reader.GetInt32("Exposure")
        Select Case iExposure
            Case 0 : Exposure = EH_ParamExposure.None
            Case 1 : Exposure = EH_ParamExposure.Hotwire_Input
            Case 2 : Exposure = EH_ParamExposure.Hotwire_Output
            Case 3 : Exposure = EH_ParamExposure.Hotwire_Both
            ' A value of -1 or any other unknown code is repaired to None with a repair message
            ' instead of failing the read.
            Case Else
                reader.AddMessage("Unknown exposure value, default of ::none has been set", GH_Message_Type.repair)
                Exposure = EH_ParamExposure.None
        End Select

        Return GoodRead
    End Function
#End Region

#End Region

End Class
End Namespace
