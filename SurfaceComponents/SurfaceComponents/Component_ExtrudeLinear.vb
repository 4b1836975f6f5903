' Extrudes a profile along a straight axis line after re-expressing it from its own plane into a
' frame at the axis, and outputs a brep. SolveInstance reads the profile, the profile plane, the
' axis and an optional axis plane, then dispatches by geometry type to Extrude_Curve or
' Extrude_Face. Both functions take a frame from AxisFrame when no axis plane arrives. They apply
' a change-of-basis transform between the two planes, then extrude by the axis line's direction
' vector. Face extrusion joins the transformed base, a translated cap and the extruded boundary at
' the active document's absolute tolerance.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.Rhino


Namespace SurfaceComponents
    Public Class Component_ExtrudeLinear
        Inherits EH_Component


#Region " Component Initialization "
        Public Sub New()
            MyBase.New("Extrude Linear", "Extrude", "Extrude curves and surfaces along a straight path.", "Surface", "Freeform")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_GeometryParam("Profile", "P", "Profile curve or surface")
            ' Defaults to a copy of world XY, so profiles drawn on the XY plane need no plane
            ' input.
            pManager.Register_PlaneParam("Profile Orientation", "Po", "Plane indicating orientation of profile shape", New OnPlane(OnPlane.World_xy))
            pManager.Register_LineParam("Axis", "A", "Extrusion axis")
            pManager.Register_PlaneParam("Axis Orientation", "Ao", "Optional orientational planes for each axis")
            ' Index 3 is the axis-orientation plane. Marking it optional lets the solve run
            ' without it; AxisFrame then supplies the frame.
            pManager(3).OptionalParameter = True
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_BRepParam("Extrusion", "E", "Extrusion result")
        End Sub

#End Region

