' A small progress dialog: SetMaxSteps sets the total, and each SetStep call advances the bar by
' one step with new text.
Option Strict On
Option Explicit On
Option Infer Off

Imports RMA.Rhino
Imports RMA.OpenNURBS
Imports Grasshopper.Plugin
Imports Grasshopper.GUI

Namespace GUI
  Partial Public Class EH_ParseAssemblyProgressDialog

#Region "construction"
    Private Sub EH_ParseAssemblyProgressDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
      EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)
      Me.Height = 50
    End Sub
#End Region

#Region "code"
    Public Sub SetMaxSteps(ByVal Steps As Integer)
      barProgress.SetMaxSteps(Steps)
    End Sub
    Public Sub SetStep(ByVal Text As String)
      barProgress.SetStep(barProgress.CurrentStep + 1, Text)
      barProgress.Refresh()
      ' The form is shown on the first step only, and the wait and DoEvents let it paint before
      ' work resumes; later steps only refresh the bar.
      If Not Me.Visible Then
        Me.Show()
        RhUtil.RhinoApp.Wait(0)
        Application.DoEvents()
      End If
    End Sub
#End Region

  End Class
End Namespace
