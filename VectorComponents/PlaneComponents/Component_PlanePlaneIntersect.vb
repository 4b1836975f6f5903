Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.OpenNURBS.OnUtil

Imports System.Drawing

Namespace PlaneComponents
''' <summary>
''' Intersects two planes into a single line output.
''' </summary>
Public Class Component_PlanePlaneIntersect
    Inherits EH_Component
    ''' <summary>
    ''' Unlike the plane components that pass "Vector" and "Plane", this constructor passes
    ''' "Intersect" and "Mathematical" as its last two arguments.
    ''' </summary>
    Sub New()
        MyBase.New( _
          "Plane | Plane", _
          "PPX", _
          "Solve the intersection event of two planes.", _
          "Intersect", _
          "Mathematical" _
          )
    End Sub

    ''' <summary>
    ''' Index 0 is plane A and index 1 is plane B, and SolveInstance reads them by these indices, so
    ''' the registration order must stay in step with it.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_PlaneParam("Plane A", "A", "First plane", False)
        pManager.Register_PlaneParam("Plane B", "B", "Second plane", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_LineParam("Line", "L", "Intersection line")
    End Sub
    ''' <summary>
    ''' Each failed read or invalid plane exits before intersecting, so this iteration gets no line
    ''' and no runtime message.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim pA As EH_Plane = Nothing
        Dim pB As EH_Plane = Nothing

        If Not iData.GetData(Of EH_Plane)(0, pA) Then Exit Sub
        If Not iData.GetData(Of EH_Plane)(1, pB) Then Exit Sub
        If Not pA.IsValid Then Exit Sub
        If Not pB.IsValid Then Exit Sub

        ' X starts as an empty OnLine and is filled by ON_Intersect through its third argument. It
        ' is only written out when that call returns True.
        Dim X As New OnLine
        ' If ON_Intersect returns False, as for parallel planes, nothing is written, so this
        ' iteration has no line and raises no message.
        If ON_Intersect(pA, pB, X) Then
            iData.SetData(0, X)
        Else
            Exit Sub
        End If
    End Sub
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_PlanePlaneIntersection
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{290CF9C4-0711-4704-851E-4C99E3343AC5}")
        End Get
    End Property
End Class
End Namespace
