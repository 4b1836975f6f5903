' Defines the persistent parameter for shader values. The only interactive way to set one is to
' pick a material from the RDK plug-in through its C SDK. Both Prompt_Singular and the menu item
' first check, through Win32 GetModuleHandle, whether RDK.rhp is loaded. Prompt_Singular then
' checks the exported SDK version before calling RDK_GetMaterial. Menu_PickRDKShaderClicked runs
' Prompt_Singular and, on success, replaces the persistent data with the single chosen shader. The
' P/Invoke declarations at the bottom connect to kernel32 and to RDK.rhp.
Imports System
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports RMA
Imports Grasshopper.Kernel.Types

Namespace Kernel.Parameters

#Region "Param_OGLShader"
    ''' <summary>
    ''' Manages a collection (list) of shader parameters.
    ''' </summary>
    Public Class Param_OGLShader
        Inherits EH_PersistentParam(Of EH_OGLShader)

        ''' <summary>
        ''' Initializes a new instance of the Param_OGLShader class.
        ''' </summary>
        Public Sub New()
            MyBase.New(New EH_InstanceDescription("Shader", "Shader", "Represents a list of Shaders", "Params", "Primitive"))
        End Sub

        ''' <summary>
        ''' Returns a new default EH_OGLShader whenever the base class needs an instance of the
        ''' type.
        ''' </summary>
        Protected Overrides Function InstantiateT() As EH_OGLShader
            Return New EH_OGLShader
        End Function

#Region "Prompt"
        ''' <summary>
        ''' Returns nothing without prompting when the RDK is missing or too old, cancel when the
        ''' picker returns no material, and success otherwise. When value exists, its RDK_ID seeds
        ''' the picker and the same object is updated in place. When value is Nothing, a new shader
        ''' is made from the picked id.
        ''' </summary>
        Protected Overrides Function Prompt_Singular(ByRef value As EH_OGLShader) As Rhino.IRhinoCommand.result
            'We're going to try and pick a material from the RDK.
            Dim sdk_name As String = "RDK.rhp"
            Dim mod_handle As IntPtr = IntPtr.Zero
            ' Win32 call: under Mono it throws (no kernel32), so a failure counts as not loaded.
            Try : mod_handle = GetModuleHandle(sdk_name) : Catch : End Try
            ' A zero handle means RDK.rhp is not loaded in this process, so the RDK calls below
            ' are never reached.
            If mod_handle = IntPtr.Zero Then
                Rhino.RhUtil.RhinoApp.Print("The RDK needs to be installed for this feature to work" & vbNewLine)
                Return Rhino.IRhinoCommand.result.nothing
            End If

            ' OrElse short-circuits, so RDK_C_SDK_VERSION is called only after GetProcAddress
            ' confirms the export exists. Calling a missing entry point through Declare would
            ' throw instead. A version below 1 gets the same nothing result as a missing module.
            If GetProcAddress(mod_handle, "RDK_C_SDK_VERSION") = IntPtr.Zero OrElse RDK_C_SDK_VERSION() < 1 Then
                Rhino.RhUtil.RhinoApp.Print("You need a more recent RDK for this feature to work" & vbNewLine)
                Return Rhino.IRhinoCommand.result.nothing
            End If

            'Ok, prompt for a material.
            Dim current_id As Guid = Guid.Empty
            ' With no current shader, the picker starts from Guid.Empty.
            If value IsNot Nothing Then current_id = value.RDK_ID
            Dim picked_id As Guid = RDK_GetMaterial(current_id)

            ' Guid.Empty from the picker counts as no selection and is reported as cancel, with
            ' value left untouched.
            If picked_id = Guid.Empty Then Return Rhino.IRhinoCommand.result.cancel

            If value Is Nothing Then
                value = New EH_OGLShader(picked_id)
            Else
                ' The existing object is changed in place, so a caller that passed an item from
                ' m_PersistentData sees that same item change.
                value.RDK_ID = picked_id
                value.RefreshReferenceData()
            End If
            Return Rhino.IRhinoCommand.result.success
        End Function

        ''' <summary>
        ''' Always returns nothing, so no multi-value prompt is available. Menu_AppendPromptMore
        ''' likewise adds no item.
        ''' </summary>
        Protected Overrides Function Prompt_Plural(ByVal values As List(Of EH_OGLShader)) As Rhino.IRhinoCommand.result
            Return Rhino.IRhinoCommand.result.nothing
        End Function
