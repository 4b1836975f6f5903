' Hosts VB.NET code typed by the user as a Grasshopper component. The text on the first input is
' wrapped into a generated class, compiled in memory with VBCodeProvider, and the resulting
' instance is run with the values of the remaining inputs. SolveInstance drives the flow: it marks
' the cached assembly expired when the code changes, CreateType rebuilds the source through
' CreateSource and the Write* helpers and compiles it, and RunScript on the cached instance fills
' the outputs. The fields m_prevcode, m_prevtype, m_prevobj and m_assembly_expired form a cache
' shared by the solver, the parameter-event handler and the menu handlers, any of which can set
' the expired flag. Input 0 (code) and outputs 0 and 1 (print text and errors) are fixed, so
' script variables start at input 1 and output 2, and the index offsets throughout follow from
' that layout.
Imports System
Imports System.CodeDom.Compiler
Imports System.IO
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Collections.Generic

Imports Microsoft.VisualBasic

Imports Grasshopper.ASSERT_Util
Imports Grasshopper.Plugin
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Attributes
Imports Grasshopper.GUI
Imports Grasshopper.GUI.HTML

Namespace ScriptComponents

    ''' <summary>
    ''' Obsoleted VB script component.
    ''' </summary>
    Public Class Component_VBNET_Script_OBSOLETE : Inherits Grasshopper.Kernel.EH_Component

#Region " Members "

        ''' <summary>
        ''' Stores the most recent 'used' assembly's code string.
        ''' </summary>
        Protected m_prevcode As String = Nothing
        ''' <summary>
        ''' Stores the most recent 'used' assembly's instance.
        ''' </summary>
        Protected m_prevobj As IEH_ScriptInstance = Nothing
        ''' <summary>
        ''' Stores the most recent 'used' assembly's type.
        ''' </summary>
        Protected m_prevtype As Type = Nothing
        ''' <summary>
        ''' Stores the cached assembly's 'expired' state.
        ''' </summary>
        Protected m_assembly_expired As Boolean = True

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Only the names and category are passed here; the parameters themselves are created by
        ''' the two Register overrides.
        ''' </summary>
        Public Sub New()
            MyBase.New("VB.NET Script [OBSOLETE]", "VB", "A VB.NET scriptable component", "Logic", "Script")
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Returning False keeps this component out of the exposed UI; the class still exists and
        ''' can be built through its constructor and restored through Read_WRM.
        ''' </summary>
        Public Overrides ReadOnly Property ExposeInUI As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Registers all the input parameters for this component.
        ''' </summary>
        ''' <param name="pManager"></param>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
            ' The code string must stay at input index 0: SolveInstance reads it with GetData(0),
            ' and every script-variable loop in this class starts at 1.
            pManager.Register_StringParam("Code", "C", "VB.NET script code", False)
            ' Passing Nothing for the output list leaves the outputs untouched. The input list
            ' replaces any script variables after the code input with the defaults x and y, each
            ' appended because CreateInputArgument clamps Integer.MaxValue to the current count.
            CreateArgumentParams(New List(Of String)(New String() {"x", "y"}), Nothing)
        End Sub
        ''' <summary>
        ''' Registers all the output parameters for this component.
        ''' </summary>
        ''' <param name="pManager"></param>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
            ' Index 0 receives the script's Print text and the next output, index 1, receives
            ' compiler and runtime messages. The generated RunScript writes to out(0) and out(1)
            ' by position, so these two outputs must keep this order.
            pManager.Register_StringParam("Output", "out", "Print() function output")
            pManager.Register_StringParam("Errors", "err", "Compiler and runtime errors")
            ' Script results start at output index 2; here a single default result named A is
            ' appended after the two fixed outputs.
            CreateArgumentParams(Nothing, New List(Of String)(New String() {"A"}))
        End Sub

        ''' <summary>
        ''' This is the method that actually does the work.
        ''' </summary>
        ''' <param name="iData">The EH_IndexList that supplies the input data.</param>
        Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.EH_Component.EH_IndexList)

            'First, handle input data.
            Dim code As EH_String = Nothing
            ' If the code input has no data, the solve stops silently and produces no outputs.
            If (Not iData.GetData(0, code)) Then Return
            If (Not code.IsValid) Then Return

            ' The cached assembly is expired when nothing was compiled before or when the incoming
            ' text differs from the last compiled text. Otherwise CreateType returns at once and
            ' the cached instance is reused.
            If (String.IsNullOrEmpty(m_prevcode)) Then
                m_assembly_expired = True
            Else
                If (Not code.StringEquals(m_prevcode)) Then
                    m_assembly_expired = True
                End If
            End If

            ' A False result means compilation failed or no script type was found; the messages
            ' have already been sent to the err output and the runtime messages.
            If (Not Me.CreateType(code.Value)) Then Return

            'Get the assembly type.
            If (m_prevtype Is Nothing) Then
                ' Reached when the code string was empty: CreateType cleared the cache and
                ' returned True without compiling anything.
                Return
            End If

            'Get runtime instance
            If (m_prevobj Is Nothing) Then
                ' The instance is created once per compiled type and kept in m_prevobj. Field
                ' initializers in the generated class, such as doc and app, therefore run only
                ' here, not on every solve.
                Dim local_object As Object = Activator.CreateInstance(m_prevtype)
                If (local_object Is Nothing) Then
                    Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Local object is a null reference")
                    Return
                End If
                ' DirectCast succeeds because the generated class declares Implements
                ' IEH_ScriptInstance.
                m_prevobj = DirectCast(local_object, IEH_ScriptInstance)
            End If

            'Construct input parameter set
            Dim [in] As New List(Of Object)(m_InputParams.Count - 1)
            ' Component input i becomes element i-1 of [in], which matches the [in](i-1) reads
            ' written by WriteScriptFunction. For example, inputs C, x and y give [in] = {value of
            ' x, value of y}.
            For i As Integer = 1 To InputParams.Count - 1

                'Get values from data tree
                If (m_InputParams(i).IsListParameter) Then
                    ' List parameters pass a List(Of Object) holding the unwrapped Value of each
                    ' item, or Nothing when no list came back.
                    Dim variables As New List(Of EH_ScriptVariable)
                    iData.GetDataList(i, variables)
                    If (variables Is Nothing) Then
                        [in].Add(Nothing)
                        Continue For
                    End If
                    Dim values As New List(Of Object)
                    For Each variable As EH_ScriptVariable In variables
                        values.Add(variable.Value)
                    Next
                    [in].Add(values)
                Else
                    ' Item parameters pass the single unwrapped value, or Nothing when the input
                    ' has no data; the generated code checks for Nothing before it casts.
                    Dim variable As EH_ScriptVariable = Nothing
                    iData.GetData(i, variable)
                    If (variable Is Nothing) Then
                        [in].Add(Nothing)
                        Continue For
                    End If
                    [in].Add(variable.Value)
                End If
            Next

            'Run!
            m_prevobj.RunScript([in], m_OutputParams)

        End Sub

        ''' <summary>
        ''' Removes every script variable but keeps the fixed parameters. The input loop runs
        ''' Count-1 times and always deletes index 1, because each removal shifts the next variable
        ''' down into that slot; with inputs C, x and y, two passes leave only C.
        ''' </summary>
        Protected Function DestroyArgumentParams(destroy_input As Boolean, destroy_output As Boolean) As Boolean

            If (destroy_input) Then
                If (m_InputParams.Count > 1) Then
                    For i As Integer = 1 To m_InputParams.Count - 1
                        DestroyInputArgument(1)
                    Next
                End If
            End If

            If (destroy_output) Then
                ' In the same way this deletes index 2 Count-2 times, so out and err survive; with
                ' outputs out, err and A, one pass runs.
                If (m_OutputParams.Count > 2) Then
                    For i As Integer = 2 To m_OutputParams.Count - 1
                        DestroyOutputArgument(2)
                    Next
                End If
            End If

            MyBase.OnParametersChanged()
            Return True
        End Function
        ''' <summary>
        ''' A Nothing list means that side is left alone. Only a side given a list is cleared and
        ''' then rebuilt in list order; this serves both the defaults at registration and the
        ''' restored names in Read_WRM.
        ''' </summary>
        Protected Function CreateArgumentParams(ByVal [in] As List(Of String), ByVal [out] As List(Of String)) As Boolean

            DestroyArgumentParams((Not [in] Is Nothing), (Not [out] Is Nothing))

            If (Not [in] Is Nothing) Then
                For Each variable As String In [in]
                    ' Integer.MaxValue is clamped to the current count inside CreateInputArgument,
                    ' so each name is appended after the previous one.
                    CreateInputArgument(Integer.MaxValue, variable)
                Next
            End If

            If (Not [out] Is Nothing) Then
                For Each result As String In [out]
                    CreateOutputArgument(Integer.MaxValue, result)
                Next
            End If

            MyBase.OnParametersChanged()
            Return True
        End Function

        ''' <summary>
        ''' The asserts keep index 0, the code input, from being removed; callers pass only
        ''' positions of script variables.
        ''' </summary>
        Protected Function DestroyInputArgument(ByVal index As Integer) As Boolean
            ASSERT((index > 0), "Parameter index too low.")
            ASSERT((index < m_InputParams.Count), "Parameter index too high.")

            'Deregister from event
            RemoveHandler Me.InputParams(index).ParamEvent, AddressOf Me.OnParamEvent

            ' Connections are severed before removal so that no wire is left attached to a
            ' parameter that no longer belongs to the component.
            m_InputParams(index).SeverAllConnections()
            m_InputParams.RemoveAt(index)

            MyBase.OnParametersChanged()
            Return True
        End Function
        ''' <summary>
        ''' The requested index is clamped to the end of the list, so any value above the count
        ''' appends.
        ''' </summary>
        Protected Function CreateInputArgument(ByVal index As Integer, ByVal name As String) As Boolean
            ASSERT((index > 0), "Parameter index too low.")
            index = Math.Min(index, m_InputParams.Count)

            ' New variables are optional item parameters that offer the VB type hints; the hint
            ' chosen later becomes the declared type in the generated source.
            Dim pm As New Param_ScriptVariable
            pm.Name = "Variable " & name
            pm.NickName = name
            pm.Abbreviation = name
            pm.OptionalParameter = True
            pm.IsListParameter = False
            pm.ShowHints = True
            pm.Hints = Param_ScriptVariable.Default_VBDotNET_Hints
            pm.Attributes = New EH_LinkedParamAttributes(pm, Me.Attributes)

            'Register for event
            AddHandler pm.ParamEvent, AddressOf Me.OnParamEvent

            ' The ParamEvent handler attached above lets hint or list-mode changes on this
            ' parameter expire the compiled assembly.
            m_InputParams.Insert(index, pm)

            MyBase.OnParametersChanged()
            Return True
        End Function

        ''' <summary>
        ''' Indices 0 and 1 are the fixed out and err outputs, so only indices 2 and up may be
        ''' removed.
        ''' </summary>
        Protected Function DestroyOutputArgument(ByVal index As Integer) As Boolean
            ASSERT((index > 1), "Parameter index too low.")
            ASSERT((index < m_OutputParams.Count), "Parameter index too high.")

            m_OutputParams(index).SeverAllConnections()
            m_OutputParams.RemoveAt(index)

            MyBase.OnParametersChanged()
            Return True
        End Function
        ''' <summary>
        ''' Outputs are untyped generic objects with no hints and no event handler, because the
        ''' generated code always declares them As System.Object.
        ''' </summary>
        Protected Function CreateOutputArgument(ByVal index As Integer, ByVal name As String) As Boolean
            ASSERT((index > 1), "Parameter index too low.")
            index = Math.Min(index, m_OutputParams.Count)

            Dim pm As New Param_GenericObject
            pm.Name = "Result " & name
            pm.NickName = name
            pm.Abbreviation = name
            pm.IsListParameter = False
            pm.Attributes = New EH_LinkedParamAttributes(pm, Me.Attributes)

            m_OutputParams.Insert(index, pm)

            MyBase.OnParametersChanged()
            Return True
        End Function

        ''' <summary>
        ''' A change of type hint or list mode changes the declarations that the generated source
        ''' emits for that input. The compiled assembly then no longer matches and is rebuilt on the
        ''' next solve; other event codes are left unhandled.
        ''' </summary>
        Protected Sub OnParamEvent(ByVal sender As IEH_Param, ByVal e As EH_ParamEventArgs)

            Select Case e.Code
                Case "hint_changed", "list_changed"
                    m_assembly_expired = True
                    e.Handled = True
            End Select

        End Sub

        ''' <summary>
        ''' Compiles only when m_assembly_expired is set; otherwise the cached type and instance
        ''' stay in use and the function returns True at once.
        ''' </summary>
        Protected Function CreateType(ByRef user_code As String) As Boolean
            If (Not m_assembly_expired) Then Return True

            'We're currently redefining the assembly - in all probability because the
            'main component solve function was triggerd.
            m_assembly_expired = False

            'Overwrite previous instance variables.
            m_prevcode = user_code
            ' The flag is cleared and the previous type and instance are dropped before compiling.
            ' A failed compile therefore leaves an empty cache and is not retried until the code
            ' or a parameter changes again.
            m_prevtype = Nothing
            m_prevobj = Nothing

            'Early exit - previous instance variables have been cleared.
            If (String.IsNullOrEmpty(user_code)) Then Return True

            'Create source string
            Dim source As String = CreateSource(user_code)

            'Create new .NET code compiler and get parameters
            Dim csc As New VBCodeProvider()
            ' CompilerParams builds a fresh set of in-memory compile options and assembly
            ' references on each call.
            Dim cp As CompilerParameters = CompilerParams()

            'Actually compile the code...
            Dim cr As CompilerResults = csc.CompileAssemblyFromSource(cp, New String() {source})
            ' Every diagnostic, warning or error, is reported both as a runtime message and as a
            ' line on the err output, in the form "Error: [number] text" or "Warning: [number]
            ' text".
            If (cr.Errors.Count > 0) Then

                'Errors were returned...
                For Each err As CompilerError In cr.Errors
                    If (err.IsWarning) Then
                        Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, err.ErrorText)
                        m_OutputParams(1).AddVolatileData(String.Format("Warning: [{0}] {1}", err.ErrorNumber, err.ErrorText))
                    Else
                        Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, err.ErrorText)
                        m_OutputParams(1).AddVolatileData(String.Format("Error: [{0}] {1}", err.ErrorNumber, err.ErrorText))
                    End If
                Next
            End If

            'Check if compilation was successful
            If (cr.Errors.HasErrors) Then
                ' Only real errors stop here; warnings alone let the build go on, since
                ' TreatWarningsAsErrors is False.
                Me.m_prevtype = Nothing
                Me.m_prevobj = Nothing
                Return False
            End If

            'If the compiled assembly is valid and error-free get it's type
            Dim assembly As System.Reflection.Assembly = cr.CompiledAssembly
            ' Guards against a result that carries no assembly even though no errors were listed.
            If (assembly Is Nothing) Then
                Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Assembly could not be compiled")
                Me.m_prevtype = Nothing
                Me.m_prevobj = Nothing
                Return False
            End If

            'Get script instance type
            Me.m_prevtype = assembly.GetType("Script_Runtime_Instance")
            ' The name looked up must exactly match the class name emitted by WriteClassHeader;
            ' the generated source declares no namespace, so the bare name is used.
            If (Me.m_prevtype Is Nothing) Then
                Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Custom type could not be found in assembly")
                Me.m_prevtype = Nothing
                Me.m_prevobj = Nothing
                Return False
            End If

            Return True
        End Function

