' Hosts user-written .NET script code inside a canvas component, and is meant to be completed by
' derived classes that supply the language-specific default code, type hints, source generation
' and compilation. Script text and extra references live in m_script. CreateType turns them into
' source through CreateSource and compiles it with CompileSource. It then caches the type named
' Script_Runtime_Instance and one instance of it. SolveInstance collects input values and passes
' them, with the output parameters, to that instance's RunScript. Editing, parameter changes and
' file reading set m_assembly_expired, so the next solution recompiles.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.CodeDom.Compiler
Imports System.IO

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Attributes
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Plugin

Imports RMA.OpenNURBS

Imports QWhale.Editor
Imports QWhale.Syntax

Namespace ScriptComponents
    ''' <summary>
    ''' This class serves as the basis for all .NET style script components, but is not meant to be 
    ''' instantiable.
    ''' </summary>
    Public MustInherit Class Component_DotNET_GenericScript : Inherits EH_Component

        ''' <summary>
        ''' Holds the user's script body, the additional code block and the list of extra assembly
        ''' paths; all of these feed CreateSource, the editor and serialization.
        ''' </summary>
        Protected m_script As Script_UserData
        ''' <summary>
        ''' Cached instance of the compiled script type, created lazily in SolveInstance and cleared
        ''' whenever CreateType recompiles, so it is reused across all iterations of a solution.
        ''' </summary>
        Protected m_prevobj As IEH_ScriptInstance = Nothing
        ''' <summary>
        ''' Compiled Script_Runtime_Instance type from the latest successful compile, or Nothing
        ''' after a failure or when there is no code.
        ''' </summary>
        Protected m_prevtype As Type = Nothing
        ''' <summary>
        ''' Starts True so the first solution compiles; set True by any change that alters generated
        ''' source and reset to False by CreateType before it compiles.
        ''' </summary>
        Protected m_assembly_expired As Boolean = True

#Region "Construction"
        ''' <summary>
        ''' Placeholder script text; SolveInstance, InstanceDescription and the export menu treat a
        ''' script equal to it as having no code.
        ''' </summary>
        Protected MustOverride ReadOnly Property DefaultCode() As String
        Protected MustOverride ReadOnly Property LocalTypeHints() As String

        ''' <summary>
        ''' Must return results whose CompiledAssembly contains a type named
        ''' Script_Runtime_Instance, since CreateType looks it up by that exact name.
        ''' </summary>
        Protected MustOverride Function CompileSource(ByVal source As String) As CompilerResults
        Protected MustOverride Function CreateSource(ByVal code As Script_UserData) As String

        ' Source code file dialog related properties.
        Protected MustOverride ReadOnly Property SourceCodeFileFilter() As String
        Protected MustOverride ReadOnly Property SourceCodeDialogTitle() As String
        Protected MustOverride ReadOnly Property SourceCodeProductName() As String