#End Region

#Region "Menu"
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_OGLShaderParameter
            End Get
        End Property
        Public Overrides ReadOnly Property TypeName() As String
            Get
                Return "Shader"
            End Get
        End Property

        ''' <summary>
        ''' The "RDK material..." entry is enabled only when RDK.rhp is loaded and SourceCount is 0,
        ''' meaning no sources feed the parameter. Only the loaded check happens here; the version
        ''' check happens later, in Prompt_Singular.
        ''' </summary>
        Protected Overrides Sub Menu_AppendPromptOne(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
            Dim rdk_loaded As Boolean = False
            ' Win32 call: under Mono it throws (no kernel32), so a failure counts as not loaded.
            Try : rdk_loaded = GetModuleHandle("RDK.rhp") <> IntPtr.Zero : Catch : End Try
            EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "RDK material...", AddressOf Menu_PickRDKShaderClicked, Nothing, Nothing, rdk_loaded AndAlso Me.SourceCount = 0, False)
        End Sub
        Protected Overrides Sub Menu_AppendPromptMore(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
            'No more menu items please.
        End Sub

        ''' <summary>
        ''' Seeds the prompt only when exactly one persistent shader exists; with zero or several,
        ''' it starts from Guid.Empty. On success, all persistent data is replaced by the single
        ''' shader and the solution expires. On nothing or cancel, nothing changes.
        ''' </summary>
        Private Sub Menu_PickRDKShaderClicked(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim single_shader As EH_OGLShader = Nothing
            If m_PersistentData.Count = 1 Then single_shader = m_PersistentData(0)
            Dim result As Rhino.IRhinoCommand.result = Prompt_Singular(single_shader)

            If result = Rhino.IRhinoCommand.result.success Then
                ' When the seed came from m_PersistentData, it is the same object, already updated
                ' in place. Clearing and then adding it leaves exactly that one item.
                m_PersistentData.Clear()
                m_PersistentData.Add(single_shader)
                OnSolutionExpired(True)
            End If
        End Sub
#End Region

#Region "Dll Calls"
        'The shaders that are added here may be RDK shaders.
        'The following code will attempt to add these RDK shaders
        'by making calls to the RDK.rhp C sdk.
        Public Declare Auto Function GetModuleHandle Lib "kernel32.dll" (ByVal lpModuleName As String) As IntPtr
        ''' <summary>
        ''' Declared Ansi because the Win32 GetProcAddress takes export names only as ANSI strings.
        ''' </summary>
        Public Declare Ansi Function GetProcAddress Lib "kernel32.dll" (ByVal hModule As IntPtr, ByVal lpProcName As String) As IntPtr
        ''' <summary>
        ''' Called only after Prompt_Singular has confirmed that the module is loaded and exports
        ''' this name.
        ''' </summary>
        Public Declare Auto Function RDK_C_SDK_VERSION Lib "RDK.rhp" () As Integer
        ''' <summary>
        ''' Takes the currently assigned material id and returns the picked one. Prompt_Singular
        ''' treats Guid.Empty as meaning nothing was picked.
        ''' </summary>
        Public Declare Auto Function RDK_GetMaterial Lib "RDK.rhp" (ByVal mat_id As Guid) As Guid
#End Region

#Region "Html_Help"
        ''' <summary>
        ''' The help page says the RDK menu option is disabled without a suitable RDK. In the code,
        ''' the menu state depends only on the module-loaded test in Menu_AppendPromptOne.
        ''' </summary>
        Protected Friend Overrides Function HtmlHelp_Source() As String
            Dim SR As New GUI.HTML.EH_HtmlFormatter(Me) With {.Title = "Shader parameter"}
            SR.Description = "Represents a list of Shader (shading material) values. Shaders are used during real-time and render-time display of geometry. The Grasshopper " & _
                             "shader is based on the Rhino basic material which supports a number of settings most of which can be viewed real-time in the viewport. <BR><BR>" & vbCrLf & _
                             "In addition, Grasshopper shaders can also reference RDK materials, which can contain procedural and bitmap textures and nested sub-shaders. " & _
                             "Note however that all advanced RDK shaders are downgraded to Rhino basic materials during OpenGL drawing. If you do not have the RDK installed " & _
                             "(or if you have an old version), the RDK menu option will be disabled. <BR> <BR>" & vbCrLf & vbCrLf & _
                             "Colour channels:" & vbCrLf & _
                             "<DL>" & vbCrLf & _
                             "<DT>Diffuse<dd>The Diffuse channel represents the basic colour. This channel is lighting dependent." & vbCrLf & _
                             "<DT>Emission<dd>The Emission channel colour is added to the Diffuse channel colour independent of lighting schemes. It can be used to " & _
                             "make objects 'glow in the dark'." & vbCrLf & _
                             "<DT>Specular<dd>The Specular channel controls the colour of the highlight. Specular colour is blended with the light colour." & vbCrLf & _
                             "<DT>Ambient<dd>The Ambient channel is very similar to Emission, but it is not visible in OpenGL viewports." & vbCrLf & _
                             "<DT>Reflection<dd>The Reflection channel affects the colour of reflected objects. This channel has no visible effect on OpenGL viewports." & vbCrLf & _
                             "<DT>Transparent<dd>The Transparent channel affects the colour of refracted objects. This channel has no visible effect on OpenGL viewports." & vbCrLf & _
                             "</DL><BR>" & vbCrLf & _
                             "Value channels:" & vbCrLf & _
                             "<DL>" & vbCrLf & _
                             "<DT>IOR<dd>The IOR value of a shader represents the Index-Of-Refraction. This property has no visual effect on OpenGL viewports." & vbCrLf & _
                             "<DT>Name<dd>The Name value is an optional field which contains a human-friendly textual name for this shader." & vbCrLf & _
                             "<DT>Shine<dd>The Shine controls the size of the highlight. A low shine results in a crisp highlight and a high shine results in a smooth " & _
                             "(and visually large) highlight. Zero results in no highlight." & vbCrLf & _
                             "<DT>Reflectivity<dd>Reflectivity controls the amount of reflection. This channel has no visible effect on OpenGL viewports." & vbCrLf & _
                             "<DT>Transparency<dd>Transparency controls how solid the object appears (inverse opacity)." & vbCrLf & _
                             "</DL><BR>" & vbCrLf & _
                             "Image channels:" & vbCrLf & _
                             "<DL>" & vbCrLf & _
                             "<DT>Texture<dd>When specified, the Texture channel overrides the Diffuse channel." & vbCrLf & _
                             "<DT>Bump<dd>The Bump channel permutates the normal vectors of a surface in order to give the illusion of relief." & vbCrLf & _
                             "<DT>Transparency<dd>When specified, the Transparency channel controls local opacity." & vbCrLf & _
                             "<DT>Emap<dd>When specified, the Emap channel mimics environmental reflection." & vbCrLf & _
                             "</DL>"
            SR.ContactURI = "contact@devteam.example"
            SR.AddRemark("At this point it is not possible to set custom Texture channels on Grasshopper shaders.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
            Return SR.HtmlFormat
        End Function
#End Region

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' A constant, so every instance reports the same type identity.
                Return New Guid("{288CFE66-F3DC-4c9a-BB96-EF81F47FE724}")
            End Get
        End Property
    End Class


#End Region

End Namespace
