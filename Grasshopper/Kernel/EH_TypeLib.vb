' Gathers System.Type objects into shared fields so kernel code can refer to common types by one
' name. There are three groups: .NET primitive and system types, the types from
' Grasshopper.Kernel.Types, and openNURBS classes. The private constructor stops instancing, so
' every member is used through the class name. The fields are Public Shared and not ReadOnly, so
' any code can reassign them.
Imports RMA.OpenNURBS

Namespace Kernel
  Public NotInheritable Class EH_TypeLib
    Private Sub New()
      'private constructor for static class
    End Sub

#Region "atomic types"
    ''' <summary>
    ''' .NET value and system types, compared against runtime types by equality.
    ''' </summary>
    Public Shared t_boolean As System.Type = GetType(Boolean)
    Public Shared t_byte As System.Type = GetType(Byte)
    ''' <summary>
    ''' t_int32 and t_integer hold the same Int32 Type, so a value matches under either name.
    ''' </summary>
    Public Shared t_int32 As System.Type = GetType(Int32)
    Public Shared t_integer As System.Type = GetType(Int32)
    ''' <summary>
    ''' Single and Double are distinct types, so a Single value does not equal t_double.
    ''' </summary>
    Public Shared t_single As System.Type = GetType(Single)
    Public Shared t_double As System.Type = GetType(Double)
    Public Shared t_guid As System.Type = GetType(Guid)
    Public Shared t_string As System.Type = GetType(String)
    Public Shared t_time As System.Type = GetType(DateTime)
    ''' <summary>
    ''' System.Drawing.Color is a different type from t_on_color (OnColor) and t_eh_colour.
    ''' </summary>
    Public Shared t_color As System.Type = GetType(System.Drawing.Color)
    Public Shared t_object As System.Type = GetType(Object)
#End Region

#Region "param types"
    ''' <summary>
    ''' Types from Grasshopper.Kernel.Types, grouped as primitives and general types, then points,
    ''' planes, vectors and intervals, then curves, then boxes, breps and surfaces, then meshes.
    ''' </summary>
    Public Shared t_eh_boolean As System.Type = GetType(Grasshopper.Kernel.Types.EH_Boolean)
    Public Shared t_eh_integer As System.Type = GetType(Grasshopper.Kernel.Types.EH_Integer)
    Public Shared t_eh_number As System.Type = GetType(Grasshopper.Kernel.Types.EH_Number)
    Public Shared t_eh_guid As System.Type = GetType(Grasshopper.Kernel.Types.EH_Guid)
    Public Shared t_eh_string As System.Type = GetType(Grasshopper.Kernel.Types.EH_String)
    Public Shared t_eh_time As System.Type = GetType(Grasshopper.Kernel.Types.EH_Time)
    Public Shared t_eh_colour As System.Type = GetType(Grasshopper.Kernel.Types.EH_Colour)
    ''' <summary>
    ''' EH_Goo and EH_Object sit beside the concrete types. A Type equality test against them
    ''' matches only those exact classes, not classes derived from them.
    ''' </summary>
    Public Shared t_eh_goo As System.Type = GetType(Grasshopper.Kernel.Types.EH_Goo)
    Public Shared t_eh_object As System.Type = GetType(Grasshopper.Kernel.Types.EH_Object)
    Public Shared t_eh_scriptvariable As System.Type = GetType(Grasshopper.Kernel.Types.EH_ScriptVariable)

    Public Shared t_eh_point As System.Type = GetType(Grasshopper.Kernel.Types.EH_Point)
    Public Shared t_eh_plane As System.Type = GetType(Grasshopper.Kernel.Types.EH_Plane)
    Public Shared t_eh_vector As System.Type = GetType(Grasshopper.Kernel.Types.EH_Vector)
    Public Shared t_eh_interval As System.Type = GetType(Grasshopper.Kernel.Types.EH_Interval)
    Public Shared t_eh_interval2D As System.Type = GetType(Grasshopper.Kernel.Types.EH_Interval2D)

    Public Shared t_eh_arc As System.Type = GetType(Grasshopper.Kernel.Types.EH_Arc)
    Public Shared t_eh_line As System.Type = GetType(Grasshopper.Kernel.Types.EH_Line)
    Public Shared t_eh_curve As System.Type = GetType(Grasshopper.Kernel.Types.EH_Curve)
    Public Shared t_eh_circle As System.Type = GetType(Grasshopper.Kernel.Types.EH_Circle)

    Public Shared t_eh_box As System.Type = GetType(Grasshopper.Kernel.Types.EH_Box)
    Public Shared t_eh_brep As System.Type = GetType(Grasshopper.Kernel.Types.EH_Brep)
    Public Shared t_eh_surface As System.Type = GetType(Grasshopper.Kernel.Types.EH_Surface)

    Public Shared t_eh_mesh As System.Type = GetType(Grasshopper.Kernel.Types.EH_Mesh)
    Public Shared t_eh_meshFace As System.Type = GetType(Grasshopper.Kernel.Types.EH_MeshFace)
#End Region

#Region "native openNURBS paramrers"
    ''' <summary>
    ''' openNURBS classes resolved through the RMA.OpenNURBS import, grouped the same way as the
    ''' types above.
    ''' </summary>
    Public Shared t_on_point As System.Type = GetType(On3dPoint)
    Public Shared t_on_plane As System.Type = GetType(OnPlane)
    Public Shared t_on_vector As System.Type = GetType(On3dVector)
    Public Shared t_on_interval As System.Type = GetType(OnInterval)
    Public Shared t_on_xform As System.Type = GetType(OnXform)
    Public Shared t_on_color As System.Type = GetType(OnColor)

    Public Shared t_on_arc As System.Type = GetType(OnArc)
    Public Shared t_on_line As System.Type = GetType(OnLine)
    Public Shared t_on_curve As System.Type = GetType(OnCurve)
    Public Shared t_on_circle As System.Type = GetType(OnCircle)

    ''' <summary>
    ''' Brep edges and faces get their own entries next to OnBrep, so they can be told apart from
    ''' whole breps.
    ''' </summary>
    Public Shared t_on_brepedge As System.Type = GetType(OnBrepEdge)
    Public Shared t_on_boundingbox As System.Type = GetType(OnBoundingBox)
    Public Shared t_on_surface As System.Type = GetType(OnSurface)
    Public Shared t_on_brep As System.Type = GetType(OnBrep)
    Public Shared t_on_brepface As System.Type = GetType(OnBrepFace)
    Public Shared t_on_mesh As System.Type = GetType(OnMesh)
#End Region

  End Class
End Namespace
