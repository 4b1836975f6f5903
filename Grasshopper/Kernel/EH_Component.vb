' Provides the abstract base for components that read input parameters, run SolveInstance once for
' each matched set of input items, and write the results to output parameters. Construction calls
' PostConstructor, which creates the component attributes and then lets the subclass register
' inputs and outputs through the nested param managers, which link each new parameter to those
' attributes. A solution runs Solution_Blank, then Solution_Collect, where the inputs gather their
' data, then Solution_Compute. Solution_Compute uses EH_IndexIterator under the chosen
' DataComparison mode to build EH_IndexList sets, and SolveInstance reads inputs and fills outputs
' through their GetData and SetData calls. The same two parameter lists drive messaging, previews,
' baking, menus, HTML help and both archive formats, so their order must be identical when writing
' and when reading.
Imports RMA.OpenNURBS
Imports RMA.Rhino

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Imports Grasshopper.Archive
Imports Grasshopper.Kernel.Attributes
Imports Grasshopper.GUI.HTML
Imports System.ComponentModel
Imports System.Drawing

Imports System.Windows.Forms
Imports Grasshopper.Display


Namespace Kernel
  ''' <summary>
  ''' Base class for every component with input and output parameters; subclasses supply the
  ''' registration methods and SolveInstance, and this class drives iteration, messaging, preview
  ''' and persistence around them.
  ''' </summary>
  Public MustInherit Class EH_Component
    Inherits Grasshopper.Kernel.EH_ActiveObject
    Implements IEH_Component

#Region "class_construction"

#Region "fields"
    ''' <summary>
    ''' Registration order fixes the index of each input, which GetData, the index iterator and the
    ''' archive chunk numbers all rely on.
    ''' </summary>
    Protected m_InputParams As New List(Of IEH_Param)
    ''' <summary>
    ''' Registration order fixes the index used by SetData and the "param_output" chunk numbers, so
    ''' outputs must be registered in the same order every time the component is built.
    ''' </summary>
    Protected m_OutputParams As New List(Of IEH_Param)
    ''' <summary>
    ''' Default matching mode for inputs; LongestList is also the fallback when an archive holds an
    ''' unrecognised comparison value.
    ''' </summary>
    Private m_DataComparison As EH_DataComparison = EH_DataComparison.LongestList
#End Region

    ' Register your parameters here, this method is executed only once
    ' per instantiated component. 
    Protected MustOverride Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
    Protected MustOverride Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
    ''' <summary>
    ''' Called with Nothing when the component has no inputs, with one set of -1 indices when every
    ''' input is a list, and otherwise once per set produced by EH_IndexIterator.
    ''' </summary>
    Protected MustOverride Sub SolveInstance(ByVal iData As EH_IndexList)

#Region "constructor"
    ' This method is called when the class is constructed for the first time.
    Protected Sub New(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, _
                      ByVal sCategory As String)
      ' PostConstructor runs inside this base constructor, so a subclass's own field initializers
      ' and constructor body have not yet run when its Register methods are called.
      MyBase.New(sName, sAbbreviation, sDescription, sCategory)
      PostConstructor()
    End Sub

    Protected Sub New(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, ByVal sCategory As String, ByVal sSubCategory As String)
      ' Same as the first constructor but packs the subcategory into the instance description as
      ' well.
      MyBase.New(New EH_InstanceDescription(sName, sAbbreviation, sDescription, sCategory, sSubCategory))
      PostConstructor()
    End Sub

    Protected Overridable Sub PostConstructor()

      ' Attributes must exist before registration, because FixUpParam links every new parameter to
      ' m_Owner.Attributes.
      CreateStandAloneAttributes()
      ' Each manager appends straight into m_InputParams or m_OutputParams, so the subclass's
      ' registration calls set the final parameter order.
      RegisterInputParams(New EH_InputParamManager(Me))
      RegisterOutputParams(New EH_OutputParamManager(Me))

      ' The lists are trimmed once registration is over, since the parameter set is not expected
      ' to grow afterwards.
      m_InputParams.TrimExcess()
      m_OutputParams.TrimExcess()
      ' Layout runs only after both lists are filled, so the attributes can size the component
      ' around every registered parameter.
      Attributes.PerformLayout()
    End Sub
#End Region


#End Region


#Region "class_attributes"

    Public Overrides Function CreateStandAloneAttributes() As Boolean
      ' The assertion fires if attributes already exist, so this is meant to run once per
      ' instance, which PostConstructor provides.
      ASSERT_Util.ASSERT(m_Attributes Is Nothing, "Attributes already exist")

      Attributes = New EH_ComponentAttributes(Me)
      Return True
    End Function

#End Region 'class_attributes

#Region "class_params"

    ''' <summary>
    ''' Call after parameters are added or removed at runtime: it re-points each parameter at the
    ''' current definition, gives parameters that lack attributes new ones linked to the component,
    ''' then forces a redraw and relayout and clears the definition's attribute cache.
    ''' </summary>
    Protected Sub OnParametersChanged()
      'Setup sourcing information on all parameters
      'Enfore the creation of attributes if they don't already exist
      For Each iPar As IEH_Param In m_InputParams
        iPar.Definition = Me.Definition
        ' Only missing attributes are created; parameters that already have attributes keep them.
        If iPar.Attributes Is Nothing Then iPar.Attributes = New EH_LinkedParamAttributes(iPar, Attributes)
      Next
      For Each iPar As IEH_Param In m_OutputParams
        iPar.Definition = Me.Definition
        If iPar.Attributes Is Nothing Then iPar.Attributes = New EH_LinkedParamAttributes(iPar, Attributes)
      Next

      'Changes to parameters will cause major layout changes on ComponentAttributes
      'We therefore need to reflect this by resetting the bounds etc.
      If m_Attributes IsNot Nothing Then
        ' Display is expired before layout so the old bounds are not reused after the parameter
        ' set changed.
        m_Attributes.OnDisplayExpired()
        m_Attributes.PerformLayout()
      End If

      If m_Definition IsNot Nothing Then
        m_Definition.ClearAttributeCache()
      End If
    End Sub

    ''' <summary>
    ''' Counts only inputs flagged as list parameters; outputs are never counted.
    ''' </summary>
    ReadOnly Property ListParameterCount() As Integer Implements IEH_Component.ListParameterCount
      Get
        Dim iCount As Integer = 0
        For Each iParam As IEH_Param In m_InputParams
          If iParam.IsListParameter Then iCount += 1
        Next

        Return iCount
      End Get
    End Property

    ''' <summary>
    ''' Returns True for a component with no inputs at all, because the loop finds nothing to
    ''' reject.
    ''' </summary>
    ReadOnly Property AllInputParametersAreLists() As Boolean Implements IEH_Component.AllInputParametersAreLists
      Get
        For Each iParam As IEH_Param In m_InputParams
          If iParam.IsListParameter = False Then Return False
        Next
        Return True
      End Get
    End Property

    ''' <summary>
    ''' The live list is returned, so adding to it directly skips FixUpParam and the parameter gets
    ''' no name defaults or linked attributes.
    ''' </summary>
    Public ReadOnly Property InputParams() As List(Of IEH_Param) Implements IEH_Component.InputParams
      Get
        Return m_InputParams
      End Get
    End Property

    Public ReadOnly Property OutputParams() As List(Of IEH_Param) Implements IEH_Component.OutputParams
      Get
        Return m_OutputParams
      End Get
    End Property

    ''' <summary>
    ''' Matches names ordinally and ignoring case, returns the first match, and returns -1 when
    ''' nothing matches; EH_IndexList.GetData(Name) depends on this.
    ''' </summary>
    Protected Function IndexOfInputParam(ByVal iName As String) As Integer
      For i As Integer = 0 To m_InputParams.Count - 1
        If m_InputParams(i).Name.Equals(iName, StringComparison.OrdinalIgnoreCase) Then Return i
      Next
      Return -1
    End Function

    ''' <summary>
    ''' Same case-insensitive first-match search over outputs, with -1 for no match;
    ''' EH_IndexList.SetData(Name) depends on this.
    ''' </summary>
    Protected Function IndexOfOutputParams(ByVal iName As String) As Integer
      For i As Integer = 0 To m_OutputParams.Count - 1
        If m_OutputParams(i).Name.Equals(iName, StringComparison.OrdinalIgnoreCase) Then Return i
      Next
      Return -1
    End Function

    ''' <summary>
    ''' Lookup by instance GUID instead of name; returns -1 when no input carries that GUID.
    ''' </summary>
    Protected Function IndexOfInputParam(ByVal iUUID As System.Guid) As Integer
      For i As Integer = 0 To m_InputParams.Count - 1
        If m_InputParams(i).InstanceGuid = iUUID Then Return i
      Next
      Return -1
    End Function

    Protected Function IndexOfOutputParams(ByVal iUUID As System.Guid) As Integer
      For i As Integer = 0 To m_OutputParams.Count - 1
        If m_OutputParams(i).InstanceGuid = iUUID Then Return i
      Next
      Return -1
    End Function

    Public Function IsParam(ByVal iParam As IEH_Param) As Boolean _
      Implements IEH_Component.IsParam
      ' Outputs are checked first; the result is the same either way, since both checks compare by
      ' reference.
      If IsOutputParam(iParam) Then Return True
      If IsInputParam(iParam) Then Return True
      Return False
    End Function

    Public Function IsOutputParam(ByVal iParam As IEH_Param) As Boolean _
      Implements IEH_Component.IsOutputParam
      ' Uses reference identity, so an equal but different parameter object is not counted as
      ' belonging to this component.
      For Each lParam As IEH_Param In m_OutputParams
        If lParam Is iParam Then Return True
      Next
      Return False
    End Function

    Public Function IsInputParam(ByVal iParam As IEH_Param) As Boolean _
      Implements IEH_Component.IsInputParam
      For Each lParam As IEH_Param In m_InputParams
        If lParam Is iParam Then Return True
      Next
      Return False
    End Function

    Public Function RepairProxyParams(ByVal iNetwork As EH_Definition) As Boolean _
      Implements IEH_Component.RepairProxyParams
      ' And rather than AndAlso means every input still gets a relink attempt after an earlier one
      ' fails, while the result reports whether all succeeded.
      Dim success As Boolean = True
      For Each iParam As IEH_Param In m_InputParams
        success = success And iParam.RelinkProxySources(iNetwork)
      Next
      Return success
    End Function