#End Region

#Region " Compiler Methods "

        ''' <summary>
        ''' Builds options for a DLL kept only in memory, without debug information, with warnings
        ''' reported at level 4 but not treated as fatal.
        ''' </summary>
        Protected Function CompilerParams() As CompilerParameters
            'Define compiler parameters
            Dim cp As New CompilerParameters
            cp.GenerateExecutable = False
            cp.GenerateInMemory = True
            cp.IncludeDebugInformation = False
            cp.TreatWarningsAsErrors = False
            cp.WarningLevel = 4

            '/REFERENCES:<file list>	 Reference metadata from the specified assembly files

            'Add References
            cp.ReferencedAssemblies.Add(System.Reflection.Assembly.GetAssembly(GetType(Grasshopper.Plugin.EH_GrasshopperPlugin)).Location) 'GrassHopper.DLL
            ' Each reference is found by taking a type known to live in the wanted assembly and
            ' reading that assembly's file location, so no path is hard-coded. Several of these
            ' types live in mscorlib, so some lines resolve to the same file.
            cp.ReferencedAssemblies.Add(System.Reflection.Assembly.GetAssembly(GetType(GH_IO.GH_ISerializable)).Location)
            cp.ReferencedAssemblies.Add(System.Reflection.Assembly.GetAssembly(GetType(RMA.OpenNURBS.IOn)).Location)
            cp.ReferencedAssemblies.Add(System.Reflection.Assembly.GetAssembly(GetType(System.ConsoleKey)).Location) 'mscorlib.dll
            cp.ReferencedAssemblies.Add(System.Reflection.Assembly.GetAssembly(GetType(System.IO.DriveType)).Location) 'System.dll
            cp.ReferencedAssemblies.Add(System.Reflection.Assembly.GetAssembly(GetType(System.Xml.ConformanceLevel)).Location) 'System.Xml.dll
            cp.ReferencedAssemblies.Add(System.Reflection.Assembly.GetAssembly(GetType(System.Data.ConflictOption)).Location) 'System.Data
            cp.ReferencedAssemblies.Add(System.Reflection.Assembly.GetAssembly(GetType(System.Drawing.KnownColor)).Location) 'System.Drawing.dll 
            cp.ReferencedAssemblies.Add(System.Reflection.Assembly.GetAssembly(GetType(System.Reflection.MemberTypes)).Location)
            cp.ReferencedAssemblies.Add(System.Reflection.Assembly.GetAssembly(GetType(System.Collections.ArrayList)).Location)
            cp.ReferencedAssemblies.Add(System.Reflection.Assembly.GetAssembly(GetType(System.Collections.Generic.KeyNotFoundException)).Location)
            cp.ReferencedAssemblies.Add(System.Reflection.Assembly.GetAssembly(GetType(System.Windows.Forms.Appearance)).Location) 'System.Windows.Forms.dll
            cp.ReferencedAssemblies.Add(System.Reflection.Assembly.GetAssembly(GetType(Microsoft.VisualBasic.AppWinStyle)).Location)

            Return cp
        End Function
        ''' <summary>
        ''' Assembles the compilation unit in a fixed order: imports, class header, members, helper
        ''' functions, RunScript with the user code, and then the closing line. The lines are joined
        ''' with CRLF into one source string, which is also what the Source code menu item exports.
        ''' </summary>
        Protected Function CreateSource(ByVal code As String) As String
            Dim C As New List(Of String)

            WriteImports(C)
            WriteClassHeader(C)
            WriteClassMembers(C)
            WritePrintFunctions(C)
            WriteReflectFunction_A(C)
            WriteReflectFunction_B(C)
            WriteScriptFunction(C, code)
            WriteClassFooter(C)

            Return String.Join(vbCrLf, C.ToArray)
        End Function


        Protected Sub WriteImports(ByVal C As List(Of String))
            'Declare imports
            C.Add("Option Strict Off")
            C.Add("Option Explicit On")
            C.Add("")

            ' These Imports let user code name Rhino, OpenNURBS, Grasshopper and framework types
            ' without qualification; each imported namespace needs its assembly among the
            ' references added in CompilerParams.
            C.Add("Imports RMA.OpenNurbs")
            C.Add("Imports RMA.Rhino")
            C.Add("")
            C.Add("Imports GrassHopper")
            C.Add("Imports GrassHopper.Kernel")
            C.Add("")

            C.Add("Imports System")
            C.Add("Imports System.IO")
            C.Add("Imports System.Xml")
            C.Add("Imports System.Math")
            C.Add("Imports System.Data")
            C.Add("Imports System.Drawing")
            C.Add("Imports System.Reflection")
            C.Add("Imports System.Collections")
            C.Add("Imports System.Collections.Generic")
            C.Add("Imports System.Windows.Forms")
            C.Add("")

            C.Add("Imports Microsoft.VisualBasic")
            C.Add("")
        End Sub
        ''' <summary>
        ''' Emits the start of the generated class. The name Script_Runtime_Instance is what
        ''' CreateType looks up, and the Implements line is what lets SolveInstance cast the
        ''' instance to IEH_ScriptInstance.
        ''' </summary>
        Protected Sub WriteClassHeader(ByVal C As List(Of String))
            'Declare class
            C.Add("'Code generated by Grasshopper™ ")
            C.Add(String.Format("'Copyright © {0} - Sample Software Ltd ", DateTime.Now.Year))
            C.Add("<System.Runtime.CompilerServices.CompilerGenerated()> _")
            C.Add("Public Class Script_Runtime_Instance")
            C.Add("  Implements IEH_ScriptInstance")
        End Sub
        ''' <summary>
        ''' __out and __err hold the text that RunScript copies to outputs 0 and 1. doc and app are
        ''' set when the instance is created, which gives user code direct access to the running
        ''' application and to the document active at that moment.
        ''' </summary>
        Protected Sub WriteClassMembers(ByVal C As List(Of String))
            'Declare class members
            C.Add("  'Declare err and out list members")
            C.Add("  Private __err As New List(Of String)")
            C.Add("  Private __out As New List(Of String)")
            C.Add("")
            C.Add("  'Declare doc and app members")
            C.Add("  Private doc As MRhinoDoc = RMA.Rhino.RhUtil.RhinoApp().ActiveDoc()")
            C.Add("  Private app As MRhinoApp = RMA.Rhino.RhUtil.RhinoApp()")
            C.Add("")
        End Sub

        ''' <summary>
        ''' Print is how user code writes to the out output. The second overload goes through
        ''' String.Format, so Print("{0} of {1}", 3, 5) adds "3 of 5".
        ''' </summary>
        Protected Sub WritePrintFunctions(ByVal C As List(Of String))
            'Declare custom functions
            C.Add("  'Define utility functions")
            C.Add("  Private Sub Print(ByVal S As String)")
            C.Add("    __out.Add(S)")
            C.Add("  End Sub")
            C.Add("  Private Sub Print(ByVal S As String, <[ParamArray]()> ByVal args As Object())")
            C.Add("    __out.Add(String.Format(S, args))")
            C.Add("  End Sub")
            C.Add("")
        End Sub
        ''' <summary>
        ''' The one-argument Reflect lists each public method name of the object's type once,
        ''' skipping repeats so that overloads collapse. A type whose methods are Add, Add and Clear
        ''' gives "TypeName {methods: 'Add', 'Clear'}", and a Nothing argument adds "null-object".
        ''' </summary>
        Protected Sub WriteReflectFunction_A(ByVal C As List(Of String))
            C.Add("  Private Sub Reflect(ByVal d As Object)")
            C.Add("    If (d Is Nothing) Then")
            C.Add("      __out.Add(""null-object"")")
            C.Add("      Return")
            C.Add("    End If")
            C.Add("")
            ' The doubled braces in the generated String.Format produce a literal "{", and the
            ' doubled quotes in this host string become single quotes in the emitted source.
            C.Add("    Dim stream As String = String.Format(""{0} {{"", d.GetType().Name)")
            C.Add("")
            C.Add("    Dim proc_info As MethodInfo() = d.GetType().GetMethods()")
            C.Add("    If (proc_info Is Nothing) Then")
            C.Add("      stream &= ""this type exports no methods…""")
            C.Add("    Else")
            C.Add("      stream &= ""methods: """)
            C.Add("      Dim methods As New List(Of String)")
            C.Add("")
            C.Add("      For Each method As MethodInfo In proc_info")
            C.Add("        Dim m_name As String = String.Format(""'{0}'"", method.Name)")
            C.Add("        If (Not methods.Contains(m_name)) Then methods.Add(m_name)")
            C.Add("      Next")
            C.Add("")
            C.Add("      stream &= String.Join("", "", methods.ToArray())")
            C.Add("    End If")
            C.Add("")
            C.Add("    stream &= ""}""")
            C.Add("    __out.Add(stream)")
            C.Add("  End Sub")
        End Sub
        ''' <summary>
        ''' The two-argument Reflect lists every overload whose name matches proc_name, ignoring
        ''' case, as a full signature. A Sub Foo with an optional Integer parameter n gives
        ''' "TypeName.Foo {Foo(Optional n As Int32) As Void}", and an empty name makes it return
        ''' without output.
        ''' </summary>
        Protected Sub WriteReflectFunction_B(ByVal C As List(Of String))
            C.Add("  Private Sub Reflect(ByVal d As Object, ByVal proc_name As String)")
            C.Add("    If (String.IsNullOrEmpty(proc_name)) Then Return")
            C.Add("    If (d Is Nothing) Then")
            C.Add("      __out.Add(""null-object"")")
            C.Add("      Return")
            C.Add("    End If")
            C.Add("")
            C.Add("    Dim stream As String = String.Format(""{0}.{1} {{"", d.GetType().Name, proc_name)")
            C.Add("")
            C.Add("    Dim proc_info As MethodInfo() = d.GetType().GetMethods()")
            C.Add("")
            C.Add("    If (proc_info Is Nothing) Then")
            C.Add("      stream &= ""{this type exports no methods…}""")
            C.Add("    Else")
            C.Add("      Dim methods As New List(Of String)")
            C.Add("")
            C.Add("      For Each method As MethodInfo In proc_info")
            C.Add("        If (method.Name.Equals(proc_name, StringComparison.OrdinalIgnoreCase)) Then")
            C.Add("          Dim overload_signature As String = method.Name & ""(""")
            C.Add("")
            C.Add("          Dim params As ParameterInfo() = method.GetParameters()")
            C.Add("          If (params IsNot Nothing) Then")
            C.Add("            Dim parameters As New List(Of String)")
            C.Add("            For Each param As ParameterInfo In params")
            C.Add("              Dim op_tag As String = String.Empty")
            C.Add("              If (param.IsOptional) Then op_tag = ""Optional """)
            C.Add("")
            C.Add("              parameters.Add(String.Format(""{0}{1} As {2}"", op_tag, param.Name, param.ParameterType.Name))")
            C.Add("            Next")
            C.Add("            overload_signature &= String.Join("", "", parameters.ToArray())")
            C.Add("          End If")
            C.Add("")
            C.Add("          overload_signature &= "") As "" & method.ReturnType.Name")
            C.Add("")
            C.Add("          methods.Add(overload_signature)")
            C.Add("        End If")
            C.Add("      Next")
            C.Add("")
            C.Add("      stream &= String.Join("", "", methods.ToArray())")
            C.Add("    End If")
            C.Add("")
            C.Add("    stream &= ""}""")
            C.Add("    __out.Add(stream)")
            C.Add("  End Sub")
        End Sub

        ''' <summary>
        ''' Emits RunScript, which clears the buffers, declares one local per script input and
        ''' output, runs the user code in a Try block and copies the results to the outputs. Its
        ''' Finally block copies Print text and exception messages to outputs 0 and 1.
        ''' </summary>
        Protected Sub WriteScriptFunction(ByVal c As List(Of String), ByVal code As String)
            'Declare script function
            c.Add("  'Define Run function")
            c.Add("  Public Function RunScript(ByVal [in] As System.Collections.Generic.List(Of Object), _")
            c.Add("                            ByVal out As System.Collections.Generic.List(Of Grasshopper.Kernel.IEH_Param)) As Boolean _")
            c.Add("                            Implements IEH_ScriptInstance.RunScript")

            'Setup 
            c.Add("    'Prepare for a new run...")
            c.Add("    '1. Reset lists")
            c.Add("    __out.Clear()")
            c.Add("    __err.Clear()")
            c.Add("")
            c.Add("    '2. Assign input values")
            'Map inputs to local variables
            For i As Integer = 1 To InputParams.Count - 1
                ' The parameter's NickName becomes the VB identifier in the generated code, so a
                ' nickname that is not a valid identifier shows up as a compile error.
                Dim varName As String = m_InputParams(i).NickName
                ' DirectCast relies on every script input being a Param_ScriptVariable; both
                ' CreateInputArgument and the menu constructor build that type.
                Dim Hint As String = DirectCast(m_InputParams(i), Param_ScriptVariable).TypeHint
                ' An empty hint falls back to System.Object, so the value passes through without a
                ' narrowing cast.
                If (String.IsNullOrEmpty(Hint)) Then Hint = "System.Object"

                ' For example, a list input named pts with hint Double emits "Dim pts As List(Of
                ' Double) = Nothing". When its [in] entry is not Nothing, a loop then adds CType
                ' of each item to a list created with capacity 100, and null items are added as
                ' Nothing.
                If (m_InputParams(i).IsListParameter) Then
                    'Declare new local list variable
                    c.Add(String.Format("    Dim {0} As List(Of {1}) = Nothing", varName, Hint))
                    c.Add(String.Format("    If ([in]({0}) IsNot Nothing) Then", i - 1))
                    c.Add(String.Format("       {0} = New List(Of {1})(100)", varName, Hint))
                    c.Add(String.Format("       For Each __item As System.Object In [in]({0})", i - 1))
                    ' The empty argument arrays leave these format strings unchanged, since they
                    ' hold no placeholders.
                    c.Add(String.Format("         If (__item Is Nothing) Then", New Object() {}))
                    c.Add(String.Format("           {0}.Add(Nothing)", varName))
                    c.Add(String.Format("         Else", New Object() {}))
                    c.Add(String.Format("           {0}.Add(CType(__item, {1}))", varName, Hint))
                    c.Add(String.Format("         End If", New Object() {}))
                    c.Add(String.Format("       Next", New Object() {}))
                    c.Add(String.Format("    End If", New Object() {}))
                    c.Add(String.Format("", New Object() {}))
                    c.Add("")
                Else
                    'Declare new local single variable
                    c.Add(String.Format("    Dim {0} As {1} = Nothing", varName, Hint))
                    ' For item inputs, the cast runs only when a value arrived, so a missing input
                    ' leaves the variable at Nothing. With x at component index 1, this emits "If
                    ' ([in](0) IsNot Nothing) Then x = CType([in](0), System.Object)" when no hint
                    ' is set.
                    c.Add(String.Format("    If ([in]({0}) IsNot Nothing) Then {1} = CType([in]({0}), {2})", i - 1, varName, Hint))
                    c.Add("")
                End If
            Next
            c.Add("")
            c.Add("    '3. Declare output values")
            'Declare output variables
            For i As Integer = 2 To OutputParams.Count - 1
                ' Outputs are always declared As System.Object. Component output i is written
                ' through out(i) with no offset, because RunScript receives the whole output list,
                ' including out and err.
                Dim varName As String = m_OutputParams(i).NickName
                c.Add(String.Format("    Dim {0} As System.Object = Nothing", varName))
            Next

            'Begin user's code with try-catch block
            c.Add("")
            c.Add("    Try")
            c.Add("      'Custom code not written and not copyrighted by Sample Software Ltd")
            c.Add("      '<custom code>")
            ' The user text is inserted verbatim inside the method body, so it may contain only
            ' statements; a class or method definition placed here does not compile.
            c.Add(code)
            c.Add("      '</custom code>")

            'Write output code.
            c.Add("")
            c.Add("      'Assign result values...")
            For i As Integer = 2 To OutputParams.Count - 1
                ' Each result that is not Nothing is expanded item by item when it implements
                ' IEnumerable, or added as one value otherwise; a List holding three points fills
                ' output A with three items.
                Dim varName As String = m_OutputParams(i).NickName

                c.Add(String.Format("      If ({0} IsNot Nothing) Then", varName))
                c.Add(String.Format("      If (GetType(IEnumerable).IsAssignableFrom({0}.GetType())) Then", varName))
                c.Add(String.Format("        'iterate over collection and assign items individually", New Object() {}))
                c.Add(String.Format("        Dim __num_{0} As IEnumerable = DirectCast({0}, IEnumerable)", varName))
                c.Add(String.Format("        For Each __obj_{0} As Object In __num_{0}", varName))
                c.Add(String.Format("          out({1}).AddVolatileData(__obj_{0})", varName, i))
                c.Add(String.Format("        Next", New Object() {}))
                c.Add(String.Format("      Else", New Object() {}))
                c.Add(String.Format("        'assign direct", New Object() {}))
                c.Add(String.Format("        out({0}).AddVolatileData({1})", i, varName))
                c.Add(String.Format("      End If", New Object() {}))
                c.Add("      End If")
            Next

            'End user's code with catch block
            c.Add("")
            ' Any exception from the user code or from assigning the results becomes a message on
            ' the err output instead of leaving RunScript.
            c.Add("    Catch ex As Exception")
            c.Add("      __err.Add(ex.Message)")
            c.Add("    Finally")
            'Insert default messages
            c.Add("      'Add output messages...")
            ' The Finally block runs both on success and on exception, so Print text written
            ' before a failure still reaches output 0.
            c.Add("      If (Me.__out IsNot Nothing) Then")
            c.Add("        For Each msg As String in Me.__out")
            c.Add("          out(0).AddVolatileData(msg)")
            c.Add("        Next")
            c.Add("      End If")

            c.Add("")
            c.Add("      'Add error messages...")
            c.Add("      If (Me.__err IsNot Nothing) Then")
            c.Add("        For Each msg As String in Me.__err")
            c.Add("          out(1).AddVolatileData(msg)")
            c.Add("        Next")
            c.Add("      End If")
            c.Add("    End Try")
            c.Add("  End Function")

        End Sub
        ''' <summary>
        ''' Closes the class opened by WriteClassHeader, so CreateSource must call it last.
        ''' </summary>
        Protected Sub WriteClassFooter(ByVal C As List(Of String))
            C.Add("End Class")
        End Sub

