' Defines a four-input merge that concatenates streams A through D in that order.
Imports System.Windows.Forms

Namespace MergeComponents
    Public Class Component_Merge4
        Inherits Component_AbstractMerge

        Protected Overrides ReadOnly Property InputVariableNames() As String()
            Get
                ' Four names give four inputs, "Stream A" to "Stream D", numbered 1 to 4 in their
                ' descriptions.
                Return New String() {"A", "B", "C", "D"}
            End Get
        End Property

#Region " Construction/Destruction "
        Public Sub New()
            MyBase.New("Merge 04", "M4", "Merge four streams into one.")
        End Sub
#End Region

#Region " Component Properties "
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' Parsed from a constant literal, so every call yields the same identifier.
                Return New Guid("{B5BE5D1F-717F-493c-B958-816957F271FD}")
            End Get
        End Property
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Merge4
            End Get
        End Property
#End Region

    End Class
End Namespace