#End Region 'class_params

#Region "messaging"
    ''' <summary>
    ''' Sealed so subclasses cannot skip clearing parameter messages when the component's own
    ''' messages are cleared.
    ''' </summary>
    Public NotOverridable Overrides Sub ClearRuntimeMessages()
      MyBase.ClearRuntimeMessages()

      'Runtime messages should be cleared for all params including hidden ones
      For Each iParam As IEH_Param In m_InputParams
        iParam.ClearRuntimeMessages()
      Next
      For Each iParam As IEH_Param In m_OutputParams
        iParam.ClearRuntimeMessages()
      Next
    End Sub

    Public NotOverridable Overrides ReadOnly Property RuntimeMessageLevel() As EH_RuntimeMessageLevel
      Get
        Dim iLevel As EH_RuntimeMessageLevel = MyBase.RuntimeMessageLevel
        ' Error is returned at once without looking at the parameters, since the code treats it as
        ' a level no parameter can raise further.
        If iLevel = EH_RuntimeMessageLevel.Error Then Return iLevel

        'Runtime messages should be highlighted for all params including hidden ones
        For Each iParam As IEH_Param In m_InputParams
          ' Takes the maximum of the underlying byte values, so a parameter with a higher level
          ' raises the component's reported level.
          iLevel = CType(Math.Max(CByte(iLevel), CByte(iParam.RuntimeMessageLevel)), EH_RuntimeMessageLevel)
        Next
        For Each iParam As IEH_Param In m_OutputParams
          iLevel = CType(Math.Max(CByte(iLevel), CByte(iParam.RuntimeMessageLevel)), EH_RuntimeMessageLevel)
        Next

        Return iLevel
      End Get
    End Property
#End Region 'messaging