#End Region

#Region " IO "

        ''' <summary>
        ''' Stores the count and nicknames of the script inputs (skipping the code input), then
        ''' those of the script outputs (skipping out and err), before the base data. Read_WRM must
        ''' read them back in exactly this order; type hints and list modes are not part of this
        ''' block.
        ''' </summary>
        Public Overrides Function Write_WRM(ByVal iWriter As Grasshopper.Archive.IEH_ArchiveWriter) As Boolean

            iWriter.WriteInt32(m_InputParams.Count - 1)
            For i As Integer = 1 To m_InputParams.Count - 1
                iWriter.WriteString(m_InputParams(i).NickName)
            Next

            iWriter.WriteInt32(m_OutputParams.Count - 2)
            For i As Integer = 2 To m_OutputParams.Count - 1
                iWriter.WriteString(m_OutputParams(i).NickName)
            Next

            Return MyBase.Write_WRM(iWriter)
        End Function
        ''' <summary>
        ''' Rebuilds the variable parameters from the stored names, then lets the base class read
        ''' the rest. For example, a stream holding 2, "x", "y", 1, "A" recreates inputs x and y and
        ''' output A.
        ''' </summary>
        Public Overrides Function Read_WRM(ByVal iReader As Grasshopper.Archive.IEH_ArchiveReader) As Boolean

            Dim input_params As Integer = iReader.ReadInt32
            Dim input_lut As New List(Of String)
            For i As Integer = 0 To input_params - 1
                input_lut.Add(iReader.ReadString)
            Next

            Dim output_params As Integer = iReader.ReadInt32
            Dim output_lut As New List(Of String)
            For i As Integer = 0 To output_params - 1
                output_lut.Add(iReader.ReadString)
            Next

            ' Both lists are non-Nothing even when a count is 0, so both sides are always cleared
            ' first; a count of 0 leaves only the fixed parameters on that side.
            CreateArgumentParams(input_lut, output_lut)

            MyBase.OnParametersChanged()
            Return MyBase.Read_WRM(iReader)
        End Function

#End Region

#Region " Menu "

        ''' <summary>
        ''' Gets the Guid of this component.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' Fixed identifier for this component type; saved definitions are matched to this
                ' class by it, so it must not change.
                Return New Guid("{BB546C3A-71CA-41c7-A122-07EF017C0BDE}")
            End Get
        End Property

        ''' <summary>
        ''' Gets a custom icon for this component.
        ''' </summary>
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_VBNET_Script
            End Get
        End Property

        ''' <summary>
        ''' The Source code item is enabled only once code has been stored in m_prevcode. The Closed
        ''' handler is what triggers a recompute after parameter edits made in the submenus.
        ''' </summary>
        Protected Overrides Sub Menu_AppendCustomComponentItems(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
            'Add "Source Code" menu
            Menu_AppendGenericMenuItem(iMenu, "Source code", AddressOf Menu_SourceCodeClicked, Nothing, Nothing, (Not m_prevcode Is Nothing), False)
            Menu_AppendSeparator(iMenu)

            Dim m_inputs As ToolStripMenuItem = Menu_AppendGenericMenuItem(iMenu, "Input parameters", Nothing, Nothing, Nothing, True, False)
            Dim m_outputs As ToolStripMenuItem = Menu_AppendGenericMenuItem(iMenu, "Output parameters", Nothing, Nothing, Nothing, True, False)
            Menu_AppendInputManager(m_inputs)
            Menu_AppendOutputManager(m_outputs)

            AddHandler iMenu.Closed, AddressOf MenuClosed
        End Sub
        Private Sub MenuClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs)
            ' The menu handlers only set the expired flag; recomputing once when the menu closes
            ' turns several edits into a single recompile.
            If (m_assembly_expired) Then
                MyBase.OnSolutionExpired(True)
            End If
        End Sub

        ''' <summary>
        ''' The manager receives only the script variables, so its indices count from input 1; the
        ''' handlers below add 1 to convert them back.
        ''' </summary>
        Private Sub Menu_AppendInputManager(ByVal item As ToolStripMenuItem)
            item.DropDown.Items.Clear()

            Dim myParameters As New List(Of IEH_Param)
            For i As Integer = 1 To Me.m_InputParams.Count - 1
                myParameters.Add(Me.m_InputParams(i))
            Next

            Dim manager As New EH_ParamMenuManager
            manager.SetParams(myParameters)
            AddHandler manager.ParamConstructor, AddressOf Menu_InputParamConstructor
            AddHandler manager.ParamCreated, AddressOf Menu_InputParamCreated
            AddHandler manager.ParamRenamed, AddressOf Menu_InputParamRenamed
            AddHandler manager.ParamDeleted, AddressOf Menu_InputParamDeleted
            EH_DefinitionObject.Menu_AppendGenericCustomItem(item.DropDown, manager, True, 200, True)
        End Sub
        ''' <summary>
        ''' Builds the same kind of parameter as CreateInputArgument, including the event hookup, so
        ''' variables added from the menu also expire the assembly on hint or list changes.
        ''' </summary>
        Private Sub Menu_InputParamConstructor(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamConstructorEventArgs)

            Dim par As New Param_ScriptVariable

            par.Name = "Variable " & e.m_name
            par.Abbreviation = e.m_name
            par.NickName = e.m_name
            par.OptionalParameter = True
            par.IsListParameter = False
            par.ShowHints = True
            par.Hints = Param_ScriptVariable.Default_VBDotNET_Hints
            par.Attributes = New EH_LinkedParamAttributes(par, Me.Attributes)

            'Register for event
            AddHandler par.ParamEvent, AddressOf Me.OnParamEvent

            e.m_param = par
        End Sub
        Private Sub Menu_InputParamCreated(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamEventArgs)

            m_assembly_expired = True

            ' e.Index counts from the first script variable, so +1 skips the code input; an index
            ' of 0 puts the new variable right after it.
            Me.m_InputParams.Insert(e.Index + 1, e.Item.Param)
            MyBase.OnParametersChanged()
            EH_InstanceServer.RegenCanvas()
        End Sub
        Private Sub Menu_InputParamRenamed(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamEventArgs)

            m_assembly_expired = True

            ' A rename changes the identifier used in the generated source, which is why the flag
            ' is set; the parameter count is unchanged, so only layout and a redraw are needed.
            MyBase.Attributes.PerformLayout()
            EH_InstanceServer.RegenCanvas()
        End Sub
        Private Sub Menu_InputParamDeleted(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamEventArgs)

            m_assembly_expired = True

            ' Shifts the manager index past the code input; DestroyInputArgument also detaches the
            ' event handler and severs the wires.
            Me.DestroyInputArgument(e.Index + 1)
            EH_InstanceServer.RegenCanvas()
        End Sub

        ''' <summary>
        ''' Same scheme as the input manager, but offset by 2 to skip out and err.
        ''' </summary>
        Private Sub Menu_AppendOutputManager(ByVal item As ToolStripMenuItem)
            item.DropDown.Items.Clear()

            Dim myParameters As New List(Of IEH_Param)
            For i As Integer = 2 To Me.m_OutputParams.Count - 1
                myParameters.Add(Me.m_OutputParams(i))
            Next

            Dim manager As New EH_ParamMenuManager
            manager.SetParams(myParameters)
            AddHandler manager.ParamConstructor, AddressOf Menu_OutputParamConstructor
            AddHandler manager.ParamCreated, AddressOf Menu_OutputParamCreated
            AddHandler manager.ParamRenamed, AddressOf Menu_OutputParamRenamed
            AddHandler manager.ParamDeleted, AddressOf Menu_OutputParamDeleted
            EH_DefinitionObject.Menu_AppendGenericCustomItem(item.DropDown, manager, True, 200, True)
        End Sub
        ''' <summary>
        ''' Like those from CreateOutputArgument, outputs built here carry no hint and no event
        ''' handler.
        ''' </summary>
        Private Sub Menu_OutputParamConstructor(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamConstructorEventArgs)

            Dim par As New Param_GenericObject

            par.Name = "Result " & e.m_name
            par.Abbreviation = e.m_name
            par.NickName = e.m_name
            par.OptionalParameter = True
            par.IsListParameter = False
            par.Attributes = New EH_LinkedParamAttributes(par, Me.Attributes)

            e.m_param = par
        End Sub
        Private Sub Menu_OutputParamCreated(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamEventArgs)

            m_assembly_expired = True

            ' The +2 offset keeps out and err at indices 0 and 1.
            Me.m_OutputParams.Insert(e.Index + 2, e.Item.Param)
            MyBase.OnParametersChanged()
            EH_InstanceServer.RegenCanvas()
        End Sub
        Private Sub Menu_OutputParamRenamed(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamEventArgs)

            m_assembly_expired = True

            MyBase.Attributes.PerformLayout()
            EH_InstanceServer.RegenCanvas()
        End Sub
        Private Sub Menu_OutputParamDeleted(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamEventArgs)

            m_assembly_expired = True

            ' Uses the same +2 offset to map the manager index to the output list.
            Me.DestroyOutputArgument(e.Index + 2)
            EH_InstanceServer.RegenCanvas()
        End Sub

        ''' <summary>
        ''' Regenerates the source from the last stored code and the current parameters, so the
        ''' saved file matches what would be compiled now. Write failures are reported on the Rhino
        ''' command line instead of being thrown.
        ''' </summary>
        Private Sub Menu_SourceCodeClicked(ByVal sender As System.Object, ByVal e As System.EventArgs)

            If (m_prevcode Is Nothing) Then
                MsgBox("no code available", MsgBoxStyle.Information, "Source code error")
                Return
            End If

            Dim source As String = CreateSource(m_prevcode)

            Dim sdg As New SaveFileDialog
            sdg.Title = "VB Source code output"
            sdg.Filter = "Visual Basic code (*.vb)|*.vb"

            If (sdg.ShowDialog = DialogResult.OK) Then
                Try
                    Using writer As New StreamWriter(sdg.FileName)
                        writer.Write(source)
                    End Using

                    RMA.Rhino.RhUtil.RhinoApp.Print("Visual Basic code written to: " & sdg.FileName & vbCrLf)
                Catch ex As Exception
                    RMA.Rhino.RhUtil.RhinoApp.Print("Visual Basic code could not be written..." & vbCrLf)
                End Try
            End If
            sdg.Dispose()

        End Sub

