' Computes world-aligned bounding boxes for a list of geometry and outputs them as boxes.
' SolveInstance reads the Union flag first and then the geometry list. It either folds every
' available box into one union box or sets one box per item. Items whose bounding box comes back
' as Nothing are skipped with a warning, and the solve carries on.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Linq
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Namespace SurfaceComponents
Public Class Component_BoundingBox
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Bounding Box", "BBox", "Solve world oriented geometry bounding boxes.", "Surface", "Primitive")
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{6AA8DA2E-6F25-4585-8B37-AA44609BEB46}")
            '6AA8DA2E-6F25-4585-8B37-AA44609BEB46
        End Get
    End Property
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_BoundingBox
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        pManager.Register_GeometryParam("Content", "C", "Geometry to contain", True)
        ' The last argument gives Union a default of False, so one box per item is produced unless
        ' the input is set.
        pManager.Register_BooleanParam("Union", "U", "Create a single unified box for all objects", False, False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_BoxParam("Box", "B", "World aligned bounding box")
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.EH_Component.EH_IndexList)

        Dim pcGuests As New List(Of IEH_GeometricGoo)
        Dim psUNION As EH_Boolean = Nothing

        ' A missing or invalid Union flag ends the solve before any geometry is read, leaving the
        ' output empty.
        If Not iData.GetData(1, psUNION) Then Exit Sub
        If Not psUNION.IsValid Then Exit Sub
        If Not iData.GetDataList(0, pcGuests) Then Exit Sub 'geometry
        ' An empty geometry list produces no output at all, not an empty box.
        If pcGuests.Count = 0 Then Exit Sub

        If psUNION.Value Then
            ' oUnion stays Nothing until the first usable box arrives, which is how the loop tells
            ' the seeding case from the merging case.
            Dim oUnion As OnBoundingBox = Nothing

            For Each pcGoo In pcGuests
                Dim oBoX As OnBoundingBox = pcGoo.Boundingbox

                'test for validity
                If oBoX Is Nothing Then
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Bounding box for EH_Geometry could not be calculated")
                    Continue For
                End If

                'intialize
                If oUnion Is Nothing Then
                    ' The first valid box seeds the union through a new OnBoundingBox. Every later
                    ' box is merged into it with Union.
                    oUnion = New OnBoundingBox(oBoX)
                    Continue For
                End If

                'add
                oUnion.Union(oBoX)
            Next

            ' If every item failed to give a bounding box, nothing is written to the output.
            If oUnion Is Nothing Then Exit Sub

            Dim psBOX As New EH_Box(oUnion)
            iData.SetData(0, psBOX)
        Else
            For Each pcGoo In pcGuests
                Dim oBoX As OnBoundingBox = pcGoo.Boundingbox

                'test for validity
                If oBoX Is Nothing Then
                    ' Only this item is skipped after the warning. The remaining items still get
                    ' their boxes.
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Bounding box for EH_Geometry could not be calculated")
                    Continue For
                End If

                Dim psBOX As New EH_Box(oBoX)
                iData.SetData(0, psBOX)
            Next
        End If

    End Sub
End Class
End Namespace
