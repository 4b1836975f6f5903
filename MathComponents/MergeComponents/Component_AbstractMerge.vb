' Concatenates several input streams into one output stream. A subclass supplies the input names;
' RegisterInputParams makes one optional generic input per name, and SolveInstance appends each
' input's data list to the single output in index order, so items of input A come before those of
' B.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports System.Windows.Forms

Namespace MergeComponents
    Public MustInherit Class Component_AbstractMerge
        Inherits EH_Component


        Protected MustOverride ReadOnly Property InputVariableNames() As String()
        Public MustOverride Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Public MustOverride Overrides ReadOnly Property ComponentGuid() As System.Guid

#Region " Construction/Destruction "
        Protected Sub New(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
            MyBase.New(sName, sAbbreviation, sDescription, "Logic", "Streams")
        End Sub
#End Region

#Region " Component Setup "
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)

            ' With no names, no inputs are registered and nothing is merged.
            If InputVariableNames Is Nothing Then Return

            Dim iVariableIndex As Integer = 0
            For Each sVariableName As String In InputVariableNames
                ' The count starts at 1, so the second name, B, gets the description "Input stream
                ' #2".
                iVariableIndex += 1
                pManager.Register_GenericParam(String.Format("Stream {0}", sVariableName), sVariableName, "Input stream #" & CStr(iVariableIndex), True)
            Next

            For Each pParam As IEH_Param In m_InputParams
                pParam.OptionalParameter = True
            Next

        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
            pManager.Register_GenericParam("Stream", "S", "Merged stream")
        End Sub
#End Region

#Region " Solution "
        Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
            Dim lOutput As List(Of EH_Object) = m_OutputParams(0).VolatileData

            Dim lInputValues As List(Of EH_Object)
            For iVariable As Integer = 0 To InputParams.Count - 1
                lInputValues = New List(Of EH_Object)
                ' When GetDataList returns False that input is skipped. A new list for each input
                ' keeps one stream's items out of the next.
                If Not iData.GetDataList(iVariable, lInputValues) Then Continue For

                lOutput.AddRange(lInputValues)
            Next
        End Sub
#End Region

    End Class
End Namespace
