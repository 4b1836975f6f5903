' Aligns a list of planes one after another, starting from a master plane. The master is either
' the given plane or a copy of the first valid input plane. Invalid input planes are silently
' dropped. AlignPlanes walks the list, and each plane becomes the reference for the next one.
' AlignPlane keeps each plane's origin and z-axis and only re-derives its x and y axes from the
' reference. The planes are edited in place, which is why the solver works on duplicates.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.OpenNURBS.OnUtil

Imports System.Drawing

Namespace PlaneComponents
Public Class Component_AlignPlanes
    Inherits EH_Component

    Sub New()
        MyBase.New( _
          "Align Planes", _
          "Align", _
          "Align planes by minimizing their serial rotation.", _
          "Vector", _
          "Plane" _
          )
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_PlaneParam("Planes", "P", "Planes to align", True)
        pManager.Register_PlaneParam("Master", "M", "Optional master plane (if omitted the first plane in P is the master plane).", False)
        ' The master input may be left empty.
        pManager(1).OptionalParameter = True
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_PlaneParam("Planes", "P", "Aligned planes")
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim lstIn As New List(Of EH_Plane)
        Dim mstr As EH_Plane = Nothing

        If Not iData.GetDataList(Of EH_Plane)(0, lstIn) Then Exit Sub
        ' The result is ignored on purpose, so mstr stays Nothing when no master is supplied.
        iData.GetData(Of EH_Plane)(1, mstr)

        Dim lstPla As New List(Of EH_Plane)(lstIn.Count)
        For Each p As EH_Plane In lstIn
            If p.IsValid Then lstPla.Add(p.DuplicatePlaneGeometry)
        Next
        If lstPla.Count = 0 Then Exit Sub

        If mstr IsNot Nothing Then
            If Not mstr.IsValid Then mstr = Nothing
        End If
        ' With no usable master, the first plane is aligned to a copy of itself. That falls into
        ' the parallel case and leaves it essentially unchanged.
        If mstr Is Nothing Then mstr = lstPla(0).DuplicatePlaneGeometry

        AlignPlanes(lstPla, mstr)

        For Each p As EH_Plane In lstPla
            ' Each aligned plane goes to output 0 in list order.
            iData.SetData(0, p)
        Next
    End Sub
    ''' <summary>
    ''' Returns False, and changes nothing, when the list or the master is Nothing or the list is
    ''' empty. Otherwise it edits every plane in the list.
    ''' </summary>
    Public Shared Function AlignPlanes(ByVal Planes As List(Of EH_Plane), ByVal Master As EH_Plane) As Boolean
        If Planes Is Nothing Then Return False
        If Master Is Nothing Then Return False
        If Planes.Count = 0 Then Return False

        For i As Integer = 0 To Planes.Count - 1
            AlignPlane(Master, Planes(i))
            ' Each plane is aligned to its already aligned predecessor, not to the original
            ' master. Orientation therefore carries along the chain, so reordering the list
            ' changes the results.
            Master = Planes(i)
        Next

        Return True

    End Function
    ''' <summary>
    ''' B is modified and A is only read. B's origin and z-axis are never changed, and its y-axis is
    ''' always rebuilt as z cross x, which keeps the frame right-handed.
    ''' </summary>
    Private Shared Sub AlignPlane(ByVal A As IOnPlane, ByVal B As OnPlane)
        Select Case A.zaxis.IsParallelTo(B.zaxis, 1.5393804002589986)
            Case 0 'Not parallel, rotate the x-axis along
                Dim xf As New OnXform
                ' This is the rotation that carries A's normal onto B's normal about B's origin.
                ' Applying it to A's x-axis lands that axis in B's plane with the least possible
                ' twist.
                xf.Rotation(A.zaxis, B.zaxis, B.origin)
                Dim vec As New On3dVector(A.xaxis)
                vec.Transform(xf)
                B.xaxis = vec
                B.yaxis = ON_CrossProduct(B.zaxis, B.xaxis)

            Case 1 'Orientation parallel
                Dim d As On3dPoint = B.ClosestPointTo(B.origin + A.xaxis)
                B.xaxis = d - B.origin
                B.xaxis.Unitize()
                B.yaxis = ON_CrossProduct(B.zaxis, B.xaxis)

            ' Reversing the projected x-axis matches a half-turn about the in-plane y direction.
            ' Such a half-turn flips both z and x.
            Case -1 'Orientation anti parallel
                Dim d As On3dPoint = B.ClosestPointTo(B.origin + A.xaxis)
                B.xaxis = B.origin - d
                B.xaxis.Unitize()
                B.yaxis = ON_CrossProduct(B.zaxis, B.xaxis)

        End Select

        ' Keeps the stored plane equation consistent with the edited frame.
        B.UpdateEquation()
    End Sub
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_AlignPlanes
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{2318AEE8-01FE-4ea8-9524-6966023FC622}")
        End Get
    End Property
End Class
End Namespace
