' Rescales a vector to a requested length while keeping its line of direction. Input 0 is the
' vector and input 1 the amplitude, read in registration order. SolveInstance fetches both before
' validating either and writes nothing when any step fails. The result is built as a new
' On3dVector, and that new object is what gets unitized and scaled.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS

Namespace VectorComponents
Public Class Component_VectorAmplitude
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Amplitude", "Amp", _
                   "Set the amplitude (length) of a vector.", _
                   "Vector", "Vector")
    End Sub

#Region " Params "

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_VectorParam("Vector", "V", "Base vector", False)
        pManager.Register_DoubleParam("Amplitude", "A", _
                                      "Amplitude (length) value", 1.0, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_VectorParam("Vector", "V", "Resulting vector")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

        Dim u As EH_Vector = Nothing
        Dim len As EH_Number = Nothing

        ' Collect data from Grasshopper.
        If Not iData.GetData(0, u) Then Return
        ' Both inputs must arrive; a missing amplitude stops the solve even though the vector was
        ' read.
        If Not iData.GetData(1, len) Then Return

        ' Sanity check.
        If Not u.IsValid Then Return
        If Not len.IsValid Then Return

        ' Perform actual algorithm.
        Dim uNew As New On3dVector(u)
        ' The Unitize return value is not checked. Example: (3,4,0) unitizes to (0.6,0.8,0), and
        ' an amplitude of 10 then scales it to (6,8,0). A negative amplitude reverses the
        ' direction.
        uNew.Unitize()
        uNew *= len.Value

        ' Push data to Grasshopper.
        iData.SetData(0, New EH_Vector(uNew))

    End Sub

 
#End Region

#Region " Menu Icons "

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_VectorAmplitude
        End Get
    End Property

#End Region

#Region " Unique ID "

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{6EC39468-DAE7-4ffa-A766-F2AB22A2C62E}")
        End Get
    End Property

#End Region

End Class
End Namespace
