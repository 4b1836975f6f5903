Option Explicit On
Option Infer Off
Option Strict On

Imports Grasshopper
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Base
Imports Grasshopper.GUI.HTML
Imports GH_IO.Serialization
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Attributes
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Special
Imports Grasshopper.Plugin
Imports RMA.Rhino
Imports System.Reflection
Imports System.Windows.Forms

Namespace ScriptComponents

  Public Class Component_CSNET_Script_OBSOLETE : Inherits EH_Component
    ''' <summary>
    ''' Stores previously used code.
    ''' </summary>
    Protected m_prevcode As String = Nothing

    ''' <summary>
    ''' Stores previously used script object.
    ''' </summary>
    Protected m_prevobj As IEH_ScriptInstance = Nothing

    ''' <summary>
    ''' Stores previous Script type.
    ''' </summary>
    Protected m_prevtype As Type = Nothing

    ''' <summary>
    ''' Flags whether the current assembly is outdated and needs to be recompiled
    ''' </summary>
    Protected m_assembly_expired As Boolean = True

#Region " Constructor "

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Component_CSNET_Script_OBSOLETE" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("C# Script [OBSOLETE]", "C#", "A C# scriptable component", "Logic", "Script")
    End Sub

#End Region

    ''' <summary>
    ''' Gets a value indicating whether this component should be exposed in the UI. It should not!
    ''' </summary>
    ''' <value> returns False. </value>
    Public Overrides ReadOnly Property ExposeInUI As Boolean
      Get
        Return False
      End Get
    End Property

#Region " Component Params "

    ''' <summary>
    ''' This method allows a component to register its input parameters. A derived component may
    ''' only override this method if and only if it also overrides the RegisterOutputParams method.
    ''' If you wish to add your own parameters, either override the RegisterInputParams and RegisterOutputParams
    ''' methods or attach to the ComponentVariableParameterMaintenance event.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(pManager As EH_InputParamManager)
      ' Code must stay at input index 0. SolveInstance reads it from there, and every
      ' variable-input loop starts at 1.
      pManager.Register_StringParam("Code", "C", "C# script code", False)
      CreateArgumentParams(New List(Of String) From {"x", "y"}, Nothing)
    End Sub

    ''' <summary>
    ''' This method allows a component to register its output parameters. A derived component may
    ''' only override this method if and only if it also overrides the RegisterInputParams method.
    ''' If you wish to add your own parameters, either override the RegisterInputParams and RegisterOutputParams
    ''' methods or attach to the ComponentVariableParameterMaintenance event.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(pManager As EH_OutputParamManager)
      ' out must stay at output 0 and err at 1. The generated RunScript writes Print text to
      ' out_params[0] and exception messages to out_params[1], and compiler messages also go to
      ' index 1.
      pManager.Register_StringParam("Output", "out", "Print() function output")
      pManager.Register_StringParam("Errors", "err", "Compiler and runtime errors")
      CreateArgumentParams(Nothing, New List(Of String) From {"A"})
    End Sub

#End Region