#Region "data_objects"
    ''' <summary>
    ''' A component never counts as a data provider; the data comes from its output parameters.
    ''' </summary>
    Public NotOverridable Overrides ReadOnly Property IsDataProvider() As Boolean
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Only inputs are checked, because a component can depend on another object only through the
    ''' sources of its inputs.
    ''' </summary>
    Public NotOverridable Overloads Overrides Function DependsOn(ByVal PotentialSource As IEH_ActiveObject) As Boolean
      For Each iInput As IEH_Param In m_InputParams
        If iInput.DependsOn(PotentialSource) Then Return True
      Next

      Return False
    End Function

    ''' <summary>
    ''' True if any input or output can show a preview, so a component is preview capable through
    ''' its parameters.
    ''' </summary>
    Public Overrides ReadOnly Property PreviewCapable() As Boolean Implements IEH_ActiveObject.PreviewCapable
      Get
        For Each iParam As IEH_Param In Me.InputParams
          If iParam.PreviewCapable Then Return True
        Next
        For Each iParam As IEH_Param In Me.OutputParams
          If iParam.PreviewCapable Then Return True
        Next
        Return False
      End Get
    End Property

    ''' <summary>
    ''' The setter does not expire the solution; Menu_ToggleComparison does that after it changes
    ''' the mode.
    ''' </summary>
    Public Property DataComparison() As EH_DataComparison Implements IEH_Component.DataComparison
      Get
        Return m_DataComparison
      End Get
      Set(ByVal value As EH_DataComparison)
        m_DataComparison = value
      End Set
    End Property


    ''' <summary>
    ''' Only inputs are registered because only inputs refer to remote objects through their
    ''' sources.
    ''' </summary>
    Public Overrides Sub RegisterRemoteUUIDs(ByVal iList As EH_UUID_Lut)
      For Each iParam As IEH_Param In m_InputParams
        iParam.RegisterRemoteUUIDs(iList)
      Next
    End Sub

#End Region

#Region "interact"
    Public Overrides Sub BakePreview(ByVal iConduit As EH_Conduit)
      ' The component-wide preview switch gates every parameter's own preview flag.
      If PreviewGeometry = False Then Return

      For Each iParam As IEH_Param In m_InputParams
        ' An input is drawn only when it has no sources, so it draws only data it holds itself and
        ' nothing that another object already draws.
        If iParam.SourceCount = 0 AndAlso iParam.PreviewGeometry Then iParam.BakePreview(iConduit)
      Next

      For Each iParam As IEH_Param In m_OutputParams
        ' Outputs are drawn whenever their own preview flag is on.
        If iParam.PreviewGeometry Then iParam.BakePreview(iConduit)
      Next
    End Sub


    Public Overrides Sub ClearPreviewGeometry(ByVal iConduit As EH_Conduit)
      'When the component base gets cleared we need to clear all sub params as well.
      'They're parsed ad hoc and will only maintain their own conduits when actually
      'visible. In practical terms this happens when the component has them exposed.

      For Each iParam As IEH_Param In InputParams
        iParam.ClearPreviewGeometry(iConduit)
      Next

      For Each iParam As IEH_Param In OutputParams
        iParam.ClearPreviewGeometry(iConduit)
      Next

    End Sub

    Public Overrides Sub BakeGeometry(ByVal iDoc As RMA.Rhino.MRhinoDoc, Optional ByVal obj_att As RMA.Rhino.IRhinoObjectAttributes = Nothing)
      ' When the caller passes no attributes, the default bake attributes are used, so every
      ' output bakes with the same attributes.
      If (obj_att Is Nothing) Then obj_att = EH_ActiveObject.BakeGeometryDefaultAttributes()

      ' Only outputs with preview on are baked; inputs are never baked.
      For Each iParam As IEH_Param In m_OutputParams
        If iParam.PreviewGeometry Then iParam.BakeGeometry(iDoc, obj_att)
      Next
    End Sub


#End Region

#Region "menu"

    Public Overrides Sub Menu_AppendDerivedItems(iMenu As ToolStripDropDown)
      EH_DefinitionObject.Menu_AppendSeparator(iMenu)

      ' When every input is a list there is nothing to match, so the three comparison entries are
      ' added without a click handler or a checked state.
      If Me.AllInputParametersAreLists Then
        EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Shortest list", Nothing, Nothing, Nothing, False, False)
        EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Longest list", Nothing, Nothing, Nothing, False, False)
        EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Cross reference", Nothing, Nothing, Nothing, False, False)
      Else
        ' Each entry is wired to Menu_ToggleComparison and checked when it matches the current
        ' mode; Menu_ToggleComparison picks the mode by the item's text, so these captions must
        ' match its Case strings exactly.
        EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Shortest list", AddressOf Menu_ToggleComparison, Nothing, Nothing, True, m_DataComparison = EH_DataComparison.ShortestList)
        EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Longest list", AddressOf Menu_ToggleComparison, Nothing, Nothing, True, m_DataComparison = EH_DataComparison.LongestList)
        EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Cross reference", AddressOf Menu_ToggleComparison, Nothing, Nothing, True, m_DataComparison = EH_DataComparison.CrossReference)
      End If

      EH_DefinitionObject.Menu_AppendSeparator(iMenu)
      Menu_AppendCustomComponentItems(iMenu)

      ' Each parameter gets a submenu labelled with its nickname, and the parameter fills that
      ' submenu itself.
      If Me.InputParams.Count > 0 Then
        EH_DefinitionObject.Menu_AppendSeparator(iMenu)
        For Each iParam As IEH_Param In m_InputParams
          Dim lMenu As ToolStripMenuItem = EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, String.Format("Input: {0}", iParam.NickName), Nothing, Nothing, Nothing, True, False)
          iParam.AppendToInstanceMenu(lMenu.DropDown)
        Next
      End If

      If OutputParams.Count > 0 Then
        EH_DefinitionObject.Menu_AppendSeparator(iMenu)
        For Each iParam As IEH_Param In m_OutputParams
          Dim lMenu As ToolStripMenuItem = EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, String.Format("Output: {0}", iParam.NickName), Nothing, Nothing, Nothing, True, False)
          iParam.AppendToInstanceMenu(lMenu.DropDown)
        Next
      End If
    End Sub

    ''' <summary>
    ''' Hook for subclasses; items added here appear between the comparison entries and the
    ''' per-parameter submenus.
    ''' </summary>
    Protected Overridable Sub Menu_AppendCustomComponentItems(iMenu As ToolStripDropDown)

    End Sub

    ''' <summary>
    ''' Picks the new mode from the clicked item's caption, leaves at once if that mode is already
    ''' active, and otherwise expires the solution and raises a user change event.
    ''' </summary>
    Protected Sub Menu_ToggleComparison(ByVal sender As System.Object, ByVal e As System.EventArgs)
      ASSERT_Util.ASSERT(TypeOf sender Is ToolStripMenuItem, "Event triggered by unknown control class")
      Dim iItem As ToolStripMenuItem = sender

      Select Case iItem.Text
        Case "Shortest list"
          ' Leaving early on the current mode avoids a needless recomputation when the checked
          ' item is clicked again.
          If DataComparison = EH_DataComparison.ShortestList Then Exit Sub
          DataComparison = EH_DataComparison.ShortestList
        Case "Longest list"
          If DataComparison = EH_DataComparison.LongestList Then Exit Sub
          DataComparison = EH_DataComparison.LongestList
        Case "Cross reference"
          If DataComparison = EH_DataComparison.CrossReference Then Exit Sub
          DataComparison = EH_DataComparison.CrossReference
        Case Else
          ASSERT_Util.ASSERT(False, "Event raised by unknown comparison type menu item.")
      End Select

      ' The solution is expired before the change event, so listeners see a component already
      ' marked for recomputation under the new mode.
      OnSolutionExpired(True)
      OnObjectChanged_Direct(EH_ObjectEventType.user_solution)
    End Sub

#End Region 'menu


#Region "help"
    ''' <summary>
    ''' The help page is the default HTML built from the description and the parameter lists.
    ''' </summary>
    Protected Friend Overrides Function HtmlHelp_Source() As String
      Dim focus As Grasshopper.GUI.HTML.EH_HtmlFormatter = GenerateDefaultHTML()
      Return focus.HtmlFormat()
    End Function

    ''' <summary>
    ''' Subclasses can override this to replace the description text shown in help without changing
    ''' Description.
    ''' </summary>
    Protected Overridable ReadOnly Property HelpDescription As String
      Get
        Return Description
      End Get
    End Property

    Protected Function GenerateDefaultHTML() As Grasshopper.GUI.HTML.EH_HtmlFormatter
      ' The description is followed by two line breaks and a rule, then the input and output
      ' parameter sections.
      Dim thisDescription As String = HelpDescription & "<BR><BR><HR>" & vbCrLf
      thisDescription += GenerateParameterHelp()

      Return New EH_HtmlFormatter(Me, Name, thisDescription)
    End Function

    ''' <summary>
    ''' Each section is written only when its list is not empty, so a component with no outputs gets
    ''' no output heading.
    ''' </summary>
    Protected Function GenerateParameterHelp() As String
      Dim message As String = String.Empty

      If Me.InputParams.Count > 0 Then
        message &= "Input parameters: <BR>" & vbCrLf
        message &= "<dl>" & vbCrLf
        For Each oParam As IEH_Param In m_InputParams
          message &= GenerateParameterHelp(oParam)
        Next
        message &= "</dl> <BR> <BR>" & vbCrLf
      End If

      If Me.OutputParams.Count > 0 Then
        message &= "Output parameters: <BR>" & vbCrLf
        message &= "<dl>" & vbCrLf
        For Each oParam As IEH_Param In m_OutputParams
          message &= GenerateParameterHelp(oParam)
        Next
        message &= "</dl> <BR> <BR>" & vbCrLf
      End If

      Return message
    End Function


    ''' <summary>
    ''' One definition list entry per parameter: nickname in bold, type name in italics, then the
    ''' description; the text is inserted as is.
    ''' </summary>
    Protected Function GenerateParameterHelp(ByVal param As IEH_Param) As String
      Return "  <dt><b> " & param.NickName & " </b><i> (" & param.TypeName & ") </i></dt>" & vbCrLf & _
             "  <dd> " & param.Description & " </dd>" & vbCrLf
    End Function
#End Region

#Region "kernel"
#Region "Solution_Blank"
    ''' <summary>
    ''' Every parameter is blanked, whether or not it is shown, so a parameter that becomes visible
    ''' later has no stale data.
    ''' </summary>
    Protected Friend Overrides Sub Solution_Blank()
      MyBase.Solution_Blank()

      'We need to keep the concept of hidden parameters in this object as
      'The could potentially turn visible while the user is watching
      For Each iParam As IEH_Param In m_InputParams
        iParam.PerformSolution(EH_SolutionPhase.Blank)
      Next
      For Each iParam As IEH_Param In m_OutputParams
        iParam.PerformSolution(EH_SolutionPhase.Blank)
      Next
    End Sub
