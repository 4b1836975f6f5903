' Builds an OpenGL display shader from five inputs: diffuse, specular and emission colours, a
' transparency amount and an integer shine. The registration overrides fix the input indices 0 to
' 4 that SolveInstance reads, and the single output at index 0 that it writes. SolveInstance stops
' without output if any input cannot be read or is not valid. Otherwise it copies the colours,
' clamps transparency and shine into the range 0 to 1, and scales shine against the material
' maximum.
Imports QWhale.Syntax
Imports QWhale.Common
Imports QWhale.Editor
Imports RhinoMath = RMA.OpenNURBS
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Display
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports System.Windows.Forms
Imports System.Windows.Forms.Form
Imports System.Windows.Forms.ContainerControl
Imports System.Drawing.Drawing2D

Namespace ColourComponents
Public Class Component_CreateOGLShader
    Inherits EH_Component

#Region " Component Stuff "

    Public Sub New()
        MyBase.New("Create Shader", "Shader", _
                   "Create an OpenGL shader.", _
                   "Vector", "Colour")
    End Sub
    
    ''' <summary>
    ''' The registration order sets the indices 0 to 4 passed to GetData in SolveInstance, so
    ''' reordering these calls means changing those indices too.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
        pManager.Register_ColourParam("Diffuse", "Kd", "Colour of the diffuse channel", Color.YellowGreen, False)
        pManager.Register_ColourParam("Specular", "Ks", "Colour of the specular highlight", Color.White, False)
        pManager.Register_ColourParam("Emission", "Ke", "Emissive colour of the material", Color.Black, False)
        pManager.Register_DoubleParam("Transparency", "T", "Amount of transparency (0.0 = opaque, 1.0 = transparent", 0.0, False)
        pManager.Register_IntegerParam("Shine", "S", "Amount of shinyness (0 = none, 1 = low shine, 100 = max shine", 0, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
        pManager.RegisterParam(New Grasshopper.Kernel.Parameters.Param_OGLShader(), "Shader", "S", "Resulting shader")
    End Sub

    ''' <summary>
    ''' This fixed Guid identifies the component type to the host, so changing it makes it a
    ''' different component.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid(&H76975309, &H75A6S, &H446AS, &HAF, &HED, &HF8, &H65, &H37, &H20, &HA9, &HF2)
        End Get
    End Property

#End Region

#Region " Components "
    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)

        Dim KdColor As EH_Colour = Nothing
        Dim KsColor As EH_Colour = Nothing
        Dim KeColor As EH_Colour = Nothing
        Dim T As EH_Number = Nothing
        Dim S As EH_Integer = Nothing


        ' Each input is read in turn, and any failed read ends the solve with output 0 left unset.
        If iData.GetData(0, KdColor) Then
        Else
            Return
        End If

        If iData.GetData(1, KsColor) Then
        Else
            Return
        End If

        If iData.GetData(2, KeColor) Then
        Else
            Return
        End If

        If iData.GetData(3, T) Then
        Else
            Return
        End If

        If iData.GetData(4, S) Then
        Else
            Return
        End If

        'Continue.
        If Not KdColor.IsValid() Then
            ' An invalid diffuse colour ends the solve, and the next four checks do the same for
            ' the other inputs.
            Return
        End If

        If Not KsColor.IsValid() Then
            Return
        End If

        If Not KeColor.IsValid() Then
            Return
        End If

        If Not T.IsValid() Then
            Return
        End If

        If Not S.IsValid Then
            Return
        End If

        Dim Shader As New EH_OGLShader()

        Shader.m_diffuse = KdColor.OnColor
        Shader.m_transparent = KdColor.OnColor
        Shader.m_emission = KeColor.OnColor
        Shader.m_specular = KsColor.OnColor
        ' Ambient is always black, whatever the inputs.
        Shader.m_ambient = New RMA.OpenNURBS.OnColor(0, 0, 0)

        ' Transparency is clamped to 0..1, so an input of 1.5 becomes 1 and -0.2 becomes 0.
        Dim cTransparency As Double = T.Value
        If (cTransparency < 0) Then cTransparency = 0
        If (cTransparency > 1) Then cTransparency = 1

        ' Shine is mapped from 0..100 to 0..1 by floating-point division, so 25 gives 0.25, 150 is
        ' clamped to 1 and a negative value becomes 0.
        Dim cShine As Double = S.Value / 100.0
        If (cShine < 0) Then cShine = 0
        If (cShine > 1) Then cShine = 1

        Shader.m_transparency = cTransparency
        ' The final shine is a fraction of OnMaterial.MaxShine, so an input of 100 gives the
        ' maximum and 0 gives none.
        Shader.m_shine = RhinoMath.OnMaterial.MaxShine() * cShine

        ' The shader is written to the only output, at index 0.
        iData.SetData(0, Shader)

    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As Bitmap
        Get
            Return My.Resources.Default_24x24_CreateOGLShader
        End Get
    End Property

#End Region

End Class
End Namespace
