' A Grasshopper component with no inputs that emits a fixed RhMesherSettings preset favouring
' quality over speed. Seams are stitched, refinement is on, and the grid aspect ratio is tighter
' than in the speed preset. The emitted object can feed the Settings input of Mesh BRep.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Imports Grasshopper.Kernel

Namespace MeshUtil

    Public Class Component_MeshSettingsSmoothAndSlower
        Inherits EH_Component

        Public Sub New()
            MyBase.New("Settings (Quality)", _
                       "Smooth", _
                       "Represents 'Smooth & slower' mesh settings.", _
                       "Mesh", _
                       "Triangulation")
        End Sub

#Region " Disable default parameters "

        ''' <summary>
        ''' With no inputs registered, every solve emits an identical settings object.
        ''' </summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            Dim Param_Settings As New Param_RhinoMeshSettings()
            pManager.RegisterParam(Param_Settings, _
                                   "Settings", "S", _
                                   "Smooth mesh settings")
        End Sub

#End Region

        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim Settings As New RhMesherSettings

            ' Stitched seams, refinement on and an aspect ratio of 10 (instead of 20) are what
            ' distinguish this preset from the jagged one.
            Settings.m_bJaggedSeams = False
            Settings.m_bRefine = True
            Settings.m_bSimplePlanes = True
            Settings.m_fAspectRatio = 10.0
            Settings.m_fMaxEdgeLength = 0.0
            Settings.m_fMinEdgeLength = 0.0001
            ' This value is written as the literal 20.0 with no degree-to-radian conversion,
            ' unlike the custom settings component, which converts its angle input.
            Settings.m_fRefineAngle = 20.0
            Settings.m_fMinTolerance = 0.0
            Settings.m_fRelativeTolerance = 0.0
            Settings.m_fTolerance = 0.0
            Settings.m_iGridMaxCount = 400
            Settings.m_iGridMinCount = 16

            OutputParams(0).AddVolatileData(Settings)
        End Sub

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{1B0EE096-CC76-4847-8941-04A9E256DE76}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As Bitmap
            Get
                Return My.Resources.Default_24x24_MeshSettingsSmooth
            End Get
        End Property
    End Class

End Namespace