#End Region 'solve_blank

    ''' <summary>
    ''' Gate on the current phase: only Blank goes on to collection, being entered again during
    ''' Collect or Compute means the component feeds itself and is reported as an error, and
    ''' Completed or Failed do nothing.
    ''' </summary>
    Protected Friend Overrides Sub Solution_Collect()
      Select Case Phase
        Case EH_SolutionPhase.Blank
        Case EH_SolutionPhase.Collect, EH_SolutionPhase.Compute
          MyBase.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Recursive data stream found, this component depends on itself")
          Return
        Case EH_SolutionPhase.Completed, EH_SolutionPhase.Failed
          Return
      End Select

      ' The phase is set to Collect before the inputs collect, so a loop that reaches this
      ' component again during collection hits the recursion check above.
      m_Phase = EH_SolutionPhase.Collect
      For Each iParam As IEH_Param In m_InputParams
        iParam.PerformSolution(EH_SolutionPhase.Collect)
      Next

      ' Compute is set right after collection, so Solution_Compute takes its Case Else branch.
      m_Phase = EH_SolutionPhase.Compute
    End Sub

    Protected Friend Overrides Sub Solution_Compute()
      Select Case Phase
        Case EH_SolutionPhase.Blank
          ' Compute before Collect breaks the required order: it asserts and returns without
          ' solving.
          ASSERT_Util.ASSERT(False, "Computation can start only after collection has completed.")
          Return
        Case EH_SolutionPhase.Collect
          ' Still being in Collect here means computation was reached from within this component's
          ' own collection, which is a cycle.
          MyBase.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Recursive data stream found, this component depends on itself")
          Return
        Case EH_SolutionPhase.Completed, EH_SolutionPhase.Failed
          Return
        Case Else
          m_Phase = EH_SolutionPhase.Compute

          '============================================================================
          'Switch over to computation
          'If there are no input parameters, call solution once and exit
          '============================================================================
          If Me.InputParams.Count = 0 Then
            ' With no inputs there is nothing to iterate, so SolveInstance runs exactly once and
            ' gets Nothing instead of an index list; subclasses must handle that.
            SolveInstance(Nothing)
            m_Phase = EH_SolutionPhase.Completed
            Return
          End If

          '============================================================================
          'Iterate over Input Parameters, setting up a stack with Data Access Sets
          '============================================================================
          If AllInputParametersAreLists Then
            'We know there is exactly one set
            Dim setIterator As New EH_IndexList(Me)
            ' One slot per input, all -1, so the list count matches the input count that GetData
            ' checks against.
            setIterator.Allocate(InputParams.Count, -1)

            SolveInstance(setIterator)

            m_Phase = EH_SolutionPhase.Completed
          Else
            'Multiple sets may be involved
            Dim setIterator As New EH_IndexIterator(Me)
            ' Each Success gives a fresh EH_IndexList copy of the current indices; Failure marks
            ' the component completed and ends the loop.
            While (True)
              Select Case (setIterator.Increment())
                Case EH_IncrementResult.Success
                  Dim setList As EH_IndexList = setIterator.IndexList()
                  SolveInstance(setList)
                Case EH_IncrementResult.Failure
                  m_Phase = EH_SolutionPhase.Completed
                  Exit While
              End Select
            End While
          End If
      End Select
    End Sub

    ' Provides access to the document tolerance as a convenience
    Protected Shared Function DocumentTolerance() As Double
      ' Read from the active document on every call, so it follows tolerance changes made between
      ' solutions.
      Return RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance
    End Function
    ' Provides access to the document angle tolerance as a convenience
    Protected Shared Function DocumentAngleTolerance() As Double
      Return RhUtil.RhinoApp.ActiveDoc.AngleToleranceRadians
    End Function

#End Region

#Region "archiving"
    ''' <summary>
    ''' Writes the base data, one byte for the comparison mode, then every input and every output in
    ''' list order; Read_WRM reads in that exact order.
    ''' </summary>
    Public Overrides Function Write_WRM(ByVal iWriter As IEH_ArchiveWriter) As Boolean
      Dim success As Boolean = MyBase.Write_WRM(iWriter)
      ' The mode is stored as its underlying byte, so changing the enum's values would change the
      ' meaning of archives already written.
      iWriter.WriteByte(CType(DataComparison, Byte))
      ' And keeps writing the remaining parameters after one fails, so the stream layout stays
      ' complete while the result reports the failure.
      For Each iParam As IEH_Serializable In InputParams
        success = success And iParam.Write_WRM(iWriter)
      Next
      For Each oParam As IEH_Serializable In OutputParams
        success = success And oParam.Write_WRM(iWriter)
      Next

      Return success
    End Function
    ''' <summary>
    ''' Relies on the constructor having registered the same parameters in the same order, since
    ''' each parameter reads its own part of the stream by position.
    ''' </summary>
    Public Overrides Function Read_WRM(ByVal iReader As IEH_ArchiveReader) As Boolean
      Dim success As Boolean = MyBase.Read_WRM(iReader)
      ' The byte is cast back without checking its range, so it must match the value that
      ' Write_WRM wrote.
      Dim tCompTypeByte As Byte = iReader.ReadByte
      DataComparison = CType(tCompTypeByte, EH_DataComparison)
      For Each iParam As IEH_Serializable In InputParams
        success = success And iParam.Read_WRM(iReader)
      Next
      For Each oParam As IEH_Serializable In OutputParams
        success = success And oParam.Read_WRM(iReader)
      Next
      ' Layout is redone when the archive's version dating differs from the current one, so
      ' components stored under other dating get fresh bounds.
      If iReader.Archive.VersionDating <> EH_VersionDatingInfo.Current Then
        Attributes.PerformLayout()
      End If

      Return success
    End Function

    ''' <summary>
    ''' Stores the comparison mode as a text key and each parameter in its own indexed chunk,
    ''' "param_input" or "param_output" with the list position as the chunk index.
    ''' </summary>
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      Dim rc As Boolean = MyBase.Write(writer)

      Select Case DataComparison
        Case EH_DataComparison.ShortestList
          writer.SetString("DataComparison", "shortest_list")
        Case EH_DataComparison.LongestList
          writer.SetString("DataComparison", "longest_list")
        Case EH_DataComparison.CrossReference
          writer.SetString("DataComparison", "cross_reference")
        ' An unrecognised mode records an error on the writer and still writes "longest_list", so
        ' the archive always contains a readable value.
        Case Else
          writer.AddMessage("Component data comparison is an unknown format. Component will not serialize correctly", GH_IO.Serialization.GH_Message_Type.error)
          writer.SetString("DataComparison", "longest_list")
      End Select

      ' Chunk i belongs to the i-th input, so reading matches chunks by position, not by parameter
      ' name.
      For i As Integer = 0 To Me.InputParams.Count - 1
        Dim chunk As GH_IO.Serialization.GH_IWriter = writer.CreateChunk("param_input", i)
        rc = rc And Me.InputParams(i).Write(chunk)
      Next
      For i As Integer = 0 To Me.OutputParams.Count - 1
        Dim chunk As GH_IO.Serialization.GH_IWriter = writer.CreateChunk("param_output", i)
        rc = rc And Me.OutputParams(i).Write(chunk)
      Next

      Return rc
    End Function

    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      Dim rc As Boolean = MyBase.Read(reader)

      ' The stored text is lower-cased first, so a value such as "Shortest_List" still reads as
      ' ShortestList.
      Select Case reader.GetString("DataComparison").ToLowerInvariant
        Case "shortest_list"
          Me.DataComparison = EH_DataComparison.ShortestList
        Case "longest_list"
          Me.DataComparison = EH_DataComparison.LongestList
        Case "cross_reference"
          Me.DataComparison = EH_DataComparison.CrossReference
        ' Unknown text records an error and falls back to LongestList, the same default as the
        ' field.
        Case Else
          reader.AddMessage("Component data comparison is an unknown format. Component will not deserialize correctly", GH_IO.Serialization.GH_Message_Type.error)
          Me.DataComparison = EH_DataComparison.LongestList
      End Select


      ' Chunks are looked up by position against the parameters already registered, so an archive
      ' with fewer chunks than inputs leaves the extra inputs unread.
      For i As Integer = 0 To Me.InputParams.Count - 1
        Dim chunk As GH_IO.Serialization.GH_IReader = reader.FindChunk("param_input", i)
        ' A missing chunk is reported but does not lower the result; only parameters that fail to
        ' read do.
        If chunk Is Nothing Then
          reader.AddMessage("Input parameter chunk is missing. Archive is corrupt.", GH_IO.Serialization.GH_Message_Type.error)
        Else
          rc = rc And Me.InputParams(i).Read(chunk)
        End If
      Next

      For i As Integer = 0 To Me.OutputParams.Count - 1
        Dim chunk As GH_IO.Serialization.GH_IReader = reader.FindChunk("param_output", i)
        If chunk Is Nothing Then
          reader.AddMessage("Output parameter chunk is missing. Archive is corrupt.", GH_IO.Serialization.GH_Message_Type.error)
        Else
          rc = rc And Me.OutputParams(i).Read(chunk)
        End If
      Next

      Return rc
    End Function
#End Region

#Region "EH_ParamManager"

    ''' <summary>
    ''' Base for the objects passed to RegisterInputParams and RegisterOutputParams; each one holds
    ''' its owning component and appends new parameters to that component's private lists.
    ''' </summary>
    Protected MustInherit Class EH_ParamManager
      ' This class is used to register parameters with the component, it is
      ' intended to be passed to RegisterParams as there is no way of 
      ' managing input and output parameters directly from the component. 

      Protected m_Owner As EH_Component

#Region "class_construction"
      Protected Sub New(ByVal nComponent As EH_Component)

        m_Owner = nComponent
      End Sub
#End Region

      Public MustOverride ReadOnly Property ParamCount() As Integer
      ''' <summary>
      ''' Read-only indexed access to parameters already registered, mainly so registration code can
      ''' adjust a parameter after adding it.
      ''' </summary>
      Default Public MustOverride ReadOnly Property Param(ByVal index As Integer) As IEH_Param


      ''' <summary>
      ''' Shared naming step for every registration: links the parameter to the owner's attributes
      ''' and fills the name, abbreviation, nickname and description.
      ''' </summary>
      Protected Sub FixUpParam(ByVal iParam As IEH_Param, ByVal nName As String, Optional ByVal nAbbreviation As String = Nothing, Optional ByVal nDescription As String = Nothing)
        ASSERT_Util.ASSERT(iParam IsNot Nothing, "iParam is a NULL reference")

        ' New linked attributes always replace any the parameter already had, so a parameter
        ' object passed to RegisterParam loses its previous attributes.
        iParam.Attributes = New EH_LinkedParamAttributes(iParam, m_Owner.Attributes)

        iParam.Name = nName

        ' Null or empty abbreviations fall back to the name; for example name "Radius" with
        ' abbreviation Nothing gives Abbreviation and NickName both "Radius".
        If nAbbreviation Is Nothing Then nAbbreviation = ""
        If nAbbreviation.Length = 0 Then nAbbreviation = nName
        iParam.Abbreviation = nAbbreviation
        ' The nickname starts out equal to the abbreviation; it is what the menus and help pages
        ' show.
        iParam.NickName = nAbbreviation

        ' Null or empty descriptions also fall back to the name, so help text is never blank.
        If nDescription Is Nothing Then nDescription = ""
        If nDescription.Length = 0 Then nDescription = nName
        iParam.Description = nDescription
      End Sub

    End Class
#End Region

#Region "EH_InputParamManager"

    ''' <summary>
    ''' Registers inputs; unlike the output manager it lets each parameter be flagged as a list,
    ''' which decides how EH_IndexIterator walks it.
    ''' </summary>
    Protected Class EH_InputParamManager
      Inherits EH_Component.EH_ParamManager

#Region "constructor"

      Sub New(ByVal nOwner As EH_Component)
        MyBase.New(nOwner)
      End Sub

#End Region

      Public Overrides ReadOnly Property ParamCount() As Integer
        Get
          Return m_Owner.InputParams.Count
        End Get
      End Property
      Default Public Overrides ReadOnly Property Param(ByVal index As Integer) As IEH_Param
        Get
          Return m_Owner.InputParams(index)
        End Get
      End Property


      ''' <summary>
      ''' The one place inputs enter m_InputParams; it is private, so callers always go through
      ''' FixUpParam first.
      ''' </summary>
      Private Sub RegisterParam(ByVal iParam As IEH_Param)
        m_Owner.m_InputParams.Add(iParam)
      End Sub

      ''' <summary>
      ''' Registers a caller-built parameter as a single-item input.
      ''' </summary>
      Public Sub RegisterParam(ByVal iParam As IEH_Param, _
                               ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        RegisterParam(iParam, sName, sAbbreviation, sDescription, False)
      End Sub

      Public Sub RegisterParam(ByVal iParam As IEH_Param, _
                               ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, _
                               ByVal bListParam As Boolean)
        FixUpParam(iParam, sName, sAbbreviation, sDescription)
        ' The list flag is set before the parameter is added, so the iterator sees the right kind
        ' once solving starts.
        iParam.IsListParameter = bListParam
        RegisterParam(iParam)
      End Sub
#Region "Geometry Params"

      Public Sub Register_PointParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)

        Dim iPar As Param_Point = New Param_Point
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        RegisterParam(iPar)
      End Sub
      ''' <summary>
      ''' A single default point is wrapped in a one-element array and handed to the array overload.
      ''' </summary>
      Public Sub Register_PointParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, ByVal [Default] As On3dPoint, Optional ByVal bIsList As Boolean = False)
        Register_PointParam(sName, sAbbreviation, sDescription, New On3dPoint() {[Default]}, bIsList)
      End Sub
      Public Sub Register_PointParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, ByVal [Default]() As On3dPoint, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Point = New Param_Point
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        ' A Nothing array adds no persistent data; otherwise each point becomes one persistent
        ' item, in array order.
        If [Default] IsNot Nothing Then
          For Each nP As On3dPoint In [Default]
            iPar.AddPersistentData(nP)
          Next
        End If
        RegisterParam(iPar)
      End Sub

      ''' <summary>
      ''' Passes Nothing as the default, which the next overload treats as no persistent data; the
      ''' plane, box, line, circle and arc overloads below work the same way.
      ''' </summary>
      Public Sub Register_VectorParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Register_VectorParam(sName, sAbbreviation, sDescription, Nothing, bIsList)
      End Sub
      Public Sub Register_VectorParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, ByVal [Default] As On3dVector, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Vector = New Param_Vector
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        ' Persistent data is added only for a non-null default.
        If [Default] IsNot Nothing Then iPar.AddPersistentData([Default])
        RegisterParam(iPar)
      End Sub

      Public Sub Register_PlaneParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Register_PlaneParam(sName, sAbbreviation, sDescription, Nothing, bIsList)
      End Sub
      Public Sub Register_PlaneParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, ByVal [Default] As OnPlane, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Plane = New Param_Plane
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        If [Default] IsNot Nothing Then iPar.AddPersistentData([Default])
        RegisterParam(iPar)
      End Sub

      Public Sub Register_BoxParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Register_BoxParam(sName, sAbbreviation, sDescription, Nothing, bIsList)
      End Sub
      Public Sub Register_BoxParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, ByVal [Default] As EH_Box, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Box = New Param_Box
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        If [Default] IsNot Nothing Then iPar.AddPersistentData([Default])
        RegisterParam(iPar)
      End Sub

      Public Sub Register_LineParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Register_LineParam(sName, sAbbreviation, sDescription, Nothing, bIsList)
      End Sub
      Public Sub Register_LineParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, ByVal [Default] As OnLine, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Line = New Param_Line
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        If [Default] IsNot Nothing Then iPar.AddPersistentData([Default])
        RegisterParam(iPar)
      End Sub

      Public Sub Register_CircleParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Register_CircleParam(sName, sAbbreviation, sDescription, Nothing, bIsList)
      End Sub
      Public Sub Register_CircleParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, ByVal [Default] As OnCircle, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Circle = New Param_Circle
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        If [Default] IsNot Nothing Then iPar.AddPersistentData([Default])
        RegisterParam(iPar)
      End Sub

      Public Sub Register_ArcParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Register_ArcParam(sName, sAbbreviation, sDescription, Nothing, bIsList)
      End Sub
      Public Sub Register_ArcParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, ByVal [Default] As OnArc, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Arc = New Param_Arc
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        If [Default] IsNot Nothing Then iPar.AddPersistentData([Default])
        RegisterParam(iPar)
      End Sub

      Public Sub Register_CurveParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Curve = New Param_Curve
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        RegisterParam(iPar)
      End Sub

      Public Sub Register_SurfaceParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Surface = New Param_Surface
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        RegisterParam(iPar)
      End Sub

      Public Sub Register_BRepParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_BRep = New Param_BRep
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        RegisterParam(iPar)
      End Sub

      Public Sub Register_MeshParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Mesh = New Param_Mesh
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        RegisterParam(iPar)
      End Sub
      Public Sub Register_MeshFaceParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_MeshFace = New Param_MeshFace
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        RegisterParam(iPar)
      End Sub

      Public Sub Register_GeometryParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Geometry = New Param_Geometry
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        RegisterParam(iPar)
      End Sub
#End Region 'geometry_params

#Region "Basic Params"

      Public Sub Register_BooleanParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Boolean = New Param_Boolean
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        RegisterParam(iPar)
      End Sub
      ''' <summary>
      ''' Here the list flag has no default value, so a call with a default value must also state
      ''' whether the input is a list.
      ''' </summary>
      Public Sub Register_BooleanParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, ByVal [Default] As Boolean, ByVal bIsList As Boolean)
        Dim iPar As Param_Boolean = New Param_Boolean
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList

        ' A Boolean is a value type, so a persistent value is always added in this overload.
        iPar.AddPersistentData([Default])
        RegisterParam(iPar)
      End Sub

      Public Sub Register_IntervalParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Interval = New Param_Interval
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        RegisterParam(iPar)
      End Sub

      Public Sub Register_IntervalParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, ByVal [Default] As OnInterval, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Interval = New Param_Interval
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList

        iPar.AddPersistentData([Default])
        RegisterParam(iPar)
      End Sub

      Public Sub Register_2DIntervalParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Interval2D = New Param_Interval2D
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        RegisterParam(iPar)
      End Sub

      Public Sub Register_IntegerParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Integer = New Param_Integer
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        RegisterParam(iPar)
      End Sub
      Public Sub Register_IntegerParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, ByVal [Default] As Int32, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Integer = New Param_Integer
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        ' Integer and Double defaults are value types, so these overloads always add one
        ' persistent value.
        iPar.AddPersistentData([Default])
        RegisterParam(iPar)
      End Sub

      Public Sub Register_DoubleParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Number = New Param_Number
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        RegisterParam(iPar)
      End Sub
      Public Sub Register_DoubleParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, ByVal [Default] As Double, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Number = New Param_Number
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        iPar.AddPersistentData([Default])
        RegisterParam(iPar)
      End Sub

      Public Sub Register_StringParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_String = New Param_String
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        RegisterParam(iPar)
      End Sub
      Public Sub Register_StringParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, ByVal [Default] As String, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_String = New Param_String
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        ' The default string is added as persistent data without a null check.
        iPar.AddPersistentData([Default])
        RegisterParam(iPar)
      End Sub

      Public Sub Register_ScriptParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_ScriptVariable = New Param_ScriptVariable
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        RegisterParam(iPar)
      End Sub

      Public Sub Register_ColourParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Colour = New Param_Colour
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        RegisterParam(iPar)
      End Sub
      Public Sub Register_ColourParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, ByVal [Default] As System.Drawing.Color, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_Colour = New Param_Colour
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        iPar.AddPersistentData([Default])
        RegisterParam(iPar)
      End Sub

      Public Sub Register_GenericParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, Optional ByVal bIsList As Boolean = False)
        Dim iPar As Param_GenericObject = New Param_GenericObject
        FixUpParam(iPar, sName, sAbbreviation, sDescription)

        iPar.IsListParameter = bIsList
        RegisterParam(iPar)
      End Sub
#End Region 'basic_params

    End Class
#End Region

#Region "EH_OutputParamManager"
    ''' <summary>
    ''' Registers outputs; outputs carry no list flag, and every one is added through FixUpParam.
    ''' </summary>
    Protected Class EH_OutputParamManager
      Inherits EH_Component.EH_ParamManager