#End Region

        ''' <summary>
        ''' Places the component under the Logic category, Script subcategory, and starts with the
        ''' placeholder code and an empty additional block.
        ''' </summary>
        Protected Sub New(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
            MyBase.New(sName, sAbbreviation, sDescription, "Logic", "Script")

            Me.m_script = New Script_UserData()
            Me.m_script.m_code_script = DefaultCode()
            Me.m_script.m_code_add = String.Empty
        End Sub

        ''' <summary>
        ''' Builds the default x and y inputs; passing Nothing for outputs leaves the output list
        ''' untouched.
        ''' </summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            Dim _in As New List(Of String) : _in.Add("x") : _in.Add("y")
            Me.CreateArgumentParams(_in, Nothing)
        End Sub

        ''' <summary>
        ''' The string stream parameter is registered first, so it sits at output index 0. Every
        ''' script output, and every index shift in this class, starts at 1.
        ''' </summary>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_StringParam("Output", "out", "Print, Reflect and Error streams")

            Dim _out As New List(Of String) : _out.Add("A")
            CreateArgumentParams(Nothing, _out)
        End Sub

        ''' <summary>
        ''' Override the instance description property tag.
        ''' </summary>
        Public Overrides ReadOnly Property InstanceDescription() As String
            Get
                ' Shows the hint only for placeholder or empty code; returning Nothing otherwise
                ' leaves the base behaviour.
                If Me.m_script.m_code_script = Me.DefaultCode OrElse String.IsNullOrEmpty(Me.m_script.m_code_script) Then
                    Return "No script code. Double click the component to add script source."
                End If

                Return Nothing
            End Get
        End Property

        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            ' Placeholder code is not compiled. Setting the expired flag makes sure that real code
            ' entered later is compiled fresh.
            If Me.m_script.m_code_script = Me.DefaultCode Then
                MyBase.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "No code supplied")
                Me.m_assembly_expired = True
                Return
            End If

            If String.IsNullOrEmpty(Me.m_script.m_code_script) Then
                MyBase.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "No code supplied")
                Me.m_assembly_expired = True
                Return
            End If

            ' CreateType returns at once when nothing expired, so compilation happens at most once
            ' per change rather than once per iteration.
            If Me.CreateType(Me.m_script) = False Then Return
            ' A True result with no type happens when both code blocks are empty; the solve then
            ' ends quietly.
            If Me.m_prevtype Is Nothing Then Return

            If Me.m_prevobj Is Nothing Then
                Dim o_instance As Object = Activator.CreateInstance(Me.m_prevtype)
                If o_instance Is Nothing Then
                    Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Script instance is a null reference")
                    Return
                End If

                Me.m_prevobj = o_instance
            End If

            ' Values are gathered in input-parameter order, so the script receives them
            ' positionally: index i of this list matches input i.
            Dim _inputs As List(Of Object) = New List(Of Object)(Me.m_InputParams.Count)
            For i As Integer = 0 To Me.InputParams.Count - 1
                ' List inputs are unwrapped into a List(Of Object) of raw values. Item inputs pass
                ' one raw value, and a missing item passes Nothing.
                If Me.m_InputParams(i).IsListParameter = True Then
                    ' Dealing with lists.
                    Dim in_Array As List(Of EH_ScriptVariable) = New List(Of EH_ScriptVariable)
                    Call iData.GetDataList(Of EH_ScriptVariable)(i, in_Array)
                    If in_Array Is Nothing Then
                        _inputs.Add(Nothing)
                    Else
                        Dim o_array As New List(Of Object)
                        For Each val As EH_ScriptVariable In in_Array
                            o_array.Add(val.Value)
                        Next

                        _inputs.Add(o_array)
                    End If
                Else
                    ' Dealing with items.
                    Dim in_value As EH_ScriptVariable = Nothing
                    Call iData.GetData(Of EH_ScriptVariable)(i, in_value)
                    If in_value Is Nothing Then
                        _inputs.Add(Nothing)
                    Else
                        _inputs.Add(in_value.Value)
                    End If
                End If
            Next

            ' The instance writes its results straight into the output parameters, including
            ' stream index 0.
            Me.m_prevobj.RunScript(_inputs, Me.m_OutputParams)
        End Sub

        ''' <summary>
        ''' Removes inputs and/or the script outputs while keeping the stream output at index 0.
        ''' </summary>
        Protected Function DestroyArgumentParams(ByVal destroy_input As Boolean, ByVal destroy_output As Boolean) As Boolean
            If destroy_input = True Then
                ' The VB For bound is evaluated once, and each removal shifts the list down, so
                ' always removing index 0 clears it; with three inputs, index 0 is removed three
                ' times.
                For i As Integer = 0 To Me.m_InputParams.Count - 1
                    Me.DestroyInputArgument(0)
                Next
            End If

            ' Same pattern starting at index 1; with outputs out, A and B, index 1 is removed
            ' twice, leaving only out.
            If destroy_output = True AndAlso Me.m_OutputParams.Count > 1 Then
                For i As Integer = 1 To Me.m_OutputParams.Count - 1
                    Me.DestroyOutputArgument(1)
                Next
            End If

            MyBase.OnParametersChanged()

            Return True
        End Function

        ''' <summary>
        ''' Replaces the whole input and/or output set with the given names. Nothing leaves that
        ''' side alone, while an empty list removes every parameter on that side.
        ''' </summary>
        Protected Function CreateArgumentParams(ByVal [in] As List(Of String), ByVal [out] As List(Of String)) As Boolean
            Me.DestroyArgumentParams([in] IsNot Nothing, [out] IsNot Nothing)

            If [in] IsNot Nothing Then
                For Each name As String In [in]
                    ' Int32.MaxValue is clamped to the current count inside CreateInputArgument,
                    ' so each name is appended in list order.
                    Me.CreateInputArgument(Int32.MaxValue, name)
                Next
            End If

            If [out] IsNot Nothing Then
                For Each name As String In [out]
                    Me.CreateOutputArgument(Int32.MaxValue, name)
                Next
            End If

            MyBase.OnParametersChanged()

            Return True
        End Function

        ''' <summary>
        ''' Detaching OnParamEvent and severing wires before removal keeps a removed parameter from
        ''' expiring the assembly and leaves no dangling connections.
        ''' </summary>
        Protected Function DestroyInputArgument(ByVal index As Integer) As Boolean
            ASSERT_Util.ASSERT(index >= 0, "Parameter index too low.")
            ASSERT_Util.ASSERT(index < Me.m_InputParams.Count, "Parameter index too high.")

            RemoveHandler Me.InputParams(index).ParamEvent, AddressOf OnParamEvent
            Me.m_InputParams(index).SeverAllConnections()
            Me.m_InputParams.RemoveAt(index)

            MyBase.OnParametersChanged()

            Return True
        End Function

        ''' <summary>
        ''' Indices beyond the end are clamped, so the new input is appended. Inputs start optional,
        ''' single-item and showing the subclass's type hints.
        ''' </summary>
        Protected Function CreateInputArgument(ByVal index As Integer, ByVal name As String) As Boolean
            ASSERT_Util.ASSERT(index >= 0, "Parameter index too low.")
            index = Math.Min(index, Me.m_InputParams.Count)

            Dim currentParam As Param_ScriptVariable = New Param_ScriptVariable()
            currentParam.Name = "Variable " & name
            currentParam.NickName = name
            currentParam.Abbreviation = name
            currentParam.OptionalParameter = True
            currentParam.IsListParameter = False
            currentParam.ShowHints = True
            currentParam.Hints = Me.LocalTypeHints

            ' Linked attributes tie the parameter's drawing to the component's attributes.
            currentParam.Attributes = New EH_LinkedParamAttributes(currentParam, Me.Attributes)

            ' Subscribing lets hint or list-mode changes on this input mark the compiled type
            ' stale.
            AddHandler currentParam.ParamEvent, AddressOf OnParamEvent

            Me.m_InputParams.Insert(index, currentParam)

            MyBase.OnParametersChanged()

            Return True
        End Function

        Protected Function DestroyOutputArgument(ByVal index As Integer) As Boolean
            ' Index 0 is the stream output and must never be removed, hence the lower bound of 1.
            ASSERT_Util.ASSERT(index > 0, "Parameter index too low.")
            ASSERT_Util.ASSERT(index < Me.m_OutputParams.Count, "Parameter index too high.")

            Me.m_OutputParams(index).SeverAllConnections()
            Me.m_OutputParams.RemoveAt(index)

            MyBase.OnParametersChanged()

            Return True
        End Function

        ''' <summary>
        ''' Output values are generic objects, so the script can return any type. The index is
        ''' clamped to append at the end.
        ''' </summary>
        Protected Function CreateOutputArgument(ByVal index As Integer, ByVal name As String) As Boolean
            ASSERT_Util.ASSERT(index > 1, "Parameter index too low.")
            index = Math.Min(index, Me.m_OutputParams.Count)

            Dim currentParam As Param_GenericObject = New Param_GenericObject()
            currentParam.Name = "Result " & name
            currentParam.NickName = name
            currentParam.Abbreviation = name
            currentParam.IsListParameter = False

            currentParam.Attributes = New EH_LinkedParamAttributes(currentParam, Me.Attributes)

            Me.m_OutputParams.Insert(index, currentParam)

            MyBase.OnParametersChanged()

            Return True
        End Function

        ''' <summary>
        ''' Hint and list-mode changes alter how inputs are handed to the script, so the compiled
        ''' type is marked stale and the event is marked handled. The solution is not expired here;
        ''' MenuClosed does that once the menu closes.
        ''' </summary>
        Protected Sub OnParamEvent(ByVal sender As IEH_Param, ByVal e As Grasshopper.Kernel.EH_ParamEventArgs)
            Select Case e.Code
                Case "hint_changed", "list_changed"
                    Me.m_assembly_expired = True
                    e.Handled = True

                Case Else
                    Exit Sub
            End Select
        End Sub

        ''' <summary>
        ''' Dynamically compile the type from source code.
        ''' </summary>
        Protected Function CreateType(ByVal s_code As Script_UserData) As Boolean
            ' A False flag means the cached type is still current, so it is reported as success
            ' without compiling.
            If Not Me.m_assembly_expired Then Return True

            ' The old type and instance are dropped before compiling, so a failed compile never
            ' leaves a stale instance for SolveInstance to run.
            Me.m_prevtype = Nothing
            Me.m_prevobj = Nothing

            ' Cleared before compiling, so a failing script is not recompiled on every solution;
            ' only a new change sets the flag again.
            Me.m_assembly_expired = False

            ' Empty script and additional code count as success with no type, which SolveInstance
            ' treats as nothing to run.
            If String.IsNullOrEmpty(s_code.m_code_script) AndAlso String.IsNullOrEmpty(s_code.m_code_add) Then Return True

            Dim source As String = Me.CreateSource(s_code)
            Dim results As CompilerResults = Me.CompileSource(source)

            ' Each compiler message is split into lines. Each line becomes a runtime message on
            ' the component and a prefixed entry in the stream output, so the user sees it both on
            ' the canvas and downstream.
            If results.Errors.Count > 0 Then
                For Each [error] As CompilerError In results.Errors
                    Dim lines As List(Of String) = ScriptEditor.EditorCodeLines.StringSplit(vbNewLine, [error].ErrorText)

                    Dim level As EH_RuntimeMessageLevel = EH_RuntimeMessageLevel.Error
                    Dim message As String = "Error: {0}"
                    If [error].IsWarning Then
                        level = EH_RuntimeMessageLevel.Warning
                        message = "Warning: {0}"
                    End If

                    For Each line As String In lines
                        Me.AddRuntimeMessage(level, line)
                        Me.m_OutputParams(0).AddVolatileData(String.Format(message, line))
                    Next
                Next
            End If

            ' Only real errors stop the run; warnings are reported above but compilation still
            ' counts as successful.
            If results.Errors.HasErrors = True Then
                Me.m_prevtype = Nothing
                Me.m_prevobj = Nothing
                Return False
            End If

            Dim script_assembly As System.Reflection.Assembly = results.CompiledAssembly
            If script_assembly Is Nothing Then
                Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Assembly could not be compiled")
                Me.m_prevtype = Nothing
                Me.m_prevobj = Nothing
                Return False
            End If

            ' The type is found by this fixed name, so CreateSource in every subclass must emit a
            ' class called Script_Runtime_Instance.
            Me.m_prevtype = script_assembly.GetType("Script_Runtime_Instance")
            If Me.m_prevtype Is Nothing Then
                Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Custom type could not be found in assembly")
                Me.m_prevtype = Nothing
                Me.m_prevobj = Nothing
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Builds compile options for an in-memory library with warnings reported but not promoted
        ''' to errors. Derived CompileSource implementations can use this.
        ''' </summary>
        Protected Function CompilerParams() As CompilerParameters
            Dim options As New CompilerParameters()
            options.GenerateExecutable = False
            options.GenerateInMemory = True
            options.IncludeDebugInformation = False
            options.TreatWarningsAsErrors = False
            options.WarningLevel = 4

            ' Add some basic references.
            options.ReferencedAssemblies.Add(GetType(EH_GrasshopperPlugin).Assembly.Location)
            options.ReferencedAssemblies.Add(GetType(GH_IO.GH_ISerializable).Assembly.Location)
            options.ReferencedAssemblies.Add(GetType(RMA.OpenNURBS.IOn).Assembly.Location)
            options.ReferencedAssemblies.Add(GetType(System.ConsoleKey).Assembly.Location)
            options.ReferencedAssemblies.Add(GetType(System.IO.DriveType).Assembly.Location)
            options.ReferencedAssemblies.Add(GetType(System.Xml.ConformanceLevel).Assembly.Location)
            options.ReferencedAssemblies.Add(GetType(System.Data.ConflictOption).Assembly.Location)
            options.ReferencedAssemblies.Add(GetType(System.Drawing.KnownColor).Assembly.Location)
            options.ReferencedAssemblies.Add(GetType(System.Reflection.MemberTypes).Assembly.Location)
            options.ReferencedAssemblies.Add(GetType(System.Collections.ArrayList).Assembly.Location)
            options.ReferencedAssemblies.Add(GetType(System.Collections.Generic.KeyNotFoundException).Assembly.Location)
            options.ReferencedAssemblies.Add(GetType(System.Windows.Forms.Appearance).Assembly.Location)
            options.ReferencedAssemblies.Add(GetType(Microsoft.VisualBasic.AppWinStyle).Assembly.Location)

            ' Do we perhaps have to add other assembly references?
            For Each path As String In Me.m_script.m_ref_assemblies
                Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFile(path)
                options.ReferencedAssemblies.Add(path)
            Next

            Return options
        End Function

        Protected Overrides Sub Menu_AppendCustomComponentItems(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
            ' The bold first item marks source editing as the main action, the same one a double
            ' click starts.
            Dim editorBold As ToolStripMenuItem = EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Edit Source…", AddressOf Me.Menu_EditClicked, Nothing, Nothing, True, False)
            editorBold.Font = New Font(editorBold.Font, FontStyle.Bold)

            ' Export is enabled only when there is non-placeholder code to write out.
            EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Export Source…", AddressOf Me.Menu_SourceCodeClicked, Nothing, Nothing, If(String.IsNullOrEmpty(m_script.m_code_script) OrElse m_script.m_code_script = DefaultCode, 0, 1), False)

            EH_DefinitionObject.Menu_AppendSeparator(iMenu)

            Dim itemInputs As ToolStripMenuItem = EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Input parameters", Nothing, Nothing, Nothing, True, False)
            Dim itemOutputs As ToolStripMenuItem = EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Output parameters", Nothing, Nothing, Nothing, True, False)

            ' Both submenus are rebuilt from the current parameters each time the menu opens.
            Me.Menu_AppendInputManager(itemInputs)
            Me.Menu_AppendOutputManager(itemOutputs)

            ' Parameter edits in the menu only set the expired flag, so the solution is expired
            ' once when the menu closes.
            AddHandler iMenu.Closed, AddressOf MenuClosed
        End Sub

        Private Sub MenuClosed(sender As Object, e As ToolStripDropDownClosedEventArgs)
            ' Only recomputes if something in the menu actually invalidated the compiled type.
            If Me.m_assembly_expired Then Call MyBase.OnSolutionExpired(True)
        End Sub

#Region "Parameter Management"
        ''' <summary>
        ''' All inputs are handed to the menu manager, so its indices match input indices directly.
        ''' </summary>
        Private Sub Menu_AppendInputManager(ByVal item As ToolStripMenuItem)
            item.DropDown.Items.Clear()
            Dim list As New List(Of IEH_Param)
            For i As Integer = 0 To Me.m_InputParams.Count - 1
                list.Add(Me.m_InputParams(i))
            Next

            Dim manager As New EH_ParamMenuManager()
            manager.SetParams(list)

            ' The manager builds parameters through the constructor handler and reports create,
            ' rename and delete through the others, which keep the component in step.
            AddHandler manager.ParamConstructor, AddressOf Me.Menu_InputParamConstructor
            AddHandler manager.ParamCreated, AddressOf Me.Menu_InputParamCreated
            AddHandler manager.ParamRenamed, AddressOf Me.Menu_InputParamRenamed
            AddHandler manager.ParamDeleted, AddressOf Me.Menu_InputParamDeleted

            EH_DefinitionObject.Menu_AppendGenericCustomItem(item.DropDown, manager, True, 200, True)
        End Sub

        ''' <summary>
        ''' Mirrors CreateInputArgument, so inputs added from the menu behave like those built in
        ''' code, including the OnParamEvent subscription.
        ''' </summary>
        Private Sub Menu_InputParamConstructor(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamConstructorEventArgs)
            Dim newParam As Param_ScriptVariable = New Param_ScriptVariable()
            newParam.Name = "Variable " & e.m_name
            newParam.Abbreviation = e.m_name
            newParam.NickName = e.m_name
            newParam.OptionalParameter = True
            newParam.IsListParameter = False
            newParam.ShowHints = True
            newParam.Hints = Me.LocalTypeHints

            newParam.Attributes = New EH_LinkedParamAttributes(newParam, Me.Attributes)

            AddHandler newParam.ParamEvent, AddressOf Me.OnParamEvent

            e.m_param = newParam
        End Sub

        Private Sub Menu_InputParamCreated(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamEventArgs)
            Me.m_assembly_expired = True
            ' Menu index equals input index, so the new parameter goes exactly where the user
            ' placed it.
            Me.m_InputParams.Insert(e.Index, e.Item.Param)

            MyBase.OnParametersChanged()

            EH_InstanceServer.RegenCanvas()
        End Sub

        Private Sub Menu_InputParamRenamed(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamEventArgs)
            Me.m_assembly_expired = True
            ' A nickname change resizes the component, so layout is redone, and the compiled type
            ' is marked stale.
            Me.Attributes.PerformLayout()

            EH_InstanceServer.RegenCanvas()
        End Sub

        Private Sub Menu_InputParamDeleted(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamEventArgs)
            Me.m_assembly_expired = True
            ' DestroyInputArgument also unsubscribes OnParamEvent and severs wires before removing
            ' the input.
            Me.DestroyInputArgument(e.Index)

            EH_InstanceServer.RegenCanvas()
        End Sub

        Private Sub Menu_AppendOutputManager(ByVal item As ToolStripMenuItem)
            item.DropDown.Items.Clear()

            Dim list As New List(Of IEH_Param)
            ' Starts at 1 so the stream output cannot be renamed or deleted from the menu. Menu
            ' index k therefore refers to output k + 1.
            For i As Integer = 1 To Me.m_OutputParams.Count - 1
                list.Add(Me.m_OutputParams(i))
            Next

            Dim manager As New EH_ParamMenuManager()
            manager.SetParams(list)

            AddHandler manager.ParamConstructor, AddressOf Me.Menu_OutputParamConstructor
            AddHandler manager.ParamCreated, AddressOf Me.Menu_OutputParamCreated
            AddHandler manager.ParamRenamed, AddressOf Me.Menu_OutputParamRenamed
            AddHandler manager.ParamDeleted, AddressOf Me.Menu_OutputParamDeleted

            EH_DefinitionObject.Menu_AppendGenericCustomItem(item.DropDown, manager, True, 200, True)
        End Sub

        ''' <summary>
        ''' Menu-created outputs are generic object parameters, like those from
        ''' CreateOutputArgument.
        ''' </summary>
        Private Sub Menu_OutputParamConstructor(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamConstructorEventArgs)
            Dim newParam As Param_GenericObject = New Param_GenericObject()
            newParam.Name = "Result " & e.m_name
            newParam.Abbreviation = e.m_name
            newParam.NickName = e.m_name

            newParam.Attributes = New EH_LinkedParamAttributes(newParam, Me.Attributes)

            e.m_param = newParam
        End Sub

        Private Sub Menu_OutputParamCreated(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamEventArgs)
            Me.m_assembly_expired = True
            ' The +1 maps the manager's index past the stream output; menu index 0 lands at output
            ' index 1.
            Me.m_OutputParams.Insert(e.Index + 1, e.Item.Param)

            MyBase.OnParametersChanged()

            EH_InstanceServer.RegenCanvas()
        End Sub

        Private Sub Menu_OutputParamRenamed(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamEventArgs)
            Me.m_assembly_expired = True
            Me.Attributes.PerformLayout()

            EH_InstanceServer.RegenCanvas()
        End Sub

        Private Sub Menu_OutputParamDeleted(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamEventArgs)
            Me.m_assembly_expired = True
            ' Same +1 offset as creation; menu index 0 removes output 1, never the stream output.
            Me.DestroyOutputArgument(e.Index + 1)

            EH_InstanceServer.RegenCanvas()
        End Sub
#End Region

        ''' <summary>
        ''' Reference paths are replaced only when the dialog is confirmed and the set really
        ''' changed; then the type is recompiled and the solution rerun.
        ''' </summary>
        Private Sub Menu_RefAssembliesClicked(ByVal sender As Object, ByVal e As EventArgs)
            Dim r_assembly As ReferencedAssemblyBrowser = New ReferencedAssemblyBrowser()
            r_assembly.Assemblies = Me.m_script.m_ref_assemblies
            Dim result As DialogResult = r_assembly.ShowDialog()
            If result = DialogResult.OK AndAlso r_assembly.AssemblySetChanged = True Then
                Me.m_script.m_ref_assemblies = r_assembly.Assemblies
                Me.m_assembly_expired = True
                Me.OnSolutionExpired(True)
            End If
        End Sub

        ''' <summary>
        ''' Exports the full generated source from CreateSource, not just the user's script body.
        ''' </summary>
        Private Sub Menu_SourceCodeClicked(ByVal sender As Object, ByVal e As EventArgs)
            If String.IsNullOrEmpty(m_script.m_code_script) Then
                MsgBox("no code available", MsgBoxStyle.Information, "Source code error")
                Exit Sub
            End If

            Dim code As String = Me.CreateSource(m_script)

            Dim saver As SaveFileDialog = New SaveFileDialog()
            saver.Title = Me.SourceCodeDialogTitle
            saver.Filter = Me.SourceCodeFileFilter
            ' A write failure is caught and reported on the Rhino command line instead of being
            ' raised to the canvas.
            If saver.ShowDialog() = DialogResult.OK Then
                Try
                    Using stream As StreamWriter = New StreamWriter(saver.FileName)
                        stream.Write(code)
                    End Using

                    RMA.Rhino.RhUtil.RhinoApp.Print(Me.SourceCodeProductName & " code written to: " & saver.FileName & vbNewLine)
                Catch ex As System.Exception
                    RMA.Rhino.RhUtil.RhinoApp.Print(Me.SourceCodeProductName & " code could not be written..." & vbNewLine)
                End Try
            End If
            saver.Dispose()
        End Sub

        Private Sub Menu_EditClicked(ByVal sender As Object, ByVal e As EventArgs)
            Me.DisplaySourceEditor()
        End Sub

        ''' <summary>
        ''' Opens the editor, then lets the base class produce the canvas response.
        ''' </summary>
        Public Overrides Function RespondToMouseDoubleClick(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
            Me.DisplaySourceEditor()

            Return MyBase.RespondToMouseDoubleClick(sender, e)
        End Function

#Region "Code Editor"
        ''' <summary>
        ''' Subclasses override these four to show read-only code around the editable blocks; the
        ''' defaults add nothing.
        ''' </summary>
        Protected Overridable Function ScriptHeader() As String
            Return String.Empty
        End Function

        Protected Overridable Function ScriptFooter() As String
            Return String.Empty
        End Function

        Protected Overridable Function AdditionalHeader() As String
            Return String.Empty
        End Function

        Protected Overridable Function AdditionalFooter() As String
            Return String.Empty
        End Function

        ''' <summary>
        ''' The default of None means SetCursor attaches no language cursor and the editor uses no
        ''' specific lexer.
        ''' </summary>
        Protected Overridable ReadOnly Property EditorLexer() As ScriptEditor.ScriptLanguage
            Get
                Return ScriptEditor.ScriptLanguage.None
            End Get
        End Property

        ''' <summary>
        ''' True shows a language cursor while the editor loads; False resets the canvas cursor.
        ''' With no active canvas it does nothing.
        ''' </summary>
        Protected Sub SetCursor(ByVal activate As Boolean)
            If Grasshopper.Plugin.EH_InstanceServer.ActiveCanvas Is Nothing Then
                Exit Sub
            End If

            If activate = False Then
                Grasshopper.Plugin.EH_InstanceServer.CursorServer.ResetCursor(Grasshopper.Plugin.EH_InstanceServer.ActiveCanvas)
                Exit Sub
            End If

            ' A Static local in an instance method keeps its value per component instance. So the
            ' language cursor and short wait happen only on that instance's first activation;
            ' later calls return without changing the cursor.
            Static fresh As Boolean = True
            If fresh = True Then
                If Me.EditorLexer = ScriptEditor.ScriptLanguage.VB Then
                    Grasshopper.Plugin.EH_InstanceServer.CursorServer.AttachCursor(Grasshopper.Plugin.EH_InstanceServer.ActiveCanvas, "EH_VB")
                ElseIf Me.EditorLexer = ScriptEditor.ScriptLanguage.CS Then
                    Grasshopper.Plugin.EH_InstanceServer.CursorServer.AttachCursor(Grasshopper.Plugin.EH_InstanceServer.ActiveCanvas, "EH_CS")
                End If

                fresh = False

                RMA.Rhino.RhUtil.RhinoApp.Wait(10)
            End If
        End Sub

        ''' <summary>
        ''' Returns OK when the code changed, None when the dialog was confirmed without changes,
        ''' and Cancel otherwise.
        ''' </summary>
        Protected Function DisplaySourceEditor() As Windows.Forms.DialogResult
            Me.SetCursor(True)

            Dim assemblies As List(Of ScriptEditor.CustomAssemblyReference) = Nothing
            ' Each reference is loaded for editor member lookup. Empty paths, missing files and
            ' paths that fail to load are skipped silently, so one bad path does not block the
            ' editor.
            If m_script.m_ref_assemblies IsNot Nothing Then
                assemblies = New List(Of ScriptEditor.CustomAssemblyReference)
                For Each path As String In Me.m_script.m_ref_assemblies
                    Try
                        If String.IsNullOrEmpty(path) Then Continue For
                        If IO.File.Exists(path) = False Then Continue For

                        Dim custom_ref As ScriptEditor.CustomAssemblyReference = New ScriptEditor.CustomAssemblyReference()
                        custom_ref.assembly = Reflection.Assembly.LoadFrom(path)
                        If custom_ref.assembly Is Nothing Then Continue For

                        assemblies.Add(custom_ref)
                    Catch ex As System.Exception
                    End Try
                Next
            End If

            Dim editor As ScriptEditor = New ScriptEditor()
            editor.Lexer = Me.EditorLexer
            editor.RegisterMembers(assemblies)

            ' The True flag marks read-only lines. The editor sees header, script, footer, a blank
            ' separator, then the additional header, block and footer, and only the two code
            ' blocks are editable.
            Dim code_lines As ScriptEditor.EditorCodeLines = New ScriptEditor.EditorCodeLines()
            code_lines.Add(Me.ScriptHeader, True)
            code_lines.Add(Me.m_script.m_code_script, False)
            code_lines.Add(Me.ScriptFooter, True)
            code_lines.Add(String.Empty, True)
            code_lines.Add(Me.AdditionalHeader, True)
            code_lines.Add(Me.m_script.m_code_add, False)
            code_lines.Add(Me.AdditionalFooter, True)

            editor.SetSourceCode(code_lines)
            ' Everything is collapsed, then the line after the first editable index is expanded,
            ' so the user's code is what shows on opening.
            editor.srcScript.Outlining.FullCollapse()
            editor.srcScript.Outlining.EnsureExpanded(code_lines.FirstNonReadOnlyIndex + 1)

            EH_FormPlacementUtil.CenterFormOnCursor(editor, True)

            Me.SetCursor(False)

            Dim result As DialogResult = editor.ShowDialog
            If result = Windows.Forms.DialogResult.OK Then
                Dim new_script As String = editor.GetScriptCode
                Dim new_add As String = editor.GetAdditionalCode
                ' The editor is disposed only after both code blocks have been read back from it.
                editor.Dispose()

                ' Unchanged code skips both the recompile and the solution rerun.
                If m_script.m_code_script = new_script AndAlso m_script.m_code_add = new_add Then
                    Return DialogResult.None
                End If

                m_script.m_code_script = new_script
                m_script.m_code_add = new_add

                ' Marking the type stale before expiring the solution makes the rerun compile the
                ' new code.
                Me.m_assembly_expired = True
                Me.OnSolutionExpired(True)

                Return DialogResult.OK
            End If

            editor.Dispose()
            Return DialogResult.Cancel
        End Function
#End Region

        ''' <summary>
        ''' Returns False and writes nothing for this archive format.
        ''' </summary>
        Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Reads the script, the input count with names, then the output count with names, in that
        ''' order. Additional code and extra references are cleared because this format stores
        ''' neither.
        ''' </summary>
        Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
            ' IEH version. Old version!
            Me.m_script.m_code_script = iReader.ReadString()
            Me.m_script.m_code_add = String.Empty
            Me.m_script.m_ref_assemblies.Clear()

            ' Read in the input parameters.
            Dim in_count As Integer = iReader.ReadInt32
            Dim _in As List(Of String) = New List(Of String)()
            For i As Integer = 0 To in_count - 1
                _in.Add(iReader.ReadString())
            Next

            Dim out_count As Integer = iReader.ReadInt32
            Dim _out As List(Of String) = New List(Of String)()
            For i As Integer = 0 To out_count - 1
                _out.Add(iReader.ReadString())
            Next

            ' Both lists are non-null, so all existing inputs and script outputs are replaced even
            ' when the counts are zero.
            Me.CreateArgumentParams(_in, _out)
            MyBase.OnParametersChanged()

            ' A freshly read script must be compiled before it can run.
            Me.m_assembly_expired = True
            Return MyBase.Read_WRM(iReader)
        End Function

        ''' <summary>
        ''' Saves only parameter nicknames. Reading rebuilds fresh parameters from them, so type
        ''' hints and list settings are not part of this signature.
        ''' </summary>
        Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
            Me.m_script.Write(writer)

            ' Write inputs.
            Dim _in As GH_IO.Serialization.GH_IWriter = writer.CreateChunk("InputCache")
            ' Write input signature.
            _in.SetInt32("Count", Me.m_InputParams.Count)
            For i As Integer = 0 To Me.m_InputParams.Count - 1
                _in.SetString("Param", i, Me.m_InputParams(i).NickName)
            Next

            ' Write outputs.
            Dim _out As GH_IO.Serialization.GH_IWriter = writer.CreateChunk("OutputCache")
            ' Write output signature.
            _out.SetInt32("Count", Me.m_OutputParams.Count - 1)
            For i As Integer = 1 To Me.m_OutputParams.Count - 1
                ' i - 1 shifts storage to zero-based slots, matching how Read rebuilds outputs
                ' after the stream output.
                _out.SetString("Param", i - 1, Me.m_OutputParams(i).NickName)
            Next

            Return MyBase.Write(writer)
        End Function

        Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
            ' Read script.
            Me.m_script.Read(reader)

            ' An empty stored script falls back to the placeholder, so the component shows its
            ' no-code hint instead of an empty script.
            If String.IsNullOrEmpty(Me.m_script.m_code_script) Then Me.m_script.m_code_script = Me.DefaultCode

            ' Read inputs.
            Dim _in As New List(Of String)
            ' A missing chunk leaves the list empty, which still clears all existing inputs when
            ' CreateArgumentParams runs.
            Dim in_cache As GH_IO.Serialization.GH_IReader = reader.FindChunk("InputCache")
            If in_cache IsNot Nothing Then
                Dim in_count As Integer = in_cache.GetInt32("Count")
                For i As Integer = 0 To in_count - 1
                    _in.Add(in_cache.GetString("Param", i))
                Next
            End If

            ' Read outputs.
            Dim _out As New List(Of String)
            Dim out_cache As GH_IO.Serialization.GH_IReader = reader.FindChunk("OutputCache")
            If out_cache IsNot Nothing Then
                Dim out_count As Integer = out_cache.GetInt32("Count")
                For i As Integer = 0 To out_count - 1
                    _out.Add(out_cache.GetString("Param", i))
                Next
            End If

            ' Rebuilding from the stored names recreates parameters in saved order after the
            ' stream output; the base Read that follows restores the remaining component state.
            Me.CreateArgumentParams(_in, _out)
            MyBase.OnParametersChanged()

            Me.m_assembly_expired = True
            Return MyBase.Read(reader)
        End Function

    End Class
End Namespace