#Region " Solver "

    ''' <summary>
    ''' This function is called whenever the component needs to solve an instance.
    ''' It will attempt to create a type, from which it will try to create an instance.
    ''' If an instance is succesfully created, it performs the RunScript method.
    ''' </summary>
    Protected Overrides Sub SolveInstance(iData As EH_IndexList)
      '1. Get user input string
      Dim user_code As EH_String = Nothing
      If Not iData.GetData(0, user_code) Then Return
      If Not user_code.IsValid Then Return

      '2. Check current code against previous. 
      '   If they differ, create a modified flag.
      If String.IsNullOrEmpty(m_prevcode) Then
        m_assembly_expired = True
      ElseIf Not user_code.StringEquals(m_prevcode) Then
        m_assembly_expired = True
      End If

      '3. Create Type
      If Not CreateType(user_code.Value) Then Return
      If m_prevtype Is Nothing Then Return

      '4. Check whether an instance is available. 
      '   Create new object if necessary
      If m_prevobj Is Nothing Then
        ' Created once per compiled type and reused until CreateType clears m_prevobj.
        Dim obj As Object = Activator.CreateInstance(m_prevtype)
        If obj Is Nothing Then
          Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Local object is a null reference")
          Return
        End If

        m_prevobj = DirectCast(obj, IEH_ScriptInstance)
      End If

      '5. Prepare inputs
      Dim def As New List(Of Object)(m_InputParams.Count - 1)

      ' Starts at 1 to skip Code. def gets exactly one entry per variable input, in parameter
      ' order, with Nothing where data is missing.
      For i As Int32 = 1 To InputParams.Count - 1
        If m_InputParams(i).IsListParameter Then
          Dim tempin As New List(Of EH_ScriptVariable)
          iData.GetDataList(i, tempin)

          If tempin Is Nothing Then
            def.Add(Nothing)
            Continue For
          End If

          Dim [call] As New List(Of Object)

          For Each item As EH_ScriptVariable In tempin
            [call].Add(item.Value)
          Next

          def.Add([call])
        Else
          Dim tempin As EH_ScriptVariable = Nothing
          iData.GetData(i, tempin)
          ' A missing item leaves the generated variable at null, because the generated code skips
          ' the cast for null.
          If tempin Is Nothing Then def.Add(Nothing) : Continue For
          def.Add(tempin.Value)
        End If
      Next

      '6. Invoke RunScript()
      m_prevobj.RunScript(def, Me.m_OutputParams)
    End Sub

#End Region ' Solver

#Region " Argument Maintenance "

    ''' <summary>
    ''' Destroy variable arguments.
    ''' </summary>
    Protected Function DestroyArgumentParams(ByVal destroy_input As Boolean, _
                                             ByVal destroy_output As Boolean) As Boolean

      If destroy_input AndAlso m_InputParams.Count > 1 Then
        For iindex As Int32 = 1 To Me.m_InputParams.Count - 1
          ' Always index 1, because each removal shifts the remaining parameters down. The loop
          ' count is fixed on entry, so with Code, x and y it removes index 1 twice and leaves
          ' only Code.
          DestroyInputArgument(1)
        Next
      End If

      If destroy_output AndAlso m_OutputParams.Count > 2 Then
        For iindex As Int32 = 2 To m_OutputParams.Count - 1
          ' Index 2 every time, for the same reason; out (0) and err (1) are kept.
          DestroyOutputArgument(2)
        Next
      End If

      MyBase.OnParametersChanged()
      Return True
    End Function

    ''' <summary>
    ''' Create variable arguments.
    ''' </summary>
    Protected Function CreateArgumentParams(ByVal [in] As List(Of String), _
                                            ByVal [out] As List(Of String)) As Boolean

      ' A Nothing list leaves that side untouched. This lets RegisterInputParams and
      ' RegisterOutputParams each rebuild only their own side.
      Call DestroyArgumentParams(Not [in] Is Nothing, Not [out] Is Nothing)

      If Not [in] Is Nothing Then
        For Each I As String In [in]
          Call CreateInputArgument(Int32.MaxValue, I)
        Next
      End If

      If Not [out] Is Nothing Then
        For Each O As String In [out]
          Call CreateOutputArgument(Int32.MaxValue, O)
        Next
      End If

      MyBase.OnParametersChanged()
      Return True
    End Function

    ''' <summary>
    ''' Destroy variable input argument.
    ''' </summary>
    Protected Function DestroyInputArgument(ByVal index As Int32) As Boolean
      ' Index 0 is the Code input and must never be removed.
      Grasshopper.ASSERT_Util.ASSERT(index > 0, "Parameter index too low.")
      Grasshopper.ASSERT_Util.ASSERT(index < Me.m_InputParams.Count, "Parameter index too high.")

      ' Detached so the removed parameter no longer expires this component's assembly.
      RemoveHandler InputParams.Item(index).ParamEvent, AddressOf OnParamEvent

      Call m_InputParams.Item(index).SeverAllConnections()
      Call m_InputParams.RemoveAt(index)

      MyBase.OnParametersChanged()
      Return True
    End Function

    ''' <summary>
    ''' Create variable input argument.
    ''' </summary>
    Protected Function CreateInputArgument(ByVal index As Int32, _
                                           ByVal name As String) As Boolean
      Grasshopper.ASSERT_Util.ASSERT(index > 0, "Parameter index too low.")
      ' Any index past the end is clamped to Count, so callers pass Int32.MaxValue to append.
      index = Math.Min(index, Me.m_InputParams.Count)

      Dim pm As New Grasshopper.Kernel.Parameters.Param_ScriptVariable
      With pm
        .Name = "Variable " & name
        .NickName = name
        .Abbreviation = name
        .OptionalParameter = True
        .IsListParameter = False
        .ShowHints = True
        .Hints = Param_ScriptVariable.Default_CSDotNET_Hints
        .Attributes = New EH_LinkedParamAttributes(pm, Me.Attributes)
      End With

      ' Without this handler a hint change would not expire the assembly; DestroyInputArgument
      ' removes it again.
      AddHandler pm.ParamEvent, AddressOf OnParamEvent
      Call m_InputParams.Insert(index, pm)

      MyBase.OnParametersChanged()
      Return True
    End Function

    ''' <summary>
    ''' Destroy variable output argument.
    ''' </summary>
    Protected Function DestroyOutputArgument(ByVal index As Int32) As Boolean
      ' Indices 0 and 1 are the fixed out and err outputs.
      Grasshopper.ASSERT_Util.ASSERT(index > 1, "Parameter index too low.")
      Grasshopper.ASSERT_Util.ASSERT(index < Me.m_OutputParams.Count, "Parameter index too high.")

      m_OutputParams.Item(index).SeverAllConnections()
      m_OutputParams.RemoveAt(index)

      MyBase.OnParametersChanged()
      Return True
    End Function

    ''' <summary>
    ''' Create variable output argument.
    ''' </summary>
    Protected Function CreateOutputArgument(ByVal index As Int32, _
                                            ByVal name As String) As Boolean
      Grasshopper.ASSERT_Util.ASSERT(index > 1, "Parameter index too low.")
      index = Math.Min(index, Me.m_OutputParams.Count)

      Dim pm As New Param_GenericObject
      With pm
        .Name = "Result " & name
        .NickName = name
        .Abbreviation = name
        .IsListParameter = False
        .Attributes = New EH_LinkedParamAttributes(pm, Me.Attributes)
      End With

      Call m_OutputParams.Insert(index, pm)

      MyBase.OnParametersChanged()
      Return True
    End Function

#End Region

#Region " Compiler "

    ''' <summary>
    ''' Called when a ParamEvent occurs on one of the script variable input parameters.
    ''' Handles events related to the Type Hint propery.
    ''' </summary>
    Protected Sub OnParamEvent(ByVal sender As IEH_Param, ByVal e As EH_ParamEventArgs)
      ' A type hint is written into the generated source as the variable's declared type and cast.
      ' A hint change therefore needs recompilation even when the code text is unchanged.
      If e.Code = "hint_changed" Then
        m_assembly_expired = True
        e.Handled = True
      End If
    End Sub

    ''' <summary>
    ''' CreateType will attempt to compile the script code 
    ''' into an assembly containing the EH_ScriptInstance type.
    ''' It will then try to instanciate the type from the cleanly compiled assembly.
    ''' </summary>
    Protected Function CreateType(ByRef user_code As String) As Boolean
      '1. Check whether the assembly is expired and recompilation is required

      If Not m_assembly_expired Then
        Return True
      End If

      ' The flag is cleared and m_prevcode is stored before compiling. Code that fails to compile
      ' is therefore not recompiled on later solves: SolveInstance stops at its null-type check,
      ' and errors are reported only on the pass that compiled. A code change, a hint change or a
      ' parameter edit raises the flag again.
      m_assembly_expired = False
      m_prevcode = user_code

      m_prevtype = Nothing
      m_prevobj = Nothing

      '2. Check if user_code is empty
      If String.IsNullOrEmpty(user_code) Then Return True

      '3. CreateSource will wrap the user_code inside a custom script class
      Dim csharp_source As String = CreateSource(user_code)

      '4. Initialize the CSharpCodeProvider and CompilerParams
      Dim compiler As New Microsoft.CSharp.CSharpCodeProvider
      Dim parameters As CodeDom.Compiler.CompilerParameters = CompilerParams()

      '5. Invoke the compiler
      Dim results As CodeDom.Compiler.CompilerResults = compiler.CompileAssemblyFromSource(parameters, csharp_source)

      ' Warnings and errors both go to the runtime messages and to the err output, formatted as
      ' "Warning: [number] text" or "Error: [number] text".
      If results.Errors.Count > 0 Then
        For Each item As CodeDom.Compiler.CompilerError In results.Errors
          If item.IsWarning Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, item.ErrorText)
            Me.m_OutputParams.Item(1).AddVolatileData(
                      String.Format("Warning: [{0}] {1}", item.ErrorNumber, item.ErrorText))
          Else
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, item.ErrorText)
            Me.m_OutputParams.Item(1).AddVolatileData(
                      String.Format("Error: [{0}] {1}", item.ErrorNumber, item.ErrorText))
          End If
        Next
      End If

      '7. Check for errors, exit if found.
      If results.Errors.HasErrors Then
        m_prevtype = Nothing
        m_prevobj = Nothing
        Return False
      End If

      '8. Get Compiled Assembly
      Dim asm As Assembly = results.CompiledAssembly
      If asm Is Nothing Then
        Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Assembly could not be compiled")

        m_prevtype = Nothing
        m_prevobj = Nothing

        Return False
      End If

      '9. Get Script Type from Assembly (namespace.class name)
      m_prevtype = asm.GetType("Script_Runtime_Instance")
      If m_prevtype Is Nothing Then
        Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Custom type could not be found in assembly")
        m_prevtype = Nothing
        m_prevobj = Nothing
        Return False
      End If

      Return True
    End Function

    ''' <summary>
    ''' Prepare input parameters for compilation
    ''' </summary>
    Protected Function CompilerParams() As CodeDom.Compiler.CompilerParameters
      Dim p As New CodeDom.Compiler.CompilerParameters
      p.GenerateExecutable = False
      ' An in-memory assembly stays loaded in the process, so each recompile adds another
      ' assembly.
      p.GenerateInMemory = True
      p.IncludeDebugInformation = False
      p.TreatWarningsAsErrors = False
      p.WarningLevel = 4

      ' Every namespace named by a using line in WriteImports needs its assembly referenced here.
      ' Each assembly is located through one type it contains.
      p.ReferencedAssemblies.Add(Assembly.GetAssembly(GetType(Grasshopper.Plugin.EH_GrasshopperPlugin)).Location)
      p.ReferencedAssemblies.Add(Assembly.GetAssembly(GetType(GH_IO.GH_ISerializable)).Location)
      p.ReferencedAssemblies.Add(Assembly.GetAssembly(GetType(RMA.OpenNURBS.IOn)).Location)

      p.ReferencedAssemblies.Add(Assembly.GetAssembly(GetType(System.ConsoleKey)).Location)
      p.ReferencedAssemblies.Add(Assembly.GetAssembly(GetType(System.IO.DriveType)).Location)
      p.ReferencedAssemblies.Add(Assembly.GetAssembly(GetType(System.Xml.ConformanceLevel)).Location)
      p.ReferencedAssemblies.Add(Assembly.GetAssembly(GetType(System.Data.ConflictOption)).Location)
      p.ReferencedAssemblies.Add(Assembly.GetAssembly(GetType(System.Drawing.KnownColor)).Location)
      p.ReferencedAssemblies.Add(Assembly.GetAssembly(GetType(System.Reflection.MemberTypes)).Location)
      p.ReferencedAssemblies.Add(Assembly.GetAssembly(GetType(System.Collections.ArrayList)).Location)
      p.ReferencedAssemblies.Add(Assembly.GetAssembly(GetType(System.Collections.Generic.KeyNotFoundException)).Location)
      p.ReferencedAssemblies.Add(Assembly.GetAssembly(GetType(System.Windows.Forms.Appearance)).Location)
      p.ReferencedAssemblies.Add(Assembly.GetAssembly(GetType(Microsoft.VisualBasic.AppWinStyle)).Location)

      Return p
    End Function

    ''' <summary>
    ''' CreateSource will wrap the user_code inside a custom script class.
    ''' This class will contain generated code for a run function, 
    ''' topped with imports commands and bottomed with the user_code itself.
    ''' </summary>
    Protected Function CreateSource(ByVal code As String) As String
      ' Order matters. The usings must precede the class, and the footer closes the brace opened
      ' by the header.
      Dim C As New List(Of String)

      Call WriteImports(C)
      Call WriteClassHeader(C)

      Call WriteClassMembers(C)
      Call WritePrintFunctions(C)
      Call WriteReflectFunction_A(C)
      Call WriteReflectFunction_B(C)

      Call WriteScriptFunction(C, code)
      Call WriteClassFooter(C)

      Return String.Join(vbCrLf, C.ToArray)
    End Function

    ''' <summary>
    ''' Writes the import lines.
    ''' </summary>
    Protected Sub WriteImports(C As List(Of String))
      C.Add("using RMA.OpenNURBS;")
      C.Add("using RMA.Rhino;")
      C.Add("")
      C.Add("using Grasshopper;")
      C.Add("using Grasshopper.Kernel;")
      C.Add("")
      C.Add("using System;")
      C.Add("using System.IO;")
      C.Add("using System.Xml;")
      C.Add("using System.Data;")
      C.Add("using System.Drawing;")
      C.Add("using System.Reflection;")
      C.Add("using System.Collections;")
      C.Add("using System.Collections.Generic;")
      C.Add("using System.Windows.Forms;")
      C.Add("")
    End Sub

    ''' <summary>
    ''' Writes the class header.
    ''' </summary>
    Protected Sub WriteClassHeader(ByVal C As List(Of String))
      C.Add("//Code generated by Grasshopper™ ")
      C.Add(String.Format("//Copyright © {0} - Example Software Inc. ", DateTime.Now.Year))
      ' This name must match the lookup in CreateType. The class must implement IEH_ScriptInstance
      ' or the DirectCast in SolveInstance fails.
      C.Add("public class Script_Runtime_Instance : IEH_ScriptInstance")

      C.Add("{")
    End Sub

    ''' <summary>
    ''' Writes the class members.
    ''' </summary>
    Protected Sub WriteClassMembers(C As List(Of String))
      C.Add("  //Declare err and out list members")
      C.Add("  private List<string> __err = new List<String>();")
      C.Add("  private List<string> __out = new List<String>();")
      C.Add("")

      C.Add("  //Declare doc and app members")
      ' These initializers run when the instance is created. SolveInstance reuses that instance
      ' until the next recompile, so doc keeps referring to the document that was active at
      ' creation.
      C.Add("  private MRhinoDoc doc = RMA.Rhino.RhUtil.RhinoApp().ActiveDoc();")
      C.Add("  private MRhinoApp app = RMA.Rhino.RhUtil.RhinoApp();")
      C.Add("")
    End Sub

    ''' <summary>
    ''' Writes print functions
    ''' </summary>
    Protected Sub WritePrintFunctions(ByVal C As List(Of String))
      C.Add("  //Define utility functions")
      C.Add("  private void Print(String S) { __out.Add(S); }")
      C.Add("  private void Print(String S, params Object[] args) { __out.Add(String.Format(S, args)); }")
      C.Add("")
    End Sub

    ''' <summary>
    ''' Writes the reflection functions
    ''' </summary>
    Protected Sub WriteReflectFunction_A(ByVal C As List(Of String))
      C.Add("  private void Reflect(Object d)")
      C.Add("  {")
      C.Add("    if (d == null)")
      C.Add("    {")
      C.Add("      __out.Add(""null-object"");")
      C.Add("      return;")
      C.Add("    }")
      C.Add("")
      ' The doubled brace is a literal "{" in String.Format. A list therefore prints like "List`1
      ' {methods: 'Add', 'Clear'}".
      C.Add("    String stream = String.Format(""{0} {{"", d.GetType().Name);")
      C.Add("")

      C.Add("    MethodInfo[] proc_info = d.GetType().GetMethods();")
      C.Add("    if (proc_info == null)")
      C.Add("    { stream += ""this type exports no methods…""; }")
      C.Add("    else")
      C.Add("    {")
      C.Add("      stream += ""methods: "";")
      C.Add("      List<String> methods = new List<String>();")
      C.Add("")
      C.Add("      foreach (MethodInfo method in proc_info)")
      C.Add("      {")
      C.Add("        String m_name = String.Format(""'{0}'"", method.Name);")
      ' Overloads share a name, so each name is listed once.
      C.Add("        if (!methods.Contains(m_name)) { methods.Add(m_name); }")
      C.Add("      }")
      C.Add("")
      C.Add("      stream += String.Join("", "", methods.ToArray());")
      C.Add("    }")
      C.Add("")
      C.Add("    stream += ""}"";")
      C.Add("    __out.Add(stream);")
      C.Add("  }")
    End Sub

    ''' <summary>
    ''' Writes the reflection functions
    ''' </summary>
    Protected Sub WriteReflectFunction_B(ByVal C As List(Of String))
      C.Add("  private void Reflect(Object d, String proc_name)")
      C.Add("  {")
      ' A null or empty name writes nothing at all, not even "null-object".
      C.Add("    if (String.IsNullOrEmpty(proc_name)) { return; }")

      C.Add("    if (d  == null)")
      C.Add("    {")
      C.Add("      __out.Add(""null-object"");")
      C.Add("      return;")
      C.Add("    }")
      C.Add("")
      C.Add("    String stream = String.Format(""{0}.{1} {{"", d.GetType().Name, proc_name);")
      C.Add("")

      C.Add("    MethodInfo[] proc_info = d.GetType().GetMethods();")
      C.Add("")
      C.Add("    if (proc_info == null)")
      C.Add("    {")
      C.Add("      stream += ""{this type exports no methods…}"";")
      C.Add("    }")
      C.Add("    else")
      C.Add("    {")
      C.Add("      List<String> methods = new List<String>();")
      C.Add("")
      C.Add("      foreach (MethodInfo method in proc_info)")
      C.Add("      {")
      ' The match ignores case and lists every overload. For a string and "indexof", one entry
      ' reads "Int32 IndexOf(String value)".
      C.Add("        if (method.Name.Equals(proc_name, StringComparison.OrdinalIgnoreCase))")
      C.Add("        {")
      C.Add("          String overload_signature = method.ReturnType.Name + "" "" + method.Name + ""("";")
      C.Add("")
      C.Add("          ParameterInfo[] t_params = method.GetParameters();")
      C.Add("          if (t_params != null)")
      C.Add("          {")
      C.Add("            List<String> parameters = new List<String>();")
      C.Add("            foreach (ParameterInfo param in t_params)")
      C.Add("            {")
      C.Add("              parameters.Add(String.Format(""{0} {1}"", param.ParameterType.Name, param.Name));")
      C.Add("            }")
      C.Add("            overload_signature += String.Join("", "", parameters.ToArray());")
      C.Add("          }")
      C.Add("          overload_signature += "")"";")
      C.Add("")
      C.Add("          methods.Add(overload_signature);")
      C.Add("        }")
      C.Add("      }")
      C.Add("")
      C.Add("      stream += String.Join("", "", methods.ToArray());")
      C.Add("    }")
      C.Add("")
      C.Add("    stream += ""}"";")
      C.Add("    __out.Add(stream);")
      C.Add("  }")
    End Sub

    ''' <summary>
    ''' Writes the script function.
    ''' </summary>
    Protected Sub WriteScriptFunction(ByVal c As List(Of String), _
                                      ByVal code As String)
      c.Add("  //Define Run function")
      ' RunScript is an explicit interface implementation, reachable only through an
      ' IEH_ScriptInstance reference, which is how SolveInstance calls it.
      c.Add("  bool IEH_ScriptInstance.RunScript(System.Collections.Generic.List<Object> in_data, ")
      c.Add("                                    System.Collections.Generic.List<Grasshopper.Kernel.IEH_Param> out_params)")
      c.Add("  {")
      c.Add("    //Prepare for a new run...")
      c.Add("    //1. Reset lists")
      ' The instance is reused across solves, so the Print and error buffers from the previous run
      ' must be emptied here.
      c.Add("    __out.Clear();")
      c.Add("    __err.Clear();")
      c.Add("")

      c.Add("    //2. Assign input values")
      For i As Int32 = 1 To InputParams.Count - 1
        ' The NickName is pasted into the source verbatim as a local variable name. It must be a
        ' valid C# identifier and unique among inputs, outputs and the wrapper's own locals
        ' (in_data, out_params, enum_type), or compilation fails.
        Dim id As String = m_InputParams.Item(i).NickName
        ' DirectCast assumes every variable input is a Param_ScriptVariable, which is what
        ' CreateInputArgument and Menu_InputParamConstructor build. An empty hint falls back to
        ' System.Object.
        Dim tp As String = DirectCast(m_InputParams(i), Param_ScriptVariable).TypeHint
        If String.IsNullOrEmpty(tp) Then tp = "System.Object"

        ' Inputs are offset by one. in_data holds only the variable inputs, while m_InputParams(0)
        ' is Code, so parameter i reads in_data[i - 1]. With NickName "x" and no hint, this emits
        ' "System.Object x = default(System.Object);" and then "if (in_data[0] != null) { x =
        ' (System.Object)(in_data[0]); }".
        c.Add(String.Format("    {1} {0} = default({1});", id, tp))
        c.Add(String.Format("    if (in_data[{0}] != null) {{ {1} = ({2})(in_data[{0}]); }}", i - 1, id, tp))
        c.Add("")
      Next

      c.Add("")
      c.Add("    //3. Declare output values")
      For i As Int32 = 2 To OutputParams.Count - 1
        ' Output NickNames become locals the same way, so they follow the same identifier rules
        ' and start as null.
        Dim id As String = m_OutputParams.Item(i).NickName
        c.Add(String.Format("    System.Object {0} = null;", id))
      Next

      c.Add("")
      c.Add("    try")
      c.Add("    {")
      c.Add("      //Custom code not written and not copyrighted by Example Software Inc.")
      c.Add("      //<custom code>")
      ' User code goes verbatim into the RunScript body. It can use the input and output locals
      ' declared above, but cannot declare types or methods.
      c.Add(code)
      c.Add("      //</custom code>")

      c.Add("")
      c.Add("      //Assign result values...")
      c.Add("      Type enum_type = typeof(IEnumerable);")
      For i As Int32 = 2 To OutputParams.Count - 1
        Dim id As String = m_OutputParams.Item(i).NickName
        c.Add(String.Format("      if ({0} != null)", id))
        c.Add(String.Format("      if (enum_type.IsAssignableFrom({0}.GetType()))", id))
        c.Add(String.Format("      {{"))
        c.Add(String.Format("        //iterate over collection and assign items individually"))
        c.Add(String.Format("        IEnumerable __num_{0} = (IEnumerable)({0});", id))
        c.Add(String.Format("        foreach (Object __obj_{0} in __num_{0})", id))
        c.Add(String.Format("        {{"))
        ' out_params is the whole output list, so index i equals the parameter's index in
        ' m_OutputParams, counting the two fixed outputs before it.
        c.Add(String.Format("          out_params[{1}].AddVolatileData(__obj_{0});", id, i))
        c.Add(String.Format("        }}"))
        c.Add(String.Format("      }}"))
        c.Add(String.Format("      else"))
        c.Add(String.Format("      {{"))
        c.Add(String.Format("        //assign direct"))
        c.Add(String.Format("        out_params[{0}].AddVolatileData({1});", i, id))
        c.Add(String.Format("      }}"))
      Next

      c.Add("    }")
      c.Add("    catch(Exception ex)")
      c.Add("    {")
      ' Only the message is kept. Results already added to outputs before the exception stay in
      ' place.
      c.Add("      __err.Add(ex.Message);")
      c.Add("    }")

      ' finally runs whether or not the user code threw. Print text written before an exception
      ' still reaches out, and the caught message reaches err.
      c.Add("    finally")
      c.Add("    {")
      c.Add("      //Add output messages...")
      c.Add("      if (__out != null)")
      c.Add("      {")
      c.Add("        foreach (String msg in __out) { out_params[0].AddVolatileData(msg); }")
      c.Add("      }")
      c.Add("")
      c.Add("      //Add error messages...")
      c.Add("      if (__err != null)")
      c.Add("      {")
      c.Add("        foreach (String msg in __err) { out_params[1].AddVolatileData(msg); }")
      c.Add("      }")
      c.Add("    }")
      c.Add("    return true;")
      c.Add("  }")
    End Sub

    ''' <summary>
    ''' Writes the class footer.
    ''' </summary>
    Protected Sub WriteClassFooter(ByVal C As List(Of String))
      C.Add("}")
    End Sub