#Region "class_construction"
      Sub New(ByVal nOwner As EH_Component)
        MyBase.New(nOwner)
      End Sub
#End Region

      Public Overrides ReadOnly Property ParamCount() As Integer
        Get
          Return m_Owner.OutputParams.Count
        End Get
      End Property
      Default Public Overrides ReadOnly Property Param(ByVal index As Integer) As IEH_Param
        Get
          Return m_Owner.OutputParams(index)
        End Get
      End Property

      ''' <summary>
      ''' The one place outputs enter m_OutputParams, so SetData indices follow the order of these
      ''' calls.
      ''' </summary>
      Private Sub RegisterParam(ByVal iParam As IEH_Param)
        m_Owner.m_OutputParams.Add(iParam)
      End Sub

      ''' <summary>
      ''' Registers a caller-built parameter as an output after applying the naming defaults.
      ''' </summary>
      Public Sub RegisterParam(ByVal iParam As IEH_Param, _
                               ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        FixUpParam(iParam, sName, sAbbreviation, sDescription)
        RegisterParam(iParam)
      End Sub

      Public Sub Register_PointParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_Point = New Param_Point
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_VectorParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_Vector = New Param_Vector
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_PlaneParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_Plane = New Param_Plane
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_LineParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_Line = New Param_Line
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_CircleParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_Circle = New Param_Circle
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_ArcParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_Arc = New Param_Arc
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_CurveParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_Curve = New Param_Curve
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_SurfaceParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_Surface = New Param_Surface
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_BRepParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_BRep = New Param_BRep
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_MeshParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_Mesh = New Param_Mesh
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_MeshFaceParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_MeshFace = New Param_MeshFace
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_BoxParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_Box = New Param_Box
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_GeometryParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_Geometry = New Param_Geometry
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub

      Public Sub Register_IntervalParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_Interval = New Param_Interval
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub

      Public Sub Register_2DIntervalParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_Interval2D = New Param_Interval2D
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_BooleanParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_Boolean = New Param_Boolean
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_IntegerParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_Integer = New Param_Integer
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_DoubleParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_Number = New Param_Number
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_StringParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_String = New Param_String
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_ColourParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_Colour = New Param_Colour
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
      Public Sub Register_GenericParam(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
        Dim iPar As Param_GenericObject = New Param_GenericObject
        FixUpParam(iPar, sName, sAbbreviation, sDescription)
        RegisterParam(iPar)
      End Sub
    End Class
#End Region

#Region "EH_IndexList < Class >"

    ''' <summary>
    ''' One set of data-access indices handed to SolveInstance: entry i says which item of input i
    ''' to read; it also carries the typed GetData, GetDataList and SetData helpers.
    ''' </summary>
    Protected Class EH_IndexList
      ''' <summary>
      ''' One entry per input, in input order; -1 marks list inputs and empty item inputs.
      ''' </summary>
      Dim m_I As List(Of Integer)        'Index list
      Dim m_C As EH_Component               'Master

