' Defines a three-input merge whose output holds the items of A, then B, then C.
Imports System.Windows.Forms

Namespace MergeComponents
    Public Class Component_Merge3
        Inherits Component_AbstractMerge

        Protected Overrides ReadOnly Property InputVariableNames() As String()
            Get
                ' Three names give three inputs, and C, the last, is described as "Input stream
                ' #3".
                Return New String() {"A", "B", "C"}
            End Get
        End Property

#Region " Construction/Destruction "
        Public Sub New()
            MyBase.New("Merge 03", "M3", "Merge three streams into one.")
        End Sub
#End Region

#Region " Component Properties "
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' A fixed literal, so this class always reports the same identifier.
                Return New Guid("{481F0339-1299-43ba-B15C-C07891A8F822}")
            End Get
        End Property
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Merge3
            End Get
        End Property
#End Region

    End Class
End Namespace