#End Region

#Region " Component Properties "

    ''' <summary>
    ''' Gets the unique ID for this component. Do not change this ID after release.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid As System.Guid
      Get
        Return New Guid("{98C1124A-D4ED-4b2b-848D-11FAE8551625}")
      End Get
    End Property

    ''' <summary>
    ''' Gets the 24x24 icon.
    ''' </summary>
    Public Overrides ReadOnly Property Icon_24x24 As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_CSNET_Script
      End Get
    End Property

#End Region

#Region " Component User Interface "

    ''' <summary>
    ''' The Menu_AppendCustomComponentItems event is fired before any buttons
    ''' or components are added to the right-mouse-button Component menu.
    ''' </summary>
    Protected Overrides Sub Menu_AppendCustomComponentItems(iMenu As ToolStripDropDown)
      ' Enabled only once CreateType has stored a code string, since the export wraps m_prevcode.
      Call EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, _
                                                 "Source code", _
                                                 AddressOf Menu_SourceCodeClicked, _
                                                 Nothing, Nothing, _
                                                 m_prevcode IsNot Nothing, False)
      Call EH_DefinitionObject.Menu_AppendSeparator(iMenu)


      Dim menu_input As ToolStripMenuItem = EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Input parameters", _
                                                                      Nothing, Nothing, Nothing, _
                                                                      True, False)

      Dim menu_output As ToolStripMenuItem = EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Output parameters", _
                                                                       Nothing, Nothing, Nothing, _
                                                                       True, False)

      Call Menu_AppendInputManager(menu_input)
      Call Menu_AppendOutputManager(menu_output)

      AddHandler iMenu.Closed, AddressOf MenuClosed
    End Sub

    Private Sub MenuClosed(ByVal sender As Object, ByVal e As ToolStripDropDownClosedEventArgs)
      If m_assembly_expired Then
        ' Menu edits only raise the flag. The re-solve waits until the menu closes, so several
        ' edits lead to a single recompile.
        Call MyBase.OnSolutionExpired(True)
      End If
    End Sub

#Region " Variables' Menu Manager"
    ''' <summary>
    ''' Menu_AppendInputManager creates a ParamMenuManager control and adds 
    ''' it to the submenu owned by item.
    ''' </summary>
    Private Sub Menu_AppendInputManager(ByVal item As ToolStripMenuItem)
      item.DropDown.Items.Clear()

      Dim plist As New List(Of IEH_Param)
      For i As Int32 = 1 To m_InputParams.Count - 1
        plist.Add(m_InputParams(i))
      Next

      Dim manager As New EH_ParamMenuManager
      manager.SetParams(plist)

      AddHandler manager.ParamConstructor, AddressOf Menu_InputParamConstructor
      AddHandler manager.ParamCreated, AddressOf Menu_InputParamCreated
      AddHandler manager.ParamRenamed, AddressOf Menu_InputParamRenamed
      AddHandler manager.ParamDeleted, AddressOf Menu_InputParamDeleted

      Call EH_DefinitionObject.Menu_AppendGenericCustomItem(item.DropDown, manager, _
                                                            True, 200, True)
    End Sub

    ''' <summary>
    ''' Menu_InputParamConstructor recreates a new ScriptVariablParameter object
    ''' </summary>
    Private Sub Menu_InputParamConstructor(sender As EH_ParamMenuManager, e As EH_UIParamConstructorEventArgs)
      Dim pm As New Param_ScriptVariable
      pm.Name = "Variable " & e.m_name
      pm.Abbreviation = e.m_name
      pm.NickName = e.m_name
      pm.OptionalParameter = True
      pm.IsListParameter = False
      pm.ShowHints = True
      pm.Hints = Param_ScriptVariable.Default_CSDotNET_Hints
      pm.Attributes = New EH_LinkedParamAttributes(pm, Me.Attributes)
      AddHandler pm.ParamEvent, AddressOf OnParamEvent

      e.m_param = pm
    End Sub

    ''' <summary>
    ''' Menu_InputParamCreated regens the canvas
    ''' </summary>
    Private Sub Menu_InputParamCreated(sender As EH_ParamMenuManager, e As EH_UIParamEventArgs)
      m_assembly_expired = True

      ' The menu manager indexes only the variable inputs, starting from 0, so +1 skips Code.
      Me.m_InputParams.Insert(e.Index + 1, e.Item.Param)
      Call MyBase.OnParametersChanged()
      Call EH_InstanceServer.RegenCanvas()
    End Sub

    ''' <summary>
    ''' Menu_InputParamRenamed regens the canvas
    ''' </summary>
    Private Sub Menu_InputParamRenamed(sender As EH_ParamMenuManager, e As EH_UIParamEventArgs)
      m_assembly_expired = True
      ' A rename changes the identifier in the generated source, so the assembly must be rebuilt.
      Call Me.Attributes.PerformLayout()
      Call EH_InstanceServer.RegenCanvas()
    End Sub

    ''' <summary>
    ''' Menu_InputParamDeleted regens the canvas
    ''' </summary>
    Private Sub Menu_InputParamDeleted(sender As EH_ParamMenuManager, e As EH_UIParamEventArgs)
      m_assembly_expired = True

      ' +1 maps the manager's index past Code, matching the range DestroyInputArgument accepts.
      Call DestroyInputArgument(e.Index + 1)
      Call EH_InstanceServer.RegenCanvas()
    End Sub
#End Region

#Region " Script Menu Manager "
    ''' <summary>
    ''' Menu_AppendOutputManager creates a ParamMenuManager control and adds 
    ''' it to the submenu owned by item.
    ''' </summary>
    Private Sub Menu_AppendOutputManager(ByVal item As ToolStripMenuItem)
      item.DropDown.Items.Clear()

      Dim plist As New List(Of IEH_Param)
      For i As Int32 = 2 To m_OutputParams.Count - 1
        plist.Add(m_OutputParams(i))
      Next

      Dim manager As New EH_ParamMenuManager
      manager.SetParams(plist)

      AddHandler manager.ParamConstructor, AddressOf Menu_OutputParamConstructor
      AddHandler manager.ParamCreated, AddressOf Menu_OutputParamCreated
      AddHandler manager.ParamRenamed, AddressOf Menu_OutputParamRenamed
      AddHandler manager.ParamDeleted, AddressOf Menu_OutputParamDeleted

      Call EH_DefinitionObject.Menu_AppendGenericCustomItem(item.DropDown, manager, _
                                                            True, 200, True)
    End Sub

    ''' <summary>
    ''' Menu_ParamConstructor
    ''' </summary>
    Private Sub Menu_OutputParamConstructor(sender As EH_ParamMenuManager, e As EH_UIParamConstructorEventArgs)
      Dim pm As New Param_GenericObject
      pm.Name = "Result " & e.m_name
      pm.Abbreviation = e.m_name
      pm.NickName = e.m_name
      pm.OptionalParameter = True
      pm.IsListParameter = False

      pm.Attributes = New EH_LinkedParamAttributes(pm, Me.Attributes)
      e.m_param = pm
    End Sub

    ''' <summary>
    ''' Menu_ParamCreated
    ''' </summary>
    Private Sub Menu_OutputParamCreated(sender As EH_ParamMenuManager, e As EH_UIParamEventArgs)
      m_assembly_expired = True

      ' +2 skips the fixed out and err outputs.
      Me.m_OutputParams.Insert(e.Index + 2, e.Item.Param)
      Call MyBase.OnParametersChanged()
      Call EH_InstanceServer.RegenCanvas()
    End Sub

    ''' <summary>
    ''' Menu_ParamRenamed
    ''' </summary>
    Private Sub Menu_OutputParamRenamed(sender As EH_ParamMenuManager, e As EH_UIParamEventArgs)
      m_assembly_expired = True
      Call Me.Attributes.PerformLayout()
      Call EH_InstanceServer.RegenCanvas()
    End Sub

    ''' <summary>
    ''' Menu_ParamDeleted
    ''' </summary>
    Private Sub Menu_OutputParamDeleted(sender As EH_ParamMenuManager, e As EH_UIParamEventArgs)
      m_assembly_expired = True
      ' +2 maps past out and err, matching the range DestroyOutputArgument accepts.
      Call DestroyOutputArgument(e.Index + 2)
      Call EH_InstanceServer.RegenCanvas()
    End Sub
#End Region

    ''' <summary>
    ''' Exports the generated source code to a file chosen by the user.
    ''' </summary>
    Private Sub Menu_SourceCodeClicked(sender As Object, e As EventArgs)
      If m_prevcode Is Nothing Then
        MsgBox("no code available", MsgBoxStyle.Information, "Source code error")
        Return
      End If

      ' The source is rebuilt from the current parameters. These can differ from the last compiled
      ' ones if menu edits have not yet led to a solve.
      Dim src As String = CreateSource(m_prevcode)
      Dim diag As New SaveFileDialog
      diag.Title = "CSharp Source code output"
      diag.Filter = "CSharp code (*.cs)|*.cs"

      Select Case diag.ShowDialog
        Case System.Windows.Forms.DialogResult.OK
          Try
            Using writer As New System.IO.StreamWriter(diag.FileName)
              writer.Write(src)
            End Using

            Call RhUtil.RhinoApp().Print("CSharp code written to: " & diag.FileName & vbCrLf)
          Catch ex As Exception
            Call RhUtil.RhinoApp().Print("csharp code could not be written..." & vbCrLf)
          End Try
      End Select
      diag.Dispose()
    End Sub


