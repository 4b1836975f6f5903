' A Grasshopper component with no inputs that emits a fixed RhMesherSettings preset favouring
' speed over fidelity. Seams are left jagged, refinement is off, and the grid aspect ratio is 20.
' The emitted object can feed the Settings input of Mesh BRep.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Imports Grasshopper.Kernel

Namespace MeshUtil

    Public Class Component_MeshSettingsJaggedAndFaster
        Inherits EH_Component

        Public Sub New()
            MyBase.New("Settings (Speed)", _
                       "Jagged", _
                       "Represents 'Jagged & faster' mesh settings.", _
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
                                   "Coarse mesh settings")
        End Sub

#End Region

        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim Settings As New RhMesherSettings

            ' Jagged seams combined with refinement switched off are the main differences from the
            ' smooth preset, which stitches seams and refines.
            Settings.m_bJaggedSeams = True
            Settings.m_bRefine = False
            Settings.m_bSimplePlanes = True
            Settings.m_fAspectRatio = 20.0
            Settings.m_fMaxEdgeLength = 0.0
            ' The minimum edge length of 0.0001 and the grid count range of 16 to 400 match the
            ' smooth preset. Tolerances and maximum edge length are all zero.
            Settings.m_fMinEdgeLength = 0.0001
            Settings.m_fRefineAngle = 0.0
            Settings.m_fMinTolerance = 0.0
            Settings.m_fRelativeTolerance = 0.0
            Settings.m_fTolerance = 0.0
            Settings.m_iGridMaxCount = 400
            Settings.m_iGridMinCount = 16

            OutputParams(0).AddVolatileData(Settings)
        End Sub

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{255CA3E9-2C1E-443a-A404-E76B5C63F4CB}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As Bitmap
            Get
                Return My.Resources.Default_24x24_MeshSettingsJagged
            End Get
        End Property
    End Class

End Namespace