#End Region

#Region " Exposure "

        ''' <summary>
        ''' Gets the help string for this component and parameters.
        ''' </summary>
        ''' <returns></returns>
        Protected Overrides Function HtmlHelp_Source() As String
            ' Builds the help page from a title, a description and remarks; this text is shown to
            ' users and does not affect behaviour.
            Dim source As New EH_HtmlFormatter
            source.Title = "VB.NET Scripting"
            source.Description = _
                "This component attempts to compile and run user specified " & _
                "VB.NET code. A good way to supply this code is to write it " & _
                "on a Post-It™ component, then plug the output into the 'C' parameter. " & _
                "<BR><BR>" & _
                "Any errors that occur during compilation are sent to the 'err' " & _
                "output parameter and the component menu. <BR><BR> By default, " & _
                "there are three input parameters {x,y,z} and two output " & _
                "parameters {A,B}, all of which are of type <a href=""http://msdn.microsoft.com/en-us/library/system.object.aspx"" target=""_blank"">System.Object</a>. " & _
                "Input and output parameters can be added, deleted and renamed " & _
                "through the component menu."
            source.ContactURI = "support@sample-software.example"
            source.AddRemark( _
                "If you are certain that a specific input parameter always provides " & _
                "data of the same type (say, Integer or OnCircle), then you can specify " & _
                "a type-hint for that parameter. Type-hints improve type-fidelity and " & _
                "runtime performance by removing some late-binding issues. <BR> " & _
                "Output parameters do not support type-hints at this point in spacetime.")
            source.AddRemark( _
                "Although you could supply multiple custom code strings for a single VB " & _
                "component (this is a basic feature of any Grasshopper component), you " & _
                "are strongly advised to use a second component to run different code. The " & _
                "assembly caching mechanism inside the component will not work properly " & _
                "when confronted with multiple input codes.")
            source.AddRemark( _
                "You can use the Print() functions to echo strings to the 'out' parameter. " & _
                "Print works similar to <a href=""http://msdn.microsoft.com/en-us/library/system.string.format.aspx"" target=""_blank"">System.String.Format()</a>.")
            source.AddRemark( _
                "You can use the Reflect() functions to gain information regarding " & _
                "classes and methods. For example, if you wish to get more information " & _
                "about the data that is available through the input parameter 'x', write: " & _
                "<BR><BR> Reflect(x) <BR><BR> A string with type method information will " & _
                "be written to the 'out' parameter. Overloaded methods will appear only " & _
                "once in this list. <BR><BR> If you want additional information about a " & _
                "specific method, then use: <BR><BR> Reflect(x, ""MethodName"") <BR><BR> " & _
                "Which does provide information for all overloads.")
            source.AddRemark( _
                "Inside your code you can use the 'app' field which references the currently " & _
                "active MRhinoApp instance.")
            source.AddRemark( _
                "Inside your code you can use the 'doc' field which references the currently " & _
                "active MRhinoDoc instance.")
            source.AddRemark( _
                "Since your custom code ends up inside a method of a class definition, " & _
                "you cannot define additional custom classes or methods. If you want more " & _
                "information about how the compiled source code looks, you can export the " & _
                "code via the component menu.")
            source.AddRemark( _
                "All VB.NET user code is placed inside a dynamically generated class template " & _
                "which is then compiled into an assembly using the <a href=""http://en.wikipedia.org/wiki/Common_Language_Runtime"" target=""_blank"">CLR</a> compiler that " & _
                "ships with the DotNET framework. This assembly exists purely in the memory of the " & _
                "computer and will not be unloaded until Rhino exits.")
            Return source.HtmlFormat
        End Function

#End Region

        ''' <summary>
        ''' Adds a warning and a remark to the writer's messages, then hands all actual writing to
        ''' the base class.
        ''' </summary>
        Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
            writer.AddMessage("This VB Component has been marked as OBSOLETE and will not be serialized.", GH_IO.Serialization.GH_Message_Type.warning)
            writer.AddMessage("You should replace all old VB components with new ones.", GH_IO.Serialization.GH_Message_Type.remark)
            Return MyBase.Write(writer)
        End Function

    End Class

End Namespace
