' A Grasshopper component that turns one BRep into a single mesh using a meshing-settings input.
' SolveInstance reads the BRep and the settings and checks that both are valid. It converts the
' settings to OnMeshParameters and lets the BRep produce an array of partial meshes. Those partial
' meshes are then merged into one OnMesh output. The settings input accepts the RhMesherSettings
' objects emitted by the settings components in this folder.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace MeshUtil

    Public Class Component_MeshBRep
        Inherits EH_Component

        Public Sub New()
            MyBase.New("Mesh BRep", _
                       "Mesh", _
                       "Create a mesh that approximates BRep geometry", _
                       "Mesh", _
                       "Triangulation")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_BRepParam("BRep", _
                                        "B", _
                                        "Brep geometry", _
                                        False)

            ' The settings parameter is seeded with RhMesherSettings.Default as persistent data,
            ' so input S still has a value when nothing is wired into it.
            Dim Param_Settings As New Param_RhinoMeshSettings()
            Param_Settings.AddPersistentData(RhMesherSettings.Default)
            pManager.RegisterParam(Param_Settings, _
                                   "Settings", "S", _
                                   "Settings to be used by meshing algorithm")
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_MeshParam("Mesh", _
                                        "M", _
                                        "Mesh approximation")
        End Sub

        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim brep As RMA.OpenNURBS.IOnBrep
            Dim mesh, [partial] As RMA.OpenNURBS.OnMesh
            Dim meshes() As RMA.OpenNURBS.OnMesh
            Dim param As RMA.OpenNURBS.OnMeshParameters
            Dim rep_brep As EH_Brep = Nothing
            Dim rep_settings As RhMesherSettings = Nothing

            '-- Receive parameters
            If iData.GetData(0, rep_brep) = False Then Return
            If iData.GetData(1, rep_settings) = False Then Return

            ' Invalid geometry or settings end the solve silently, leaving the output empty and
            ' adding no runtime message.
            If rep_brep.IsValid = False Then Return
            If rep_settings.IsValid = False Then Return

            brep = rep_brep.BRep
            If brep Is Nothing Then Return

            param = rep_settings.ToOnMeshParameters()
            meshes = Nothing
            ' The meshes array is passed as Nothing and filled by CreateMesh. A Nothing or
            ' zero-length result is treated as failure and reported as an error instead of
            ' producing an empty mesh.
            brep.CreateMesh(param, meshes)
            If meshes Is Nothing OrElse meshes.Length = 0 Then
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, _
                                  "Meshing failed")
                Return
            End If

            '-- Append to existing mesh
            mesh = New RMA.OpenNURBS.OnMesh()
            ' Each partial mesh is appended into one fresh mesh, so the output is always a single
            ' mesh however many pieces CreateMesh returned.
            For Each [partial] In meshes
                mesh.Append([partial])
            Next

            '-- Set output
            iData.SetData(0, mesh)
        End Sub

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{60E7DEFA-8B21-4ee1-99AA-A9223D6134FF}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As Bitmap
            Get
                Return My.Resources.Default_24x24_MeshBrep
            End Get
        End Property
    End Class

End Namespace
