' Builds a RhMesherSettings object from ten user inputs and emits it for a meshing component such
' as Mesh BRep. SolveInstance reads the inputs by index in their registration order and copies
' them into the settings fields, converting units where needed. It fills the remaining settings
' fields with fixed values. Inputs that are not wired fall back to the defaults registered in
' RegisterInputParams.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Imports Grasshopper.Kernel

Namespace MeshUtil

    Public Class Component_MeshSettingsCustom
        Inherits EH_Component

        Public Sub New()
            MyBase.New("Settings (Custom)", _
                       "Custom Mesh Settings", _
                       "Represents custom mesh settings.", _
                       "Mesh", _
                       "Triangulation")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            ' Registration order sets the input indices 0 to 9 that SolveInstance reads, so
            ' inserting or reordering a parameter here requires matching changes to every GetData
            ' index below. The defaults run True, False, True, 16, 400, 20, 0, 20, 0, 0.
            pManager.Register_BooleanParam("Stitch Seams", _
                                           "Stitch", _
                                           "Edges of adjacent faces are matched up if True.", _
                                           True, False)

            pManager.Register_BooleanParam("Simple Planes", _
                                           "Planes", _
                                           "Planar faces are meshed with a minimum amount of triangles.", _
                                           False, False)

            pManager.Register_BooleanParam("Refine", _
                                           "Refine", _
                                           "Refine the initial grid if it exceeds tolerance accuracy.", _
                                           True, False)

            pManager.Register_IntegerParam("Min Count", _
                                           "Min", _
                                           "Minimum number of quads in the initial grid per face.", _
                                           16, False)

            pManager.Register_IntegerParam("Max Count", _
                                           "Max", _
                                           "Maximum number of quads in the initial grid per face.", _
                                           400, False)

            pManager.Register_DoubleParam("Aspect Ratio", _
                                          "Aspect", _
                                          "Maximum aspect ratio of quads in the initial grid.", _
                                          20.0, False)

            pManager.Register_DoubleParam("Max Distance", _
                                          "Max Dist", _
                                          "Maximum allowed distance between center of edges and underlying surface.", _
                                          0.0, False)

            pManager.Register_DoubleParam("Max Angle", _
                                          "Max Angle", _
                                          "Maximum allowed angle (in degrees) between the normals of two adjacent quads.", _
                                          20.0, False)

            pManager.Register_DoubleParam("Min Edge", _
                                          "Min Edge", _
                                          "Minimum allowed edge length.", _
                                          0.0, False)

            pManager.Register_DoubleParam("Max Edge", _
                                          "Max Edge", _
                                          "Maximum allowed edge length.", _
                                          0.0, False)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            ' The output uses the same Param_RhinoMeshSettings type as the Settings input of Mesh
            ' BRep, which is what lets the two components be wired together.
            Dim Param_Settings As New Param_RhinoMeshSettings()
            pManager.RegisterParam(Param_Settings, _
                                   "Settings", "S", _
                                   "Smooth mesh settings")
        End Sub

        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim width As Double
            Dim angle As Double
            Dim count As Int32
            Dim tolerance As Double
            Dim minCount As Int32
            Dim minEdge As Double
            Dim maxEdge As Double
            Dim Settings As RhMesherSettings

            '-- Receive parameters
            Dim stitch As Boolean
            ' Every input is read the same way: if any GetData call returns False, the solve ends
            ' with no settings emitted.
            If iData.GetData(0, stitch) = False Then Return
            Dim planes As Boolean
            If iData.GetData(1, planes) = False Then Return
            Dim refine As Boolean
            If iData.GetData(2, refine) = False Then Return
            If iData.GetData(3, minCount) = False Then Return
            ' Input 4 (Max Count) is read into count and later stored as the grid maximum. Input 5
            ' (Aspect Ratio) is read into width.
            If iData.GetData(4, count) = False Then Return
            If iData.GetData(5, width) = False Then Return
            ' Input 6 (Max Distance) lands in tolerance and becomes m_fTolerance.
            If iData.GetData(6, tolerance) = False Then Return
            If iData.GetData(7, angle) = False Then Return
            If iData.GetData(8, minEdge) = False Then Return
            If iData.GetData(9, maxEdge) = False Then Return

            '-- Create meshing settings
            Settings = New RhMesherSettings

            ' The input asks whether seams should be stitched, but the field stores the opposite
            ' flag, so the default True gives m_bJaggedSeams = False.
            Settings.m_bJaggedSeams = Not stitch
            Settings.m_bSimplePlanes = planes
            Settings.m_bRefine = refine
            ' The angle input is in degrees and the field takes radians. For the default 20, PI *
            ' (20 / 180) ≈ 0.349.
            Settings.m_fRefineAngle = Math.PI * (angle / 180.0)
            Settings.m_iGridMinCount = minCount
            Settings.m_iGridMaxCount = count
            Settings.m_fMinEdgeLength = minEdge
            Settings.m_fMaxEdgeLength = maxEdge
            ' The aspect ratio comes from the variable named width, which holds input 5.
            Settings.m_fAspectRatio = width
            Settings.m_fTolerance = tolerance
            ' Relative and minimum tolerance are not exposed as inputs and are always zeroed here,
            ' so only the absolute tolerance from Max Distance reaches the settings.
            Settings.m_fRelativeTolerance = 0.0
            Settings.m_fMinTolerance = 0.0

            '-- Set output
            OutputParams(0).AddVolatileData(Settings)
        End Sub

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{4A0180E5-D8F9-46e7-BD34-CED804601462}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As Bitmap
            Get
                Return My.Resources.Default_24x24_MeshSettingsCustom
            End Get
        End Property
    End Class

End Namespace