#Region " Data Handling "
        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim iProfile As IEH_GeometricGoo = Nothing
            Dim pPlane As EH_Plane = Nothing
            Dim pAxis As EH_Line = Nothing
            Dim aPlane As EH_Plane = Nothing

            If Not iData.GetData(0, iProfile) Then Return
            If Not iData.GetData(1, pPlane) Then Return
            If Not iData.GetData(2, pAxis) Then Return
            ' The result is ignored. When nothing arrives, aPlane stays Nothing, and the extrude
            ' functions treat that as "compute a frame from the axis".
            iData.GetData(3, aPlane)

            If Not iProfile.IsValid Then Return
            If Not pAxis.IsValid Then Return
            If Not pPlane.IsValid Then Return
            ' An absent axis plane is allowed, but a supplied plane that is invalid ends the solve
            ' silently.
            If aPlane IsNot Nothing AndAlso Not aPlane.IsValid Then Return

            If TypeOf iProfile Is EH_Curve Then
                Dim tCurve As EH_Curve = iProfile

                Dim oExtrusion As OnSurface = Extrude_Curve(tCurve.Curve, pPlane, pAxis, aPlane)

                If Not oExtrusion Is Nothing Then
                    iData.SetData(0, oExtrusion.BrepForm)
                    Return
                End If
            ElseIf TypeOf iProfile Is EH_Surface Then
                Dim tSurface As EH_Surface = iProfile

                Dim oExtrusion As OnBrep = Extrude_Face(tSurface.BRep, pPlane, pAxis, aPlane)

                If Not oExtrusion Is Nothing Then
                    iData.SetData(0, oExtrusion)
                    Return
                End If
            ElseIf TypeOf iProfile Is EH_Brep Then
                Dim tBrep As EH_Brep = iProfile
                ' Unlike Component_Extrude, this branch requires a brep with exactly one face. Any
                ' other face count gets a warning and no output.
                If tBrep.BRep.m_F.Count <> 1 Then
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Only single face breps are allowed")
                    Return
                Else
                    Dim oExtrusion As OnBrep = Extrude_Face(tBrep.BRep, pPlane, pAxis, aPlane)

                    If Not oExtrusion Is Nothing Then
                        iData.SetData(0, oExtrusion)
                        Return
                    End If
                End If
            Else
                Dim tCurve As EH_Curve = Nothing

                If EH_DataConverter.ToCurve(iProfile, tCurve) Then

                    Dim oExtrusion As OnSurface = Extrude_Curve(tCurve.Curve, pPlane, pAxis, aPlane)

                    If Not oExtrusion Is Nothing Then
                        iData.SetData(0, oExtrusion.BrepForm)
                        Return
                    End If
                Else
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, String.Format("Cannot extrude {0} geometry. Only curves and surfaces are accepted.", iProfile.TypeName))
                    Return
                End If
            End If
            ' Reached only when an extrusion returned Nothing. Extrude_Face may already have
            ' logged a more specific error.
            AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Extrusion failed")
        End Sub
        ''' <summary>
        ''' Builds a frame at the axis start whose normal is the axis tangent and whose y-axis is
        ''' world Z projected into that plane. Example: the axis (0,0,0)→(1,0,0) has tangent
        ''' (1,0,0). The point (0,0,1) already lies in the plane, so y=(0,0,1) and x = y×tangent =
        ''' (0,1,0).
        ''' </summary>
        Private Function AxisFrame(ByVal axis As IOnLine) As OnPlane
            Dim frame As New OnPlane(axis.from, axis.Tangent)

            'check if axis is parallel to world z
            If frame.zaxis.x = 0 AndAlso frame.zaxis.y = 0 Then
                'return a frame with default orientation
                Return New OnPlane(axis.from, New On3dVector(1, 0, 0), New On3dVector(0, 1, 0))
            End If

            'made the closest point on plane to a vector from its origin that is parallel to z-axis
            Dim tu, tv As Double
            ' Projecting the point one unit above the origin onto the plane leaves only the part
            ' of world Z that lies in the plane.
            frame.ClosestPointTo(frame.origin + New On3dVector(0, 0, 1), tu, tv)
            Dim yaxis As On3dVector = (frame.PointAt(tu, tv) - frame.origin)

            ' A zero-length projection cannot be unitized; in that case the frame from the
            ' constructor is returned unchanged.
            If Not yaxis.Unitize Then Return frame

            'y-axis is aligned try for x-axis
            frame.yaxis = yaxis
            ' y lies in the plane and the tangent is the unit normal. Their cross product
            ' y×tangent is perpendicular to both, and x×y then gives back the tangent, so z is
            ' unchanged.
            frame.xaxis = OnUtil.ON_CrossProduct(yaxis, axis.Tangent)

            Return frame
        End Function
        Protected Function Extrude_Curve(ByVal prCurve As IOnCurve, ByVal prBase As IOnPlane, ByVal axLine As IOnLine, Optional ByVal axBase As IOnPlane = Nothing) As OnSurface
            'duplicate base curve, we don't tamper with reference data.
            Dim mCurve As OnCurve = prCurve.DuplicateCurve

            If axBase Is Nothing Then axBase = AxisFrame(axLine)

            'generate the transformation operator for the extrusion plane
            Dim trans As New OnXform
            ' Derives a change-of-basis transform from the two planes. With both planes equal to
            ' world XY it is the identity, and the profile stays where it is.
            trans.ChangeBasis(axBase, prBase)

            'transform profile
            mCurve.Transform(trans)

            'extrude transformed curve
            Return RhUtil.RhinoExtrudeCurveStraight(mCurve, axLine.Direction)
        End Function
        ''' <summary>
        ''' Both caps receive the same change of basis, and then only the upper cap is moved along
        ''' the axis. This way the side wall, built from the transformed base's boundary, meets both
        ''' caps.
        ''' </summary>
        Protected Function Extrude_Face(ByVal prFace As IOnBrep, ByVal prBase As IOnPlane, ByVal axLine As IOnLine, Optional ByVal axBase As IOnPlane = Nothing) As OnBrep
            'define axis frame
            If axBase Is Nothing Then axBase = AxisFrame(axLine)

            'generate the transformation operator for the extrusion plane
            Dim trans As New OnXform
            trans.ChangeBasis(axBase, prBase)

            'duplicate base brep and transform it
            Dim mBase As New OnBrep(prFace)
            Dim mUpper As New OnBrep(prFace)

            mBase.Transform(trans)
            mUpper.Transform(trans)
            ' Translating after transforming keeps the cap offset equal to the world axis vector.
            ' Translating first would push the offset through the change of basis as well.
            mUpper.Translate(axLine.Direction)

            'merge edges
            Dim oCurves(mBase.m_E.Count - 1) As OnCurve
            Dim rCurves() As OnCurve = Nothing
            ' Edges are taken from the transformed base, so the merged border lines up with both
            ' transformed caps. Copies are merged rather than the brep's own edges.
            For i As Integer = 0 To mBase.m_E.Count - 1
                oCurves(i) = CType(mBase.m_E(i), OnCurve).DuplicateCurve
            Next
            If Not RhUtil.RhinoMergeCurves(oCurves, rCurves) Then AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "BRep edges could not be joined for extrusion.") : Return Nothing
            If rCurves Is Nothing Then AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "BRep edges could not be joined for extrusion.") : Return Nothing
            ' A face with a hole merges into more than one closed border and stops here.
            If rCurves.Length <> 1 Then AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "BRep edges could not be joined into a single border curve for extrusion.") : Return Nothing

            'extrude border curve to create the side faces
            Dim side_face_outer As OnSurface = RhUtil.RhinoExtrudeCurveStraight(rCurves(0), axLine.Direction)
            If side_face_outer Is Nothing Then AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Border curve could not be extruded.") : Return Nothing

            'join all parallel faces into a single brep
            Return RhUtil.RhinoJoinBreps(New OnBrep() {mBase, side_face_outer.BrepForm, mUpper}, RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance)
        End Function
#End Region

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{8EFD5EB9-A896-486e-9F98-D8D1A07A49F3}")
            End Get
        End Property
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_ExtrudeLinear
            End Get
        End Property
    End Class
End Namespace
