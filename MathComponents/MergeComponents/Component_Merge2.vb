' Defines a two-input merge whose output lists the items of A followed by those of B.
Imports System.Windows.Forms

Namespace MergeComponents
    Public Class Component_Merge2
        Inherits Component_AbstractMerge

        Protected Overrides ReadOnly Property InputVariableNames() As String()
            Get
                ' The array length sets the input count, so A and B become "Input stream #1" and
                ' "Input stream #2".
                Return New String() {"A", "B"}
            End Get
        End Property

#Region " Construction/Destruction "
        Public Sub New()
            MyBase.New("Merge 02", "M2", "Merge two streams into one.")
        End Sub
#End Region

#Region " Component Properties "
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' Parsed from a constant literal, so the identifier is the same on every call.
                Return New Guid("{86866576-6CC0-485a-9CD2-6F7D493F57F7}")
            End Get
        End Property
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Merge2
            End Get
        End Property
#End Region

    End Class
End Namespace