#End Region

#Region " Webpage Documentation "

    ''' <summary>
    ''' Return a html page on external components which serve as inputs for 
    ''' this component.
    ''' </summary>
    Protected Overrides Function HtmlHelp_Source() As String
      Dim H As New EH_HtmlFormatter
      H.Title = "C# Scripting"
      H.Description = "This component attempts to compile and run user specified C# " & _
                      "code. A good way to supply this code is to write it on a " & _
                      "Post-It™ component, then plug the output into the " & "" & _
                      "'C' parameter. <BR><BR>Any errors that occur " & _
                      "during compilation are sent to the '" & "" & _
                      "err' output parameter and the component menu. <BR><BR>" & _
                      " By default, there are two input parameters {x,y} and " & _
                      "one output parameter {A}, all of which are of type " & _
                      "<a href=""http://msdn.microsoft.com/en-us/library/system.object.aspx"" " & _
                      "target=""_blank"">System.Object</a>. Input and output parameters can be " & _
                      "added, deleted and renamed through the component menu."

      H.ContactURI = "support@vendor.example"

      H.AddRemark("If you are certain that a specific input parameter always " & _
                  "provides data of the same type (say, int or OnCircle), then " & _
                  "you can specify a type-hint for that parameter. Type-hints " & _
                  "improve type-fidelity and runtime performance by removing " & _
                  "some late-binding issues. <BR> Output parameters do not support " & _
                  "type-hints at this point in spacetime.")

      H.AddRemark("Although you could supply multiple custom code strings for " & _
                  "a single C# component (this is a basic feature of any " & _
                  "Grasshopper component), you are strongly advised to use " & _
                  "a second component to run different code. The assembly " & _
                  "caching mechanism inside the component will not work " & _
                  "properly when confronted with multiple input codes.")

      H.AddRemark("You can use the Print() functions to echo strings to the '" & _
                  "out' parameter. Print works similar to " & _
                  "<a href=""http://msdn.microsoft.com/en-us/library/system.string.format.aspx"" " & _
                  "target=""_blank"">System.String.Format()</a>.")

      H.AddRemark("You can use the Reflect() functions to gain information regarding " & _
                  "classes and methods. For example, if you wish to get more " & _
                  "information about the data that is available through the " & _
                  "input parameter 'x', write: <BR> Reflect(x); <BR><BR> A string " & _
                  "with type method information will be written to the 'out' " & _
                  "parameter. Overloaded methods will appear only once in this list. <BR><BR>" & _
                  " If you want additional information about a specific method, " & _
                  "then use: <BR> Reflect(x, ""MethodName""); <BR><BR> Which does provide " & _
                  "information for all overloads.")

      H.AddRemark("Inside your code you can use the 'app' field which references " & _
                  "the currently active MRhinoApp instance.")

      H.AddRemark("Inside your code you can use the 'doc' field which references " & _
                  "the currently active MRhinoDoc instance.")

      H.AddRemark("Since your custom code ends up inside a method of a class " & _
                  "definition, you cannot define additional custom classes " & _
                  "or methods. If you want more information about how the compiled " & _
                  "source code looks, you can export the code via the component " & _
                  "menu.")

      H.AddRemark("All C# user code is placed inside a dynamically generated class template " & _
                  "which is then compiled into an assembly using the " & _
                  "<a href=""http://en.wikipedia.org/wiki/Common_Language_Runtime"" " & _
                  "target=""_blank"">CLR</a> compiler that ships with the " & _
                  "DotNET framework. This assembly exists purely in the memory " & _
                  "of the computer and will not be unloaded until Rhino exits.")

      Return H.HtmlFormat
    End Function