#Region "class_construction"

      Public Sub New(ByVal Master As EH_Component)
        m_I = New List(Of Integer)
        m_C = Master
      End Sub
      ''' <summary>
      ''' Only reserves capacity; Count stays unchanged, so this alone does not make any index
      ''' readable.
      ''' </summary>
      Public Sub Allocate(ByVal Capacity As Integer)
        m_I.Capacity = Capacity
      End Sub
      ''' <summary>
      ''' Appends Capacity copies of Value, so on a new list Count equals Capacity; for example
      ''' Allocate(3, -1) gives (-1, -1, -1).
      ''' </summary>
      Public Sub Allocate(ByVal Capacity As Integer, ByVal Value As Integer)
        Allocate(Capacity)
        For i As Integer = 0 To Capacity - 1
          m_I.Add(Value)
        Next
      End Sub

      ''' <summary>
      ''' Replaces the contents with a copy of Items, so later changes by the iterator to its own
      ''' list do not reach this set.
      ''' </summary>
      Public Sub Allocate(ByVal Items As List(Of Integer))
        m_I.Clear()
        m_I.AddRange(Items)
      End Sub

#End Region

      Default Public Property Index(ByVal i As Integer) As Integer
        Get
          Return m_I(i)
        End Get
        Set(ByVal Value As Integer)
          m_I(i) = Value
        End Set
      End Property
      ReadOnly Property Count() As Integer
        Get
          Return m_I.Count
        End Get
      End Property

      ''' <summary>
      ''' Tries three routes in order: a direct type match, the source's own CastTo, and, when T is
      ''' itself IEH_Goo, a CastFrom on a T instance; the first that succeeds wins.
      ''' </summary>
      Private Function CastData(Of T)(ByVal input As Object, ByRef output As T) As Boolean
        If TypeOf input Is T Then
          output = CType(input, T)
          Return True
        Else
          ' Check native casting function
          Dim src As IEH_Goo = CType(input, IEH_Goo)
          ' The input is treated as IEH_Goo here, so data that is neither T nor IEH_Goo does not
          ' reach the later routes.
          If src.CastTo(Of T)(output) Then
            Return True
          End If

          ' Check native parsing function
          If GetType(IEH_Goo).IsAssignableFrom(GetType(T)) Then

            ' With no preset output a fresh T is created through Activator, which needs a public
            ' parameterless constructor; otherwise the caller's own instance receives the
            ' CastFrom.
            If output Is Nothing Then
              Dim dst As IEH_Goo = CType(Activator.CreateInstance(GetType(T)), IEH_Goo)
              If dst.CastFrom(src) Then
                output = CType(CType(dst, Object), T)
                Return True
              End If
            Else
              ' We need to use manually allocated T
              If CType(CType(output, Object), IEH_Goo).CastFrom(src) Then
                Return True
              End If
            End If

          End If

        End If

        'All casting and parsing failed.
        Return False
      End Function

