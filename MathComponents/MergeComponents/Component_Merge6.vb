' Defines a six-input merge that concatenates streams A through F in that order.
Imports System.Windows.Forms

Namespace MergeComponents
    Public Class Component_Merge6
        Inherits Component_AbstractMerge

        Protected Overrides ReadOnly Property InputVariableNames() As String()
            Get
                ' Six names give six inputs, "Stream A" to "Stream F", numbered 1 to 6 in their
                ' descriptions.
                Return New String() {"A", "B", "C", "D", "E", "F"}
            End Get
        End Property

#Region " Construction/Destruction "
        Public Sub New()
            MyBase.New("Merge 06", "M6", "Merge six streams into one.")
        End Sub
#End Region

#Region " Component Properties "
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' Parsed from a constant literal, so every call yields the same identifier.
                Return New Guid("{AC9B4FAF-C9D5-4f6a-A5E9-58C0C2CAC116}")
            End Get
        End Property
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Merge6
            End Get
        End Property
#End Region

    End Class
End Namespace
