' Defines a five-input merge that concatenates streams A through E in that order.
Imports System.Windows.Forms

Namespace MergeComponents
    Public Class Component_Merge5
        Inherits Component_AbstractMerge

        Protected Overrides ReadOnly Property InputVariableNames() As String()
            Get
                ' Five names give five inputs, "Stream A" to "Stream E", numbered 1 to 5 in their
                ' descriptions.
                Return New String() {"A", "B", "C", "D", "E"}
            End Get
        End Property

#Region " Construction/Destruction "
        Public Sub New()
            MyBase.New("Merge 05", "M5", "Merge five streams into one.")
        End Sub
#End Region

#Region " Component Properties "
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' A fixed literal, so this class reports the same identifier on every call.
                Return New Guid("{F4B0F7B4-5A10-46c4-8191-58D7D66FFDFF}")
            End Get
        End Property
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Merge5
            End Get
        End Property
#End Region

    End Class
End Namespace