#Region "set_data"
      ''' <summary>
      ''' Appends Data to the output at Index as volatile data; an index outside the output list
      ''' returns False and adds nothing.
      ''' </summary>
      Public Function SetData(ByVal Index As Integer, ByVal Data As Object) As Boolean
        If Index < 0 Then Return False
        If Index >= m_C.OutputParams.Count Then Return False

        Return m_C.OutputParams(Index).AddVolatileData(Data)
      End Function

      ''' <summary>
      ''' Looks up the output by case-insensitive name; an unknown name returns False.
      ''' </summary>
      Public Function SetData(ByVal Name As String, ByVal Data As Object) As Boolean
        Dim Index As Integer = m_C.IndexOfOutputParams(Name)
        If Index < 0 Then Return False

        Return SetData(Index, Data)
      End Function

#End Region

#Region "get_data"
      ''' <summary>
      ''' Name-based access resolves the input through IndexOfInputParam first; an unknown name
      ''' returns False and leaves Destination unset.
      ''' </summary>
      Public Function GetData(Of T)(ByVal Name As String, <Runtime.InteropServices.Out()> ByRef Destination As T) As Boolean
        Dim Index As Integer = m_C.IndexOfInputParam(Name)
        If Index < 0 Then Return False

        Return GetData(Of T)(Index, Destination)
      End Function
      ''' <summary>
      ''' Reads one item: the input is chosen by Index and the item by this set's stored index for
      ''' that input, then cast to T.
      ''' </summary>
      Public Function GetData(Of T)(ByVal Index As Integer, <Runtime.InteropServices.Out()> ByRef Destination As T) As Boolean
        ' Bounds are checked against this set's entry count, which equals the input count for
        ' every set that Solution_Compute builds.
        If (Index < 0) OrElse (Index >= m_I.Count) Then
          ASSERT_Util.ASSERT(False, "GetData<T>(Int32 Index) Index is out of bounds :" & Index)
          Return False
        End If

        'Quick bailout for multitudes of empty data structures
        If m_C.InputParams(Index).VolatileDataCount = 0 Then Return False

        ' The stored index picks the item; for example with stored values (2, 0), GetData(0, x)
        ' reads item 2 of the first input.
        Dim iDataAccess As Integer = Me.Index(Index)
        Dim iData As Object = m_C.InputParams(Index).VolatileData(iDataAccess)

        ' A null item gives a warning, not an error, and returns False, so SolveInstance can skip
        ' that set.
        If iData Is Nothing Then
          m_C.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, String.Format("Null data encountered in parameter {0} at index {1}", m_C.InputParams(Index).NickName, iDataAccess))
          Return False
        End If

        ' Destination is passed through, so a preset instance can be filled in place by CastFrom.
        If CastData(Of T)(iData, Destination) Then
          Return True
        End If

        ' Every cast route failed; this is reported as an error naming both the source and the
        ' target type.
        m_C.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("Invalid cast: {0} » {1}", iData.GetType.Name, GetType(T).Name))
        Return False
      End Function

      ''' <summary>
      ''' Appends every item of the input to the caller's list, ignoring this set's index; the list
      ''' is not cleared, so items already in it stay.
      ''' </summary>
      Public Function GetDataList(Of T)(ByVal Index As Integer, ByVal List As List(Of T)) As Boolean
        If (Index < 0) OrElse (Index >= m_I.Count) Then
          ASSERT_Util.ASSERT(False, "GetDataList<T>(Int32 Index) Index is out of bounds :" & Index)
          Return False
        End If
        ' The caller must supply a constructed list because the items are appended to it, not
        ' returned.
        If List Is Nothing Then
          ASSERT_Util.ASSERT(False, "Referenced List(Of T) is null, EH_IndexList.GetDataList can only be called with a constructed List(Of T)")
          Return False
        End If

        'Quick bailout for multitudes of empty data structures
        If m_C.InputParams(Index).VolatileDataCount = 0 Then Return False

        ' Only an exact List(Of T) backing store is copied in one step; any other type is walked
        ' item by item below.
        If m_C.m_InputParams(Index).VolatileData.GetType.Equals(GetType(List(Of T))) Then
          'Backing store is the proper type, simply copy it over.
          List.AddRange(CType(m_C.m_InputParams(Index).VolatileData, List(Of T)))
        Else
          'Backing store is *not* the proper type, so we need to perform some delicate casting to get to the 
          'object and from there we need to determine the final type.
          List.Capacity = List.Count + m_C.InputParams(Index).VolatileDataCount

          ' Capacity was raised by the item count beforehand so the appends below do not
          ' reallocate.
          For Each raw As Object In m_C.InputParams(Index).VolatileData

            ' Null entries are skipped with a warning and failed casts with an error, so one bad
            ' item does not stop the rest from being read.
            If raw IsNot Nothing Then
              'Object access + inorder casting, parsing etc.
              Dim obj As T = Nothing
              If CastData(Of T)(raw, obj) Then
                List.Add(obj)
              Else
                'Casting has failed in every possible way, type 3 failure
                m_C.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("Invalid cast: {0} » {1}", raw.GetType.Name, GetType(T).Name))
              End If
            Else
              'Null reference in backing store, type 2 failure
              m_C.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, String.Format("Null data encountered in parameter {0}", m_C.InputParams(Index).NickName))
            End If

          Next

        End If
        ' Extra capacity is released even though the caller owns the list.
        List.TrimExcess()

        ' True whenever the list holds anything, including items the caller put there before the
        ' call.
        Return List.Count > 0
      End Function

#End Region

    End Class ' class_indexlist '
#End Region

#Region "EH_IndexIterator"

    ''' <summary>
    ''' Steps through combinations of input item indices for non-list inputs under the
    ''' DataComparison mode cached at construction; Solution_Compute asks for the next combination
    ''' until it gets Failure.
    ''' </summary>
    Protected Class EH_IndexIterator

