' Revolves a profile curve around an axis line through an angle interval and outputs the resulting
' surface. SolveInstance reads the curve, axis and interval by index and validates each one. It
' copies them into fresh SDK objects and passes the copies to RhinoRevolve. A Nothing result
' becomes an error message.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.Rhino


Namespace SurfaceComponents
    Public Class Component_RevSurface
        Inherits EH_Component

#Region " Component Initialization "
        Public Sub New()
            MyBase.New("Revolution", "RevSrf", "Create a surface of revolution.", "Surface", "Freeform")
        End Sub
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_CurveParam("Curve", "P", "Profile curve")
            pManager.Register_LineParam("Axis", "A", "Revolution axis")
            ' The default runs from 0 to 2π, a full turn, so the values are radians. An interval
            ' of (0, π) sweeps half a turn.
            pManager.Register_IntervalParam("Interval", "I", "Angle interval", New OnInterval(0, Math.PI * 2))
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_SurfaceParam("Surface", "S", "Resulting surface")
        End Sub
#End Region

#Region " Data Handling "
        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim eCurve As EH_Curve = Nothing
            Dim gAxis As EH_Line = Nothing
            Dim gInterval As EH_Interval = Nothing

            Dim iCurve As OnCurve
            Dim iAxis As OnLine
            Dim iInterval As OnInterval

            'Mental Note - Always make sure you're assigning your output to a variable of the correct type.

            If Not iData.GetData(0, eCurve) Then Return
            If Not iData.GetData(1, gAxis) Then Return
            If Not iData.GetData(2, gInterval) Then Return

            ' The interval is checked before the curve and axis. Any invalid input ends the solve
            ' silently.
            If Not gInterval.IsValid Then Return

            If Not eCurve.IsValid Then Return
            If Not gAxis.IsValid Then Return

            'Mental Note - Make sure you're always duplicating curves before messing with them. The curves can share reference.
            iCurve = eCurve.Curve.DuplicateCurve
            ' The axis and interval are built as new objects, so RhinoRevolve receives its own
            ' instances rather than the wrapped input data.
            iAxis = New OnLine(gAxis) 'construct a new axis
            iInterval = New OnInterval(gInterval)

            Dim oSurface As OnSurface = RhUtil.RhinoRevolve(iCurve, iAxis, iInterval)

            ' Only a failed revolve adds a message. Success sets output 0 and nothing else.
            If Not (oSurface Is Nothing) Then
                iData.SetData(0, oSurface)
            Else
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Revolution failed")
            End If

        End Sub
#End Region

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{65E52089-A64E-4eb4-A46A-8822887478FF}")
            End Get
        End Property
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_Revolve
            End Get
        End Property
    End Class
End Namespace
