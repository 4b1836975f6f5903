Option Strict On
Option Explicit On


Namespace My.Resources
    
'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Friend Module Resources
    
    Private resourceMan As Global.System.Resources.ResourceManager
    
    Private resourceCulture As Global.System.Globalization.CultureInfo
    
    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SurfaceComponents.Resources", GetType(Resources).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    
    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property
    
    Friend ReadOnly Property Default_24x24_AreaProperties() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_AreaProperties", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_BooleanDifference() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_BooleanDifference", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_BooleanIntersection() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_BooleanIntersection", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_BooleanUnion() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_BooleanUnion", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_BoundingBox() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_BoundingBox", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_Box2Pt() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_Box2Pt", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_BoxCorners() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_BoxCorners", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_BoxCWHD() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_BoxCWHD", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_BoxInterval() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_BoxInterval", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_BRepBrepIntersection() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_BRepBrepIntersection", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_BRepClosestPoint() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_BRepClosestPoint", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_BRepCurveIntersection() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_BRepCurveIntersection", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_BRepExplode() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_BRepExplode", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_BRepLineIntersection() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_BRepLineIntersection", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_BRepWireframe() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_BRepWireframe", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_CapPlanarHoles() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_CapPlanarHoles", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_ConeAR() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_ConeAR", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_CopyTrims() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_CopyTrims", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_Curvature() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_Curvature", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_Cylinder() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_Cylinder", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_DecomposeBox() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_DecomposeBox", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_EvalSurface() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_EvalSurface", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_EvaluateBox() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_EvaluateBox", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_ExtrudeLinear() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_ExtrudeLinear", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_ExtrudeStraight() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_ExtrudeStraight", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_ExtrudeToPoint() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_ExtrudeToPoint", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_FlipNormals() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_FlipNormals", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_Loft() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_Loft", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_MakeMesh() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_MakeMesh", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_MeshBox() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_MeshBox", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_MeshBrep() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_MeshBrep", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_MeshColour() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_MeshColour", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_MeshComponents() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_MeshComponents", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_MeshFaceCorners() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_MeshFaceCorners", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_MeshPlane() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_MeshPlane", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_MeshQuaD() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_MeshQuaD", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_MeshSettingsCustom() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_MeshSettingsCustom", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_MeshSettingsJagged() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_MeshSettingsJagged", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_MeshSettingsSmooth() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_MeshSettingsSmooth", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_MeshSphere() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_MeshSphere", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_MeshSurfaceUV() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_MeshSurfaceUV", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_MeshTriangle() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_MeshTriangle", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_OsculatingCircles() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_OsculatingCircles", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_Parameter_LoftOptions() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_Parameter_LoftOptions", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_Pipe() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_Pipe", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_PlanarSrf() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_PlanarSrf", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_PlaneBox() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_PlaneBox", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_PlaneSurface() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_PlaneSurface", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_PlaneThroughBox() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_PlaneThroughBox", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_PrincipalCurvatures() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_PrincipalCurvatures", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_RailRevolve() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_RailRevolve", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_ReTrim() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_ReTrim", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_Revolve() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_Revolve", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_Section() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_Section", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_Sphere4Pt() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_Sphere4Pt", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_SphereCR() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_SphereCR", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_SrfCorners() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_SrfCorners", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_SrfPtGrid() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_SrfPtGrid", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_SubSurface() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_SubSurface", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_SumSurface() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_SumSurface", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_SurfaceClosestPoint() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_SurfaceClosestPoint", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_SurfaceCurveIntersection() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_SurfaceCurveIntersection", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_SurfaceLineIntersection() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_SurfaceLineIntersection", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_SurfaceOffset() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_SurfaceOffset", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_Sweep1() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_Sweep1", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_Sweep2() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_Sweep2", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_UnTrim() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_UnTrim", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Friend ReadOnly Property Default_24x24_VolumeProperties() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("Default_24x24_VolumeProperties", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
End Module
End Namespace