#Region "fields"
      Protected m_Parent As EH_Component
      ''' <summary>
      ''' Copied once in the constructor so a mode change during a solution does not affect the
      ''' iteration already under way.
      ''' </summary>
      Protected m_CompType As EH_DataComparison

      ''' <summary>
      ''' Current item index per input; after the first Increment list inputs and empty item inputs
      ''' hold -1.
      ''' </summary>
      Protected m_Index As New List(Of Int32)
      ''' <summary>
      ''' Highest valid item index per input: count minus one for item inputs, -1 for lists, and
      ''' also -1 for item inputs with no data.
      ''' </summary>
      Protected m_Max As New List(Of Int32)
      ''' <summary>
      ''' True for list inputs, which are never advanced and always read as whole lists.
      ''' </summary>
      Protected m_List As New List(Of Boolean)
      ''' <summary>
      ''' Number of non-list inputs; LongestList stops once every one of them has run past its end.
      ''' </summary>
      Protected m_ChunkCount As Int32 = 0
      Protected m_ListCount As Int32 = 0
#End Region

#Region "class_construction"

      ''' <summary>
      ''' Must be built after collection, since it reads each item input's volatile data count at
      ''' construction to set its limit.
      ''' </summary>
      Public Sub New(ByVal Parent As EH_Component)
        m_Parent = Parent
        ' Cache the ComparisonType for the duration of the iteration
        m_CompType = Parent.DataComparison

        ' Allocate memory
        m_Index.Capacity = Parent.InputParams.Count    ' Int32
        m_Max.Capacity = Parent.InputParams.Count      ' Int32
        m_List.Capacity = Parent.InputParams.Count     ' Boolean

        For i As Int32 = 0 To Parent.InputParams.Count - 1
          ' Int32.MinValue marks "not yet started", which Increment checks on its first call.
          m_Index.Add(Int32.MinValue) ' All indeces start at baseline
          If Parent.InputParams(i).IsListParameter Then ' LIST
            ' Unknwon number of chunks. Subtract a single item.
            m_Max.Add(-1)
            m_List.Add(True)
            m_ListCount += 1
          Else ' ITEM/CHUNK
            ' Known number of chunks. No subtraction required.
            m_Max.Add(Parent.InputParams(i).VolatileData.Count - 1)
            m_List.Add(False)
            m_ChunkCount += 1
          End If

        Next
      End Sub

#End Region

#Region "methods"

      ' *DataAcces* = ZeroBased; index into list. -1 for none
      Function IndexList() As EH_IndexList
        ' Returns a copy of the current indices, so the iterator can move on while SolveInstance
        ' uses this set.
        Dim lRet As New EH_IndexList(m_Parent)
        lRet.Allocate(m_Index)
        Return lRet
      End Function

      ''' <summary>
      ''' The first call sets the starting combination and always returns Success; later calls move
      ''' on under the cached comparison mode.
      ''' </summary>
      Public Function Increment() As EH_IncrementResult
        Dim lRetVal As EH_IncrementResult
        ' Checking index 0 suffices because the first call sets every entry at once; the iterator
        ' is only built when there is at least one input.
        If m_Index(0) = Int32.MinValue Then
          ' LEGACY: When index Is negative...
          ' NEW: When *not* list & index Is negative...
          ' NEW: When *not* list & max Is negative...
          '  Then we ignore the datastream
          ' NEW: When *not* list & max Is smaller than zero...
          ' NEW: When *not* list & index Is smaller than zero...

          For i As Int32 = 0 To m_Index.Count - 1
            ' Min(0, max) starts an item input with data at 0 and a list or empty input at -1; for
            ' example limits (3, -1) start as (0, -1).
            m_Index(i) = System.Math.Min(0, m_Max(i))
          Next

          Return EH_IncrementResult.Success

        End If

        ' Initialization complete. Use a different method
        ' for each different iteration process.
        Select Case m_CompType
          ' Each mode advances the indices its own way; ShortestList and LongestList share
          ' Increment_All and differ only in how many wrapped inputs they allow.
          Case EH_DataComparison.ShortestList
            Return Increment_ShortestList()
          Case EH_DataComparison.LongestList
            Return Increment_LongestList()
          Case EH_DataComparison.CrossReference
            Return Increment_CrossReference(0)
        End Select

        Return lRetVal
      End Function

      ' Shortest List Comparison
      '   Limits iteration to size of smallest List
      '   Data Trees and Data Items are reset when over iteration
      Protected Function Increment_ShortestList() As EH_IncrementResult
        ' Success only if no item input ran past its end; with limits (2, 1), from 3 and 2 items,
        ' the sets are (0,0) and (1,1), then the second input wraps and iteration stops after two
        ' solves.
        If Increment_All() = 0 Then Return EH_IncrementResult.Success
        Return EH_IncrementResult.Failure
      End Function

      ' LongestList Comparison
      Protected Function Increment_LongestList() As EH_IncrementResult
        ' Success while at least one item input still has items left; with limits (2, 1) the sets
        ' are (0,0), (1,1), (2,1), and the next step wraps both inputs, which equals m_ChunkCount
        ' and ends the run after three solves.
        If Increment_All() < m_ChunkCount Then Return EH_IncrementResult.Success
        Return EH_IncrementResult.Failure
      End Function

      ''' <summary>
      ''' Advances every item input by one, holds an exhausted input at its last item, and returns
      ''' how many inputs were past their end or empty.
      ''' </summary>
      Protected Function Increment_All() As Int32
        Dim iResetCount As Int32 = 0

        For i As Int32 = 0 To m_Index.Count - 1
          ' List inputs stay at -1 and never add to the wrap count, so they do not shorten or
          ' lengthen the iteration.
          If m_List(i) Then ' Item List or Data Tree
            m_Index(i) = -1
          Else
            ' Item or Chunk
            If m_Max(i) < 0 Then
              ' An empty item input counts as wrapped on every step, so under ShortestList it
              ' stops iteration after the first set.
              m_Index(i) = -1
              iResetCount += 1
            Else
              m_Index(i) += 1
              ' Holding at the last index is what lets shorter inputs repeat their final item
              ' under LongestList.
              If m_Index(i) > m_Max(i) Then
                iResetCount += 1
                m_Index(i) = m_Max(i)
              End If
            End If
          End If
        Next

        Return iResetCount
      End Function

      ' CrossReference Comparison
      '   Cross-references all data
      Protected Function Increment_CrossReference(ByVal layer As Int32) As EH_IncrementResult
        ' Moves through the combinations like an odometer, input 0 changing fastest; running past
        ' the last input means every combination has been produced.
        If layer >= m_Index.Count Then Return EH_IncrementResult.Failure

        ' Lists and empty item inputs have a negative limit and are skipped, so they do not
        ' multiply the number of combinations.
        If m_Max(layer) < 0 Then
          Return Increment_CrossReference(layer + 1)
        End If

        m_Index(layer) += 1
        ' On wrap this input goes back to 0 and the next input moves forward; limits (1, 2) give
        ' (0,0), (1,0), (0,1), (1,1), (0,2), (1,2), six sets in all.
        If m_Index(layer) > m_Max(layer) Then
          m_Index(layer) = 0
          Return Increment_CrossReference(layer + 1)
        End If
        Return EH_IncrementResult.Success
      End Function

#End Region

    End Class
#End Region

    ''' <summary>
    ''' Result of one iterator step: Success means a new index set is ready, Failure means iteration
    ''' is over.
    ''' </summary>
    Protected Enum EH_IncrementResult
      Success
      Failure
    End Enum
  End Class
End Namespace
