' A modal form that shows two component proxies sharing one ID side by side and records how the
' user wants the conflict handled. The caller passes the loaded and conflicting proxies to
' SetupDialog, which fills one label set per proxy through SetupProxyInfo, then shows the form.
' Each of the four buttons stores a choice in m_solution and closes with OK, and the caller reads
' it back through Solution. If the form is closed any other way, Solution stays Unset.
Imports System
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Reflection

Imports Grasshopper.Kernel

Namespace GUI

  Public Class EH_ComponentGuidConflictDialog

#Region " Form Constructors "
    Public Sub New()
      MyBase.New()

      'This call is required by the Windows Form Designer.
      InitializeComponent()

    End Sub

#End Region

    Private Sub EH_ComponentGuidConflictDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

      EH_ControlTextRenderingUtil.FixTextRenderingDefault(Controls)
      ' Focus starts on Skip rather than on either Replace button.
      btnSkip.Select()

    End Sub

    Public Sub SetupDialog(ByVal cLoaded As EH_ObjectProxy, ByVal cConflicted As EH_ObjectProxy)
      m_loaded = cLoaded
      m_conflict = cConflicted

      ' The doubled braces print literal braces, so the title ends with the shared Guid wrapped in
      ' braces.
      Text = String.Format("Component ID conflict  {{{0}}}", cLoaded.Guid)

      SetupProxyInfo(cLoaded, lblLoadedName, lblLoadedIcon, lblLoadedType, lblLoadedVersion, lblLoadedAssembly)
      SetupProxyInfo(cConflicted, lblConflictingName, lblConflictingIcon, lblConflictingType, lblConflictingVersion, lblConflictingAssembly)
    End Sub
    Protected Shared Sub SetupProxyInfo(ByVal proxy As EH_ObjectProxy, ByVal name_label As Label, ByVal icon_label As Label, ByVal type_label As Label, ByVal version_label As Label, ByVal assembly_label As Label)

      name_label.Text = proxy.Name
      If proxy.Icon IsNot Nothing Then icon_label.Image = proxy.Icon
      type_label.Text = proxy.Type.FullName

      Dim t As Type = proxy.Type
      Dim asm As System.Reflection.Assembly = t.Assembly

      Dim asm_path As String, asm_tmstmp As String

      ' The assembly used for the version always comes from proxy.Type, so the version still shows
      ' when the file is missing and only the path and date fall back to placeholder text.
      If File.Exists(proxy.AssemblyLocation) Then

        asm_path = proxy.AssemblyLocation
        asm_tmstmp = String.Format("{0} {1}", File.GetLastWriteTime(asm_path).ToShortDateString, File.GetLastWriteTime(asm_path).ToLongTimeString)
        Dim path_data As String() = asm_path.Split(Path.DirectorySeparatorChar)
        Dim path_max As Integer = path_data.GetUpperBound(0)
        ' Long paths keep the first segment and the last four, for example C:\a\b\c\d\e\f.dll
        ' splits into 7 parts (upper bound 6) and becomes C:\...\c\d\e\f.dll.
        If path_max > 5 Then

          asm_path = String.Format("{0}\...\{1}\{2}\{3}\{4}", path_data(0), path_data(path_max - 3), path_data(path_max - 2), path_data(path_max - 1), path_data(path_max))

        End If

      Else

        asm_path = "Assembly manifest could not be resolved…"
        asm_tmstmp = "Assembly date could not be resolved…"

      End If
      ' Combines the file's write timestamp with the assembly version in braces.
      version_label.Text = String.Format("{0}    {{{1}}}", asm_tmstmp, asm.GetName().Version)
      assembly_label.Text = asm_path

    End Sub

#Region " Dialog Interface "
    Protected m_loaded As EH_ObjectProxy
    Protected m_conflict As EH_ObjectProxy
    ''' <summary>
    ''' Stays Unset until one of the buttons below overwrites it.
    ''' </summary>
    Protected m_solution As EH_GuidConflictSolution = EH_GuidConflictSolution.Unset
    Public ReadOnly Property LoadedProxy() As EH_ObjectProxy
      Get
        Return m_loaded
      End Get
    End Property
    Public ReadOnly Property ConflictingProxy() As EH_ObjectProxy
      Get
        Return m_conflict
      End Get
    End Property
    Public ReadOnly Property Solution() As EH_GuidConflictSolution
      Get
        Return m_solution
      End Get
    End Property
#End Region

#Region " Control Buttons "

    Private Sub btnReplace_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReplace.Click
      m_solution = EH_GuidConflictSolution.Replace
      ' Setting DialogResult on a modal form closes it, returning control to the caller.
      DialogResult = DialogResult.OK
    End Sub
    Private Sub btnReplaceAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReplaceAll.Click
      m_solution = EH_GuidConflictSolution.ReplaceAll
      DialogResult = DialogResult.OK
    End Sub
    Private Sub btnSkip_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSkip.Click
      m_solution = EH_GuidConflictSolution.Skip
      DialogResult = DialogResult.OK
    End Sub
    Private Sub btnSkipAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSkipAll.Click
      m_solution = EH_GuidConflictSolution.SkipAll
      DialogResult = DialogResult.OK
    End Sub

#End Region

  End Class

End Namespace
