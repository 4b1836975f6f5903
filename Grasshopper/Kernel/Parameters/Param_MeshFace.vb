' Defines a utility parameter that carries lists of mesh faces for mesh components. It derives
' from EH_Param, so it holds no persistent data and has no prompt methods. It is hidden from the
' user interface and does not preview; otherwise it supplies only a type name, an icon, a help
' page and a fixed GUID.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.Kernel.Types

Namespace Kernel.Parameters

#Region "Param_MeshFace"
    ''' <summary>
    ''' Manages a collection (list) of mesh face parameters.
    ''' </summary>
    Public Class Param_MeshFace
        Inherits EH_Param(Of EH_MeshFace)

        ''' <summary>
        ''' Initializes a new instance of the Param_MeshFace class.
        ''' </summary>
        Public Sub New()
            MyBase.New(New EH_InstanceDescription("Mesh Face", "Face", "Represents a list of 3D Faces", "Params", "Special"))
        End Sub

        ''' <summary>
        ''' Returns a new default EH_MeshFace whenever the base class needs an instance of the type.
        ''' </summary>
        Protected Overrides Function InstantiateT() As EH_MeshFace
            Return New EH_MeshFace
        End Function

        ''' <summary>
        ''' Both this property and PreviewCapable return False, so the parameter is neither offered
        ''' to users directly nor drawn in preview.
        ''' </summary>
        Public Overrides ReadOnly Property ExposeInUI() As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property PreviewCapable() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property TypeName() As String
            Get
                Return "Mesh face"
            End Get
        End Property
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_MeshFaceParameter
            End Get
        End Property

        ''' <summary>
        ''' The help text says the type exposes almost no user control, which matches the hidden and
        ''' non-previewing settings above.
        ''' </summary>
        Protected Friend Overrides Function HtmlHelp_Source() As String
            Dim SR As New GUI.HTML.EH_HtmlFormatter(Me) With {.Title = "Mesh face parameter"}
            SR.Description = "Represents a list of 3D mesh faces. Mesh face parameters are a utility type that is used " & _
                             "for mesh components. It exposes almost no user control."
            SR.ContactURI = "contact@devteam.example"
            SR.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
            Return SR.HtmlFormat
        End Function

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' A constant, so every instance reports the same type identity.
                Return New Guid("{E02B3DA5-543A-46ac-A867-0BA6B0A524DE}")
            End Get
        End Property
    End Class

#End Region

End Namespace