#End Region

#Region " (de)Serialization "

    ''' <summary>
    ''' Write any class data to the solution archive.
    ''' </summary>
    Public Overrides Function Write_WRM(iWriter As Archive.IEH_ArchiveWriter) As Boolean

      ' Archive layout is input count, input NickNames, output count, output NickNames, then base
      ' data. Counts exclude Code, out and err, so the default x, y, A writes 2, "x", "y", 1, "A".
      ' Read_WRM must read in the same order.
      iWriter.WriteInt32(m_InputParams.Count - 1)
      For i As Int32 = 1 To m_InputParams.Count - 1
        iWriter.WriteString(Me.m_InputParams.Item(i).NickName)
      Next

      iWriter.WriteInt32(m_OutputParams.Count - 2)
      For i As Int32 = 2 To m_OutputParams.Count - 1
        iWriter.WriteString(Me.m_OutputParams.Item(i).NickName)
      Next

      Return MyBase.Write_WRM(iWriter)
    End Function

    ''' <summary>
    ''' Read any class data from the solution archive.
    ''' </summary>
    Public Overrides Function Read_WRM(iReader As Archive.IEH_ArchiveReader) As Boolean

      Dim cin As Int32 = iReader.ReadInt32()
      Dim cou As Int32
      Dim iname As New List(Of String)

      For i As Int32 = 0 To cin - 1
        iname.Add(iReader.ReadString())
      Next

      cou = iReader.ReadInt32()

      Dim oname As New List(Of String)

      For i As Int32 = 0 To cou - 1
        oname.Add(iReader.ReadString())
      Next

      ' Both lists are non-null, so both sides are destroyed and rebuilt even when a count is 0,
      ' which leaves only the fixed parameters.
      Call CreateArgumentParams(iname, oname)

      Call MyBase.OnParametersChanged()
      Return MyBase.Read_WRM(iReader)
    End Function

    ''' <summary>
    ''' Override the Write function to modify what data gets saved to disk.
    ''' </summary>
    ''' <param name="writer"> Interface to which data can be saved. </param>
    ''' <returns> 
    ''' True if the save operation complete successfully.
    ''' False to indicate a general failure, and potentially stop other internal processes.
    ''' </returns>
    ''' <remarks>
    ''' If you are deriving from EH_Component, then you should override this method to save 
    ''' any custom data you need to save along with this component instance in the Grasshopper file.
    ''' </remarks>
    Public Overrides Function Write(writer As GH_IWriter) As Boolean
      ' These only add messages; the base data is still written below.
      writer.AddMessage("This C# Component has been marked as OBSOLETE and will not be serialized.", GH_Message_Type.warning)
      writer.AddMessage("You should replace all old C# components with new ones.", GH_Message_Type.advisory)

      Return MyBase.Write(writer)
    End Function

#End Region

  End Class

End Namespace
