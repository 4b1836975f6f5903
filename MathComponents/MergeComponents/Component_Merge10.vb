' Defines a ten-input merge whose inputs A through J are concatenated in that order by the base
' class.
Imports System.Windows.Forms

Namespace MergeComponents
    Public Class Component_Merge10
        Inherits Component_AbstractMerge

        Protected Overrides ReadOnly Property InputVariableNames() As String()
            Get
                ' Each letter becomes an input named "Stream X", so J, the tenth, is described as
                ' "Input stream #10".
                Return New String() {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J"}
            End Get
        End Property

#Region " Construction/Destruction "
        Public Sub New()
            MyBase.New("Merge 10", "M10", "Merge ten streams into one.")
        End Sub
#End Region

#Region " Component Properties "
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' Built from a constant literal, so every call returns the same identifier.
                Return New Guid("{22F66FF6-D281-453c-BD8C-36ED24026783}")
            End Get
        End Property
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Merge10
            End Get
        End Property
#End Region

    End Class
End Namespace
