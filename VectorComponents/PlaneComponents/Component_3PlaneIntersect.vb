' Takes three planes and reports where they meet: one intersection line for each pair, and a
' single point common to all three. All three planes must be fetched and valid before any output
' is written. When a pair has no intersection line, an empty line is written instead of leaving
' that output unset. When the three planes share no single point, the point output falls back to
' plane A's origin.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.OpenNURBS.OnUtil

Imports System.Drawing

Namespace PlaneComponents
Public Class Component_3PlaneIntersect
    Inherits EH_Component
    Sub New()
        MyBase.New( _
          "Plane | Plane | Plane", _
          "3PX", _
          "Solve the intersection events of three planes.", _
          "Intersect", _
          "Mathematical" _
          )
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_PlaneParam("Plane A", "A", "First plane", False)
        pManager.Register_PlaneParam("Plane B", "B", "Second plane", False)
        pManager.Register_PlaneParam("Plane C", "C", "Third plane", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_PointParam("Point", "Pt", "Intersection point")
        pManager.Register_LineParam("Line AB", "AB", "Intersection line between A and B")
        pManager.Register_LineParam("Line AC", "AC", "Intersection line between A and C")
        pManager.Register_LineParam("Line BC", "BC", "Intersection line between B and C")
    End Sub
    ''' <summary>
    ''' Output order is 0 for the point, 1 for line AB, 2 for line AC and 3 for line BC. The three
    ''' lines are written before the point.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim pA As EH_Plane = Nothing
        Dim pB As EH_Plane = Nothing
        Dim pC As EH_Plane = Nothing

        If Not iData.GetData(Of EH_Plane)(0, pA) Then Exit Sub
        If Not iData.GetData(Of EH_Plane)(1, pB) Then Exit Sub
        If Not iData.GetData(Of EH_Plane)(2, pC) Then Exit Sub
        If Not pA.IsValid Then Exit Sub
        If Not pB.IsValid Then Exit Sub
        If Not pC.IsValid Then Exit Sub

        Dim lnA As New OnLine
        ' The plane-plane intersection returns False when the two planes have no single common
        ' line, for example when they are parallel.
        If ON_Intersect(pA, pB, lnA) Then
            iData.SetData(1, lnA)
        Else
            'No intersection found
            lnA = Nothing
            ' An empty line is written so this output still gets one item per solution.
            iData.SetData(1, New EH_Line)
        End If

        ' lnB holds the A and C line and lnC holds the B and C line, which matches outputs 2 and 3
        ' rather than the variable letters.
        Dim lnB As New OnLine
        If ON_Intersect(pA, pC, lnB) Then
            iData.SetData(2, lnB)
        Else
            'No intersection found
            lnB = Nothing
            iData.SetData(2, New EH_Line)
        End If

        Dim lnC As New OnLine
        If ON_Intersect(pB, pC, lnC) Then
            iData.SetData(3, lnC)
        Else
            'No intersection found
            lnC = Nothing
            iData.SetData(3, New EH_Line)
        End If

        Dim ptA As New On3dPoint
        If ON_Intersect(pA, pB, pC, ptA) Then
            iData.SetData(0, ptA)
        Else
            ' The fallback origin cannot be told apart from a true intersection point, because no
            ' runtime message is raised.
            iData.SetData(0, pA.origin)
        End If
    End Sub
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_TriplePlaneIntersection
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{F1EA5A4B-1A4F-4cf4-AD94-1ECFB9302B6E}")
        End Get
    End Property
End Class
End Namespace
