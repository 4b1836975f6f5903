' Turns a curve, surface or brep into a pointed shape ending at a tip point, and outputs a brep.
' SolveInstance dispatches by runtime type: curves, and anything convertible to a curve, go to
' Extrude_Curve, while surfaces and breps go to Extrude_Face. Extrude_Face merges the base's edges
' into one border and extrudes that border to the tip to form the side. It then joins the side
' with the base at the active document's absolute tolerance. Only two pieces are joined, because
' the tip closes the shape and no second cap is needed.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.Rhino


Namespace SurfaceComponents
    Public Class Component_ExtrudeToPoint
        Inherits EH_Component


#Region " Component Initialization "
        Public Sub New()
            MyBase.New("Extrude Point", "Extr", "Extrude curves and surfaces to a point.", "Surface", "Freeform")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_GeometryParam("Base", "B", "Profile curve or surface")
            pManager.Register_PointParam("Point", "P", "Extrusion tip")
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_BRepParam("Extrusion", "E", "Extrusion result")
        End Sub
#End Region

#Region " Data Handling "
        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim iGeometry As IEH_GeometricGoo = Nothing
            Dim iTip As EH_Point = Nothing

            If Not iData.GetData(0, iGeometry) Then Return
            If Not iData.GetData(1, iTip) Then Return

            If Not iGeometry.IsValid Then Return
            ' An invalid base or tip ends the solve silently, before any branch is chosen.
            If Not iTip.IsValid Then Return

            If TypeOf iGeometry Is EH_Curve Then
                Dim tCurve As EH_Curve = iGeometry

                ' The point wrapper is unwrapped with .Point before the SDK call.
                Dim oExtrusion As OnSurface = Extrude_Curve(tCurve.Curve, iTip.Point)

                If Not oExtrusion Is Nothing Then
                    ' The curve extrusion is an OnSurface. BrepForm converts it so that every
                    ' branch emits the registered brep output.
                    iData.SetData(0, oExtrusion.BrepForm)
                    Return
                End If
            ElseIf TypeOf iGeometry Is EH_Surface Then
                Dim tSurface As EH_Surface = iGeometry

                Dim oExtrusion As OnBrep = Extrude_Face(tSurface.BRep, iTip.Point)

                If Not oExtrusion Is Nothing Then
                    iData.SetData(0, oExtrusion)
                    Return
                End If
            ElseIf TypeOf iGeometry Is EH_Brep Then
                Dim tBrep As EH_Brep = iGeometry

                ' No face-count check is made here. A brep whose edges do not merge into exactly
                ' one curve is rejected inside Extrude_Face.
                Dim oExtrusion As OnBrep = Extrude_Face(tBrep.BRep, iTip.Point)

                If Not oExtrusion Is Nothing Then
                    iData.SetData(0, oExtrusion)
                    Return
                End If
            Else
                Dim tCurve As EH_Curve = Nothing

                If EH_DataConverter.ToCurve(iGeometry, tCurve) Then

                    Dim oExtrusion As OnSurface = Extrude_Curve(tCurve.Curve, iTip.Point)

                    If Not oExtrusion Is Nothing Then
                        iData.SetData(0, oExtrusion.BrepForm)
                        Return
                    End If
                Else
                    ' Types that cannot become curves end here with a warning and skip the final
                    ' error.
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, String.Format("Cannot extrude {0} geometry. Only curves and surfaces are accepted.", iGeometry.TypeName))
                    Return
                End If
            End If
            ' Reached only when an extrusion returned Nothing. Extrude_Face may already have added
            ' its own, more specific error first.
            AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Extrusion failed")
        End Sub
        Protected Function Extrude_Curve(ByVal iCurve As IOnCurve, ByVal iTip As IOn3dPoint) As OnSurface
            Return RhUtil.RhinoExtrudeCurveToPoint(iCurve, iTip)
        End Function
        ''' <summary>
        ''' Unlike the straight extrusions, the base brep is neither copied nor transformed. Only
        ''' its edges are duplicated, and the base itself is handed to the join.
        ''' </summary>
        Protected Function Extrude_Face(ByVal iBase As OnBrep, ByVal iTip As IOn3dPoint) As OnBrep
            'merge edges
            Dim oCurves(iBase.m_E.Count - 1) As OnCurve
            Dim rCurves() As OnCurve = Nothing
            For i As Integer = 0 To iBase.m_E.Count - 1
                oCurves(i) = CType(iBase.m_E(i), OnCurve).DuplicateCurve
            Next
            If Not RhUtil.RhinoMergeCurves(oCurves, rCurves) Then AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "BRep edges could not be joined for extrusion.") : Return Nothing
            If rCurves Is Nothing Then AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "BRep edges could not be joined for extrusion.") : Return Nothing
            ' The side surface needs one closed border. A face with a hole yields two loops and is
            ' rejected here.
            If rCurves.Length <> 1 Then AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "BRep edges could not be joined into a single border curve for extrusion.") : Return Nothing

            'extrude border curve to create the side faces
            Dim side_face_outer As OnSurface = RhUtil.RhinoExtrudeCurveToPoint(rCurves(0), iTip)
            If side_face_outer Is Nothing Then AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Border curve could not be extruded to the tip.") : Return Nothing

            'join all parallel faces into a single brep
            Return RhUtil.RhinoJoinBreps(New OnBrep() {iBase, side_face_outer.BrepForm}, RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance)
        End Function
#End Region

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{BE6636B2-2F1A-4d42-897B-FDEF429B6F17}")
            End Get
        End Property
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_ExtrudeToPoint
            End Get
        End Property
    End Class
End Namespace
