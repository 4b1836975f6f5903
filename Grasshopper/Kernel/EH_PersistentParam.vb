' Base for parameters that can hold values of T stored with the parameter itself, as well as
' values arriving from sources. Each solution copies duplicates of the stored values into the
' volatile data, and DataType reports Remote, Local or Void from the source and stored counts. The
' context menu offers prompts for one or many values, a collection manager, clearing, and
' extraction into a new source object; each successful edit clears the stored list, refills it,
' starts a new solution and raises a user_solution event. Two archive formats write a count
' followed by the items.
Option Strict On
Option Explicit On
Option Infer Off

Imports RMA.Rhino
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Attributes
Imports Grasshopper.GUI
Imports Grasshopper.Plugin
Imports Grasshopper.Kernel.Attributes
Imports Grasshopper.Archive
Imports System.Windows.Forms
Imports GH_IO.Serialization

Namespace Kernel
  Public MustInherit Class EH_PersistentParam(Of T As IEH_Goo)
    Inherits EH_Param(Of T)

#Region "members"
    ''' <summary>
    ''' The PersistentData property hands out this same list, so callers who edit it directly bypass
    ''' the solution expiry that AddPersistentData and ClearPersistentData trigger.
    ''' </summary>
    Protected m_PersistentData As New List(Of T)
#End Region

#Region "constructor and destructor"
    Protected Sub New(ByVal nTag As EH_InstanceDescription, Optional ByVal bIsListParam As Boolean = False)
      MyBase.New(nTag, bIsListParam)
    End Sub
#End Region

#Region "persistent data"
    Public Overloads Function AddPersistentData(ByVal iData As Object) As Boolean
      ' Cast_Object turns an arbitrary object into T; a Nothing result leaves the list untouched
      ' and returns False.
      Dim tT As T = Cast_Object(iData)
      If tT Is Nothing Then Return False
      Return AddPersistentData(tT)
    End Function

    Public Overloads Function AddPersistentData(ByVal iData As T) As Boolean
      If iData Is Nothing Then Return False
      m_PersistentData.Add(iData)
      ' Every add expires the solution; the menu handlers and readers below add to
      ' m_PersistentData directly after one ClearPersistentData, so they expire once rather than
      ' once per item.
      OnSolutionExpired(False)
      Return True
    End Function

    Public ReadOnly Property PersistentData() As List(Of T)
      Get
        Return m_PersistentData
      End Get
    End Property

    Public ReadOnly Property PersistentDataCount() As Integer
      Get
        Return m_PersistentData.Count
      End Get
    End Property

    Public Function ClearPersistentData() As Boolean
      m_PersistentData.Clear()
      OnSolutionExpired(False)
      Return True
    End Function
#End Region

#Region "volatile data"
    Protected NotOverridable Overrides Sub CollectVolatileData_Custom()
      If PersistentDataCount = 0 Then Exit Sub

      ' Capacity is raised once for the largest possible count, and TrimExcess releases the slack
      ' left by skipped Nothing entries. Example: 2 volatile items plus 3 stored items, one of
      ' them Nothing, give capacity 5 and end with 4 items.
      m_VolatileData.Capacity = m_VolatileData.Count + m_PersistentData.Count
      For Each tT As T In m_PersistentData
        If tT Is Nothing Then Continue For
        ' Each stored value enters volatile data as its Duplicate, not as the stored instance.
        m_VolatileData.Add(CType(tT.Duplicate, T))
      Next
      m_VolatileData.TrimExcess()
    End Sub
#End Region

#Region "data type"
    Public NotOverridable Overrides ReadOnly Property DataType() As EH_ParamData
      Get
        ' Sources take priority: one source plus five stored values still reports Remote. The
        ' result is Void only when there are no sources and no stored values.
        If Me.SourceCount > 0 Then Return Types.EH_ParamData.Remote
        If Me.PersistentDataCount > 0 Then Return Types.EH_ParamData.Local
        Return Types.EH_ParamData.Void
      End Get
    End Property
