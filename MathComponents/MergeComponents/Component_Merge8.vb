' Defines an eight-input merge that concatenates streams A through H in that order.
Imports System.Windows.Forms

Namespace MergeComponents
    Public Class Component_Merge8
        Inherits Component_AbstractMerge

        Protected Overrides ReadOnly Property InputVariableNames() As String()
            Get
                ' Eight names give eight inputs, "Stream A" to "Stream H", numbered 1 to 8 in
                ' their descriptions.
                Return New String() {"A", "B", "C", "D", "E", "F", "G", "H"}
            End Get
        End Property

#Region " Construction/Destruction "
        Public Sub New()
            MyBase.New("Merge 08", "M8", "Merge eight streams into one.")
        End Sub
#End Region

#Region " Component Properties "
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' A fixed literal, so this class reports the same identifier on every call.
                Return New Guid("{A70AA477-0109-4e75-BA73-78725DCA0274}")
            End Get
        End Property
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Merge8
            End Get
        End Property
#End Region

    End Class
End Namespace
