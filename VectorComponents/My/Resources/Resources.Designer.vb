Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("VectorComponents.Resources", GetType(Resources).Assembly)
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
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_AlignPlanes() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_AlignPlanes", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_CurveFrame() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_CurveFrame", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_CurveFrames() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_CurveFrames", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_CurveFramesHorizontal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_CurveFramesHorizontal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_CurveFramesPerpendicular() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_CurveFramesPerpendicular", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_CurveHorizontalFrame() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_CurveHorizontalFrame", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_CurvePerpendicularFrame() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_CurvePerpendicularFrame", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_CylindricalPoint() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_CylindricalPoint", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_Distance() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Distance", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_DivideCurve() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_DivideCurve", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_DivideCurveLength() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_DivideCurveLength", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_DivideDistance() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_DivideDistance", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_DivideSurface() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_DivideSurface", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_HexagonalGrid() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_HexagonalGrid", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_Plane3Pt() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Plane3Pt", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_PlaneClosestPoint() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_PlaneClosestPoint", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_PlaneComponents() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_PlaneComponents", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_PlanePlaneIntersection() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_PlanePlaneIntersection", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_PlanePoint() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_PlanePoint", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_PlaneXY() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_PlaneXY", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_PlaneZ() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_PlaneZ", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_PointComponents() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_PointComponents", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_PointFromXYZ() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_PointFromXYZ", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_PolarPoint() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_PolarPoint", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_RectangularGrid() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_RectangularGrid", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_RotatePlane() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_RotatePlane", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_StraightenPlane() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_StraightenPlane", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_SurfaceFrames() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_SurfaceFrames", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_TriplePlaneIntersection() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_TriplePlaneIntersection", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_UnitVectorX() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_UnitVectorX", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_UnitVectorY() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_UnitVectorY", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_UnitVectorZ() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_UnitVectorZ", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_Vector2Pt() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Vector2Pt", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_VectorAddition() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_VectorAddition", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_VectorAmplitude() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_VectorAmplitude", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_VectorAngle() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_VectorAngle", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_VectorComponents() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_VectorComponents", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_VectorCrossProduct() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_VectorCrossProduct", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_VectorDotProduct() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_VectorDotProduct", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_VectorFromXYZ() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_VectorFromXYZ", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_VectorLength() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_VectorLength", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_VectorMultiply() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_VectorMultiply", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_VectorReverse() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_VectorReverse", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_VectorUnitize() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_VectorUnitize", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_WorldXYPlane() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_WorldXYPlane", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_WorldXZPlane() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_WorldXZPlane", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Default_24x24_WorldYZPlane() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_WorldYZPlane", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