#End Region

#Region "prompt for manage collection"
    '''<summary>Basic manage collection.</summary>
    Protected Overridable Function Prompt_ManageCollection(ByVal values As List(Of T)) As IRhinoCommand.result
      ' The dialog works on duplicates; values is touched only after OK, so on cancel the caller's
      ' list stays as it was.
      Dim tSrc As New List(Of T)
      For Each tG As T In values
        If tG Is Nothing Then Continue For
        tSrc.Add(CType(tG.Duplicate, T))
      Next

      ' A fresh T instance is passed to the manager with the proxies. Items whose EmitProxy
      ' returns Nothing never reach the dialog, so they are dropped from values on OK.
      Dim tT As IEH_Goo = Me.InstantiateT
      Dim tProxies As New List(Of IEH_GooProxy)
      For Each tG As T In tSrc
        Dim tProx As IEH_GooProxy = tG.EmitProxy
        If tProx Is Nothing Then Continue For
        tProxies.Add(tProx)
      Next

      Dim dlg As New EH_GenericValueListManager
      dlg.LoadValues(tProxies, tT)
      EH_FormPlacementUtil.CenterFormOnCursor(dlg, True)

      Dim rc As System.Windows.Forms.DialogResult = dlg.ShowDialog(EH_InstanceServer.ActiveWindow)
      dlg.Dispose()
      If rc <> Windows.Forms.DialogResult.OK Then Return IRhinoCommand.result.cancel

      ' On OK the list is rebuilt from the proxies in their order, keeping only those still Valid
      ' and taking each proxy's owner as the value.
      values.Clear()
      For Each p As IEH_GooProxy In tProxies
        If p.Valid Then
          values.Add(CType(p.ProxyOwner, T))
        End If
      Next

      Return IRhinoCommand.result.success
    End Function
#End Region

#Region "context menu"
    Public Overrides Sub Menu_AppendDerivedItems(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
      MyBase.Menu_AppendDerivedItems(iMenu)

      ' Outputs stop here, so they get none of the value-setting, managing, clearing or extraction
      ' entries.
      If Me.Kind(False) = EH_ParamKind.Output Then Return

      ' A subclass may supply its own single-value entry; like the default entry, it is enabled
      ' only while no sources are attached.
      Dim item_1 As ToolStripMenuItem = Me.Menu_CustomSingleValueItem
      If item_1 Is Nothing Then
        Me.Menu_AppendPromptOne(iMenu)
      Else
        item_1.Enabled = Me.SourceCount = 0
        iMenu.Items.Add(item_1)
      End If

      Dim item_2 As ToolStripMenuItem = Me.Menu_CustomMultiValueItem
      If item_2 Is Nothing Then
        Menu_AppendPromptMore(iMenu)
      Else
        item_2.Enabled = Me.SourceCount = 0
        iMenu.Items.Add(item_2)
      End If
      Menu_AppendManageCollection(iMenu)

      EH_DefinitionObject.Menu_AppendSeparator(iMenu)
      Menu_AppendDestroyPersistent(iMenu)
      Menu_ExtractParameter(iMenu)
    End Sub
    Protected Overridable Function Menu_CustomSingleValueItem() As ToolStripMenuItem
      Return Nothing
    End Function
    Protected Overridable Function Menu_CustomMultiValueItem() As ToolStripMenuItem
      Return Nothing
    End Function

#Region "prompt for single value"
    ''' <summary>
    ''' PrepareForPrompt and RecoverFromPrompt bracket every prompt, and both allow for there being
    ''' no active window. Recovery also clears any temporary geometry left in the active conduit.
    ''' </summary>
    Protected Overridable Sub PrepareForPrompt()
      If EH_InstanceServer.ActiveWindow Is Nothing Then Return
      EH_InstanceServer.ActiveWindow.FadeOut()
    End Sub
    Protected Overridable Sub RecoverFromPrompt()
      If EH_InstanceServer.ActiveConduit IsNot Nothing Then
        EH_InstanceServer.ActiveConduit.ClearTemporaryGeometry()
      End If

      If EH_InstanceServer.ActiveWindow Is Nothing Then Return
      EH_InstanceServer.ActiveWindow.FadeIn()
    End Sub

#Region "prompt one"
    Protected Overridable Sub Menu_AppendPromptOne(ByVal iMenu As ToolStripDropDown)
      EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, _
                                                     String.Format("Set one {0}", Me.TypeName), _
                                                     New System.EventHandler(AddressOf Menu_PromptSingular), _
                                                     Nothing, _
                                                     Nothing, _
                                                     Me.SourceCount = 0, _
                                                     False)
    End Sub
    Private Sub Menu_PromptSingular(ByVal sender As Object, ByVal e As EventArgs)
      PrepareForPrompt()

      Dim tData As T
      ' An existing value is passed in only when there is exactly one volatile item; with none or
      ' several, tData keeps its default value.
      If m_VolatileData.Count = 1 Then
        tData = m_VolatileData.Item(0)
      End If
      Dim rc As IRhinoCommand.result = Prompt_Singular(tData)
      ' Recovery runs first on both branches. On success the single returned value replaces the
      ' whole stored list; on failure RegenAll is called and the stored data is untouched.
      If rc = IRhinoCommand.result.success Then
        Call RecoverFromPrompt()

        Call ClearPersistentData()
        m_PersistentData.Add(tData)
        Call Definition.NewSolution(False, EH_SolutionCause.CanvasEvent)
        OnObjectChanged_Direct(EH_ObjectEventType.user_solution)
      Else
        Call RecoverFromPrompt()
        EH_InstanceServer.RegenAll()
        Exit Sub
      End If
    End Sub
    Protected MustOverride Function Prompt_Singular(ByRef value As T) As IRhinoCommand.result
#End Region

#Region "prompt more"
    Protected Overridable Sub Menu_AppendPromptMore(ByVal iMenu As ToolStripDropDown)
      ' Builds a plural label from the trimmed type name, testing endings in upper case so casing
      ' does not matter: "Vector" gives "Vectors" and "Mesh" gives "Meshes". "Geometry" gives
      ' "Geometries" because the Y test runs last and overrides any earlier suffix.
      Dim lbl As String = Me.TypeName.Trim
      Dim str As String = lbl.ToUpperInvariant

      Dim psfx As String = "s"
      If str.EndsWith("S") OrElse str.EndsWith("Z") OrElse str.EndsWith("O") OrElse str.EndsWith("SH") OrElse str.EndsWith("CH") Then
        psfx = "es"
      End If
      If str.EndsWith("Y") Then
        lbl = lbl.Substring(0, lbl.Length - 1)
        psfx = "ies"
      End If
      EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, _
                                                     String.Format("Set multiple {0}{1}", lbl, psfx), _
                                                     New System.EventHandler(AddressOf Menu_PromptPlural), _
                                                     Nothing, _
                                                     Nothing, _
                                                     Me.SourceCount = 0, _
                                                     False)
    End Sub
    Private Sub Menu_PromptPlural(ByVal sender As Object, ByVal e As EventArgs)
      PrepareForPrompt()

      Dim lst As New List(Of T)
      Dim rc As IRhinoCommand.result = Prompt_Plural(lst)
      If rc = IRhinoCommand.result.success Then
        Call RecoverFromPrompt()

        Call ClearPersistentData()
        ' lst replaces the stored values in the order Prompt_Plural filled it; an empty successful
        ' result leaves the parameter with no stored values.
        m_PersistentData.AddRange(lst)
        Call Definition.NewSolution(False, EH_SolutionCause.CanvasEvent)
        OnObjectChanged_Direct(EH_ObjectEventType.user_solution)
      Else
        Call RecoverFromPrompt()
        EH_InstanceServer.RegenAll()
        Exit Sub
      End If
    End Sub
    Protected MustOverride Function Prompt_Plural(ByVal values As List(Of T)) As IRhinoCommand.result
#End Region

#End Region

#Region "manage collection"
    Protected Overridable Sub Menu_AppendManageCollection(ByVal iMenu As ToolStripDropDown)
      EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, _
                                                     String.Format("Manage {0} collection", Me.TypeName), _
                                                     New System.EventHandler(AddressOf Menu_ManageCollection), _
                                                     Nothing, _
                                                     Nothing, _
                                                     SourceCount = 0, _
                                                     False)
    End Sub
    Private Sub Menu_ManageCollection(ByVal sender As Object, ByVal e As EventArgs)
      ' Shallow copy, so Prompt_ManageCollection can clear and refill it while m_PersistentData
      ' stays intact until success; a cancelled dialog changes nothing and starts no solution.
      Dim lst As New List(Of T)
      For Each itm As T In m_PersistentData
        lst.Add(itm)
      Next

      Dim rc As IRhinoCommand.result = Prompt_ManageCollection(lst)
      If rc = IRhinoCommand.result.success Then
        Call ClearPersistentData()
        m_PersistentData.AddRange(lst)
        Call Definition.NewSolution(False, EH_SolutionCause.CanvasEvent)
        OnObjectChanged_Direct(EH_ObjectEventType.user_solution)
      End If
    End Sub
#End Region

#Region "extract parameter"
    Protected Overridable Sub Menu_ExtractParameter(ByVal iMenu As ToolStripDropDown)
      EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Extract parameter", _
                                                     New System.EventHandler(AddressOf Menu_ExtractParameterClicked), _
                                                     Nothing, Nothing, Me.SourceCount = 0, False)
    End Sub
    Private Sub Menu_ExtractParameterClicked(ByVal sender As Object, ByVal e As EventArgs)
      ' The parameter is cloned by writing itself into an archive, asking for a new object with
      ' the same ComponentGuid and reading the archive back into it. The copy therefore carries
      ' the same serialized state, including the stored values.
      Dim arch As New GH_IO.Serialization.GH_Archive
      If Not arch.AppendObject(Me, "Parameter") Then
        ASSERT_Util.ASSERT(False, "Parameter serialization failed.")
        Exit Sub
      End If

      Dim tParam As IEH_DefinitionObject = EH_InstanceServer.ComponentServer.EmitObject(ComponentGuid)
      If tParam Is Nothing Then Exit Sub

      Dim tIParam As IEH_Param = CType(tParam, IEH_Param)
      ' Attributes are created before the read so that the pivot and layout steps after it have an
      ' object to act on.
      tIParam.CreateStandAloneAttributes()

      If Not arch.ExtractObject(tIParam, "Parameter") Then
        ASSERT_Util.ASSERT(False, "Parameter deserialization failed.")
        Exit Sub
      End If

      'Set Attributes
      tIParam.NewInstanceGuid()
      ' After getting its own instance ID, the copy is placed 120 units to the left of this
      ' parameter at the same height, and laid out if its attributes are floating-parameter
      ' attributes.
      tIParam.Attributes.Pivot = New PointF(Me.Attributes.Pivot.X - 120, Me.Attributes.Pivot.Y)
      tIParam.Attributes.OnDisplayExpired()
      If TypeOf tIParam.Attributes Is EH_FloatingParamAttributes Then
        CType(tIParam.Attributes, EH_FloatingParamAttributes).PerformLayout()
      End If

      'Add to definition
      Definition.AddObject(tIParam, False, True)

      'Add to parameter
      Me.AddSource(tIParam)

      'Set solution to be expired
      OnSolutionExpired(True)
      ' With the copy attached as a source, SourceCount is non-zero, so DataType reports Remote
      ' and the value-setting entries are disabled from now on.
      OnObjectChanged_Direct(EH_ObjectEventType.user_interface)
    End Sub
#End Region

#Region "destroy persistent data"
    Protected Overridable Sub Menu_AppendDestroyPersistent(ByVal iMenu As ToolStripDropDown)
      ' "Clear values" is enabled only while stored values exist, whether or not sources are
      ' attached.
      EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Clear values", _
                                                     New System.EventHandler(AddressOf Menu_DestroyPersistentData), _
                                                     Nothing, Nothing, Me.PersistentData.Count > 0, False)
    End Sub
    Private Sub Menu_DestroyPersistentData(ByVal sender As Object, ByVal e As EventArgs)
      Call ClearPersistentData()
      Call Definition.NewSolution(False, EH_SolutionCause.CanvasEvent)
      OnObjectChanged_Direct(EH_ObjectEventType.user_solution)
    End Sub
#End Region

#End Region

#Region "old io"
    Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean
      Dim b As Boolean = MyBase.Write_WRM(iWriter)
      ' The layout is the count, then each item in list order; Read_WRM relies on the count to
      ' know how many items follow.
      iWriter.WriteInt32(Me.PersistentDataCount)
      For Each tVal As T In m_PersistentData
        ASSERT_Util.ASSERT(tVal IsNot Nothing, "A null reference was encountered in the Persistent data list. This parameter cannot properly serialize itself. File reading will fail." & vbCrLf & "Please contact the developer: developer@vendor.example")
        ' VB And does not short-circuit, so every stored value is written even after an earlier
        ' failure; the result is True only if the base and all items succeed.
        b = b And tVal.Write_WRM(iWriter)
      Next
      Return b
    End Function
    Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
      Dim b As Boolean = MyBase.Read_WRM(iReader)
      ' Existing stored values are discarded first, so a read replaces the list rather than
      ' appending to it.
      ClearPersistentData()

      Dim c As Integer = iReader.ReadInt32
      For i As Integer = 0 To c - 1
        Dim tV As T = InstantiateT()
        ' A failed item is logged and skipped while the loop continues, so later items still load
        ' but the result is False.
        If tV.Read_WRM(iReader) Then
          m_PersistentData.Add(tV)
        Else
          b = False
          iReader.Archive.AddMessage("Persistent data deserialization failed. Please contact the developer: developer@vendor.example", EH_ArchiveMessageLevel.Error)
        End If
      Next
      Return b
    End Function
#End Region

#Region "io"
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      Dim rc As Boolean = MyBase.Write(writer)
      writer.SetInt32("PersistentCount", PersistentDataCount)
      For i As Integer = 0 To PersistentDataCount - 1
        ' A chunk is created for every index, including Nothing entries, so chunk indices stay
        ' aligned with PersistentCount.
        Dim chnk As GH_IWriter = writer.CreateChunk("Data", i)
        If PersistentData(i) Is Nothing Then
          writer.AddMessage("A null reference was encountered in the Persistent data list. This parameter cannot properly serialize itself.", GH_Message_Type.Warning)
        Else
          rc = rc And PersistentData(i).Write(chnk)
        End If
      Next
      Return rc
    End Function
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      Dim rc As Boolean = MyBase.Read(reader)
      ClearPersistentData()

      Dim c As Integer = reader.GetInt32("PersistentCount")
      For i As Integer = 0 To c - 1
        Dim chnk As GH_IReader = reader.FindChunk("Data", i)
        ' A missing chunk is reported and skipped without changing rc, while a chunk that fails to
        ' read sets rc to False; good items are appended in index order.
        If chnk Is Nothing Then
          reader.AddMessage("Missing persistent data entry.", GH_Message_Type.Error)
        Else
          Dim tV As T = InstantiateT()
          If tV.Read(chnk) Then
            m_PersistentData.Add(tV)
          Else
            rc = False
            reader.AddMessage("Persistent data deserialization failed.", GH_Message_Type.Error)
          End If
        End If
      Next
      Return rc
    End Function
#End Region

  End Class
End Namespace
