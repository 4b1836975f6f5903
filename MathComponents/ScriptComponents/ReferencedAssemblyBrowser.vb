Imports System.Windows.Forms
Imports System.Reflection

Namespace ScriptComponents
''' <summary>
''' Provides a little ListView which can be used to edit a list of assemblies.
''' The Add and Remove buttons as well as the ListView Control can be modified 
''' within the Windows Forms Designer.
''' </summary>
Public Class ReferencedAssemblyBrowser

    ''' <summary>
    ''' Only the Add and Remove handlers set this, so filling the list through Assemblies does not
    ''' count as a change.
    ''' </summary>
    Private m_changed As Boolean = False
    Private Sub ReferencedAssemblyBrowser_Load(ByVal sender As Object, _
                                               ByVal e As System.EventArgs) _
                            Handles MyBase.Load
        'this method is called every time the form is loaded
        Grasshopper.GUI.EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)

    End Sub
    ''' <summary>
    ''' Get or set the list of assemblies displayed in the editor.
    ''' </summary>
    ''' <value>A list of strings.</value>
    ''' <returns>A list of strings.</returns>
    Public Property Assemblies() As List(Of String)
        Get
            Dim arr As New List(Of String)
            Dim item As Windows.Forms.ListViewItem
            For Each item In Me.lstAssemblies.Items
                arr.Add(item.Tag)
            Next
            Return arr
        End Get
        Set(ByVal value As List(Of String))
            ' The setter replaces the list rather than appending. Paths that fail to load are
            ' dropped silently, so the getter can return fewer paths than were set.
            Me.lstAssemblies.Items.Clear()
            If Not value Is Nothing Then
                Dim path As String
                For Each path In value
                    AddAssemblyToList(path)
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Add an assembly to the list of assemblies to edit
    ''' </summary>
    ''' <param name="path">Fully qualified path to the assembly or name that
    ''' can be resolved (assembly is located in run dir or systemdir or it
    ''' is a framework namespace).</param>
    ''' <returns>True, if the assemly could be loaded, false if not.</returns>
    Protected Function AddAssemblyToList(ByVal path As String) As Boolean

        Try
            ' LoadFrom loads the file into the current app domain so its full name can be read;
            ' any path that fails to load throws, and the Catch returns False so the entry never
            ' reaches the list.
            Dim arr As Assembly = System.Reflection.Assembly.LoadFrom(path)
            If arr Is Nothing Then Return False
            Dim item As New ListViewItem(System.IO.Path.GetFileNameWithoutExtension(path))
            item.SubItems.Add(String.Format("{0}", FindVersion(arr.FullName)))
            item.SubItems.Add(path)
            ' Tag keeps the path exactly as given, and the Assemblies getter reads Tag, so callers
            ' get paths back rather than display names.
            item.Tag = path
            Me.lstAssemblies.Items.Add(item)
            Return True
        Catch ex As Exception
            'In case of an error, return False
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Try to findout the version from the fullname of an assembly.
    ''' </summary>
    ''' <param name="fullname">Fullname of the assembly.</param>
    ''' <returns>String, containing the version or &lt;unknown&gt; when no version
    ''' could be found.</returns>
    Protected Function FindVersion(ByVal fullname As String) As String

        Try
            Dim arr As New AssemblyName(fullname)
            Return arr.Version.ToString
        Catch ex As Exception
            Return "<unknown>"
        End Try

    End Function

    ''' <summary>
    ''' Query whether the user made any changes to the list of assemblies.
    ''' </summary>
    ''' <value>boolean</value>
    ''' <returns>boolean</returns>
    Public ReadOnly Property AssemblySetChanged() As Boolean
        Get
            Return m_changed
        End Get
    End Property

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Using dlg As New OpenFileDialog
        dlg.Title = "Assembly reference"
        dlg.Filter = "DotNET assemblies (*.dll)|*.dll|DotNET executables (*.exe)|*.exe|All Files (*.*)|*.*"
        Dim rc As DialogResult = dlg.ShowDialog
        If rc = Windows.Forms.DialogResult.OK Then
            If AddAssemblyToList(dlg.FileName) Then m_changed = True
        End If
        End Using
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Dim lst As Windows.Forms.ListView.SelectedListViewItemCollection = Me.lstAssemblies.SelectedItems
        If lst Is Nothing Then Exit Sub
        ' A click with nothing selected leaves m_changed untouched.
        If lst.Count = 0 Then Exit Sub

        Dim item As Windows.Forms.ListViewItem
        For Each item In lst
            Me.lstAssemblies.Items.Remove(item)
        Next
        Me.lstAssemblies.Refresh()
        m_changed = True
    End Sub
End Class
End Namespace
