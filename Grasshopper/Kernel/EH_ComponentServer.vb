' Finds component and graph types in the host assembly and in .gha files, plus legacy .ehc files
' when a setting enables them, found under the base directory and user-configured folders. It
' caches a lightweight proxy for each type, keyed by Guid, and creates fresh instances on demand.
' ParseAllAssemblies collects the file list, installs assembly-resolve handlers and loads each
' file from raw bytes or by path. ParseAssembly then filters the exported types and registers
' proxies, asking the user when a Guid is already cached. Proxies keep a snapshot of one sample
' instance's id, icon, description and type, so lookups, listings and the ranked search never
' create components.
Imports System.Reflection
Imports System.IO
Imports System.Windows.Forms

Imports Grasshopper.Plugin
Imports Grasshopper.GUI

Imports RMA.Rhino

Namespace Kernel
    ''' <summary>
    ''' Read-only snapshot of one definition type, taken from a live instance. Sorting orders
    ''' proxies by Name using culture-sensitive string comparison.
    ''' </summary>
    Public Class EH_ObjectProxy
        Implements IComparable(Of EH_ObjectProxy)

        Protected m_UUID As Guid
        Protected m_Icon As System.Drawing.Bitmap
        Protected m_Type As System.Type
        Protected m_Expose As Boolean
        ''' <summary>
        ''' Built once in the constructor, so Name, Category and the other text properties keep the
        ''' values the sample instance had then.
        ''' </summary>
        Protected m_Description As IEH_InstanceDescription
        Protected m_AssemblyLocation As String = String.Empty

#Region "constructor"
        ''' <summary>
        ''' Copies the metadata from the instance and keeps its runtime type for later creation. The
        ''' instance itself is not stored.
        ''' </summary>
        Public Sub New(ByVal obj As IEH_DefinitionObject)
            m_UUID = obj.ComponentGuid
            m_Icon = obj.Icon_24x24
            m_Type = obj.GetType
            m_Expose = obj.ExposeInUI
            m_Description = New EH_InstanceDescription(obj)
        End Sub

        Public Sub New(ByVal obj As IEH_DefinitionObject, ByVal asm_location As String)
            Me.New(obj)

            If asm_location Is Nothing Then asm_location = String.Empty
            If asm_location.Length > 0 Then
                asm_location = asm_location.Replace("file:///", "")
                asm_location = asm_location.Replace("/", System.IO.Path.DirectorySeparatorChar)
            End If
            m_AssemblyLocation = asm_location
        End Sub
#End Region

#Region "Variables"
        Public ReadOnly Property AssemblyLocation() As String
            Get
                Return m_AssemblyLocation
            End Get
        End Property

        Public ReadOnly Property [Guid]() As Guid
            Get
                Return m_UUID
            End Get
        End Property

        Public ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return m_Icon
            End Get
        End Property

        Public ReadOnly Property Type() As System.Type
            Get
                Return m_Type
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Builds a new object through the type's public parameterless constructor. The proxy was
        ''' built from an instance of this type, which implements IEH_DefinitionObject, so the cast
        ''' matches.
        ''' </summary>
        Public Function CreateNewInstance() As IEH_DefinitionObject
            Dim I As Object : I = Activator.CreateInstance(m_Type)
            If (I Is Nothing) Then Return Nothing
            Return CType(I, IEH_DefinitionObject)
        End Function

        Public ReadOnly Property ExposeInUI() As Boolean
            Get
                Return m_Expose
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return m_Description.Name
            End Get
        End Property

        Public ReadOnly Property Abbreviation() As String
            Get
                Return m_Description.Abbreviation
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return m_Description.Description
            End Get
        End Property

        Public ReadOnly Property Category() As String
            Get
                Return m_Description.Category
            End Get
        End Property

        Public ReadOnly Property SubCategory() As String
            Get
                Return m_Description.SubCategory
            End Get
        End Property

        Public ReadOnly Property TypeDescription() As IEH_InstanceDescription
            Get
                Return m_Description
            End Get
        End Property

        ''' <summary>
        ''' Ranks proxies by Name alone, so two proxies with equal names compare as 0 whatever their
        ''' Guids.
        ''' </summary>
        Public Function CompareTo(ByVal other As EH_ObjectProxy) As Integer Implements System.IComparable(Of EH_ObjectProxy).CompareTo
            Return (Me.Name.CompareTo(other.Name))
        End Function

    End Class

    ''' <summary>
    ''' Snapshot of one graph type. The type is passed in separately so it can be instantiated again
    ''' without keeping the sample graph.
    ''' </summary>
    Public Class EH_GraphProxy
        Implements IComparable(Of EH_GraphProxy)

        Protected m_name As String, m_desc As String
        Protected m_guid As Guid
        Protected m_type As System.Type
        Protected m_icon As System.Drawing.Image

        Public Sub New(ByVal nGraph As Grasshopper.Kernel.Graphs.IEH_Graph, ByVal T As System.Type)
            m_name = nGraph.Name
            m_desc = nGraph.Description
            m_guid = nGraph.GraphTypeID
            m_icon = nGraph.Icon_16x16
            m_type = T
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return m_desc
            End Get
        End Property

        Public ReadOnly Property GUID() As Guid
            Get
                Return m_guid
            End Get
        End Property

        Public ReadOnly Property Type() As System.Type
            Get
                Return m_type
            End Get
        End Property

        Public ReadOnly Property Icon() As System.Drawing.Image
            Get
                Return m_icon
            End Get
        End Property

        Public Function CompareTo(ByVal other As EH_GraphProxy) As Integer Implements System.IComparable(Of EH_GraphProxy).CompareTo
            ' A proxy compared with Nothing returns 1 for any non-empty name and 0 for an empty
            ' one.
            If other Is Nothing Then Return Me.Name.CompareTo(String.Empty)
            Return m_name.CompareTo(other.m_name)
        End Function

    End Class

    ''' <summary>
    ''' Both caches are SortedLists keyed by Guid, so their Values come out in Guid order, not name
    ''' order, and a Guid can occur only once.
    ''' </summary>
    Public NotInheritable Class EH_ComponentServer
        Protected m_GraphCache As System.Collections.Generic.SortedList(Of Guid, EH_GraphProxy) = _
            New System.Collections.Generic.SortedList(Of Guid, EH_GraphProxy)
        Protected m_ObjectCache As System.Collections.Generic.SortedList(Of Guid, EH_ObjectProxy) = _
            New System.Collections.Generic.SortedList(Of Guid, EH_ObjectProxy)
        ''' <summary>
        ''' Raised once for every Guid conflict, whether the user then skips or replaces. No shown
        ''' code resets it.
        ''' </summary>
        Protected m_DiscardedCount As Integer = 0
        ''' <summary>
        ''' The first entry is always the base directory with one trailing backslash. Doubled
        ''' backslashes are collapsed, e.g. "C:\GH\" becomes "C:\GH\\" and then "C:\GH\". Configured
        ''' folders follow in their stored order. Duplicates are kept, and the base directory is not
        ''' checked for existence.
        ''' </summary>
        Public Shared Function AssemblyDirectories() As List(Of String)
            Dim path_set As New List(Of String)

            path_set.Add(String.Format("{0}\", EH_InstanceServer.BaseDirectory).Replace("\\", "\"))

            Dim csv_dirs As String = EH_InstanceServer.SettingsServer.GetValue("ComponentFolders", "")
            If Not String.IsNullOrEmpty(csv_dirs) Then
                ' The setting holds folders separated by "|", with empty pieces dropped, e.g.
                ' "C:\A||D:\B" gives "C:\A" and "D:\B". Folders that do not exist are skipped.
                Dim dir_pieces() As String = csv_dirs.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)
                If dir_pieces IsNot Nothing Then
                    For Each p As String In dir_pieces
                        If Directory.Exists(p) Then path_set.Add(p)
                    Next
                End If
            End If

            Return path_set
        End Function

        ''' <summary>
        ''' Subfolders are searched too. When enabled, .ehc files come before all .gha files. This
        ''' order matters because the first assembly to register a Guid wins unless the user chooses
        ''' to replace it.
        ''' </summary>
        Public Shared Function AssemblyPaths() As List(Of String)
            ' Let's have a look if we find ".ehc" files in the component directories
            Dim tmp() As String
            Dim component_folder_set As List(Of String) = AssemblyDirectories()
            Dim Assemblies As New List(Of String)

            If EH_InstanceServer.SettingsServer.GetValue("LoadLegacyEHCAssemblies", False) Then
                For Each sFld As String In component_folder_set
                    If Directory.Exists(sFld) Then
                        tmp = Directory.GetFiles(sFld, "*.ehc", SearchOption.AllDirectories)
                        If (tmp IsNot Nothing) Then Assemblies.AddRange(tmp)
                    End If
                Next
            End If

            For Each sFld As String In component_folder_set
                If (Directory.Exists(sFld)) Then
                    tmp = Directory.GetFiles(sFld, "*.gha", SearchOption.AllDirectories)
                    If (tmp IsNot Nothing) Then Assemblies.AddRange(tmp)
                End If
            Next

            Return Assemblies
        End Function

#Region "assembly handling"
        ''' <summary>
        ''' AddressOf on the same instance method gives equal delegates, so
        ''' RemoveAssemblyResolverHandler detaches exactly this subscription.
        ''' </summary>
        Protected Sub AddAssemblyResolverHandler()
            AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveAssembly
        End Sub
        Protected Sub RemoveAssemblyResolverHandler()
            RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveAssembly
        End Sub

        Private Function ResolveAssembly(ByVal sender As Object, ByVal e As ResolveEventArgs) As Assembly
            If e.Name.StartsWith("Rhino_DotNet", StringComparison.OrdinalIgnoreCase) Then
                Return Nothing
            End If

            Dim remote_asm_name As AssemblyName
            Dim rem_asm As Assembly
            Dim L_ASM_NAME As AssemblyName = New AssemblyName(e.Name)

            'First check if the DLL to be resolved is the executing DLL
            Dim rhino_grasshopper_asm As Assembly = Assembly.GetExecutingAssembly()
            If rhino_grasshopper_asm Is Nothing Then Return Nothing
            remote_asm_name = rhino_grasshopper_asm.GetName()
            ' A request without a version never takes this branch and falls through to the
            ' directory scan.
            If L_ASM_NAME.Name.Equals(remote_asm_name.Name, StringComparison.OrdinalIgnoreCase) AndAlso _
            L_ASM_NAME.Version IsNot Nothing AndAlso _
            L_ASM_NAME.Version.Major = remote_asm_name.Version.Major AndAlso _
            L_ASM_NAME.Version.Minor = remote_asm_name.Version.Minor AndAlso _
            L_ASM_NAME.Version.Build = remote_asm_name.Version.Build Then
                Return rhino_grasshopper_asm
            End If

            Dim assembly_dirs As List(Of String) = AssemblyDirectories()

            For Each assm_location As String In assembly_dirs
                Dim all_dlls() As String = Directory.GetFiles(assm_location, "*.dll", SearchOption.AllDirectories)
                If (all_dlls Is Nothing) Then Continue For
                For Each DLL_fileName As String In all_dlls
                    Try
                        ' Native DLLs throw BadImageFormatException when their metadata is read
                        ' and are skipped.
                        remote_asm_name = AssemblyName.GetAssemblyName(DLL_fileName)
                    Catch ex As BadImageFormatException
                        Continue For
                    End Try

                    If remote_asm_name.Name.Equals(L_ASM_NAME.Name, StringComparison.OrdinalIgnoreCase) = True Then
                        ' The file is loaded by path, so later requests for it are served from the
                        ' assembly already loaded.
                        rem_asm = Assembly.LoadFrom(DLL_fileName)
                        Return rem_asm
                    End If
                Next
            Next
            Return Nothing
        End Function
#End Region

        ''' <summary>
        ''' Entry point. It ensures dependencies of plugin files can be resolved from the search
        ''' folders before any file is loaded. The flag chooses byte-array loading over loading by
        ''' path.
        ''' </summary>
        Public Function ParseAllAssemblies(ByVal b_parse_COFF_images As Boolean) As Boolean
            ' make sure, we can resolve all assemblies
            AddAssemblyResolverHandler()
            Dim Assemblies As List(Of String) = AssemblyPaths()

            EH_LogServer.AddMessage(String.Format("Found {0} Component assemblies in search path directories", Assemblies.Count), _
                                    EH_RuntimeMessageType.Info, "EH_ComponentServer::ParseAllAssemblies")

            Return ParseAllAssemblies(Assemblies, b_parse_COFF_images)
        End Function

        ''' <summary>
        ''' The host assembly is parsed before any plugin file, so built-in Guids are registered
        ''' first and a plugin reusing one triggers the conflict prompt. The progress dialog has one
        ''' step for the host plus one per file.
        ''' </summary>
        Protected Function ParseAllAssemblies(ByVal Assemblies As List(Of String), ByVal b_parse_COFF_images As Boolean) As Boolean
            ' walk through list of assemblies and have a look for our component classes
            Dim A As Reflection.Assembly
            Dim iAsm As String

            'set up parser dialog
            Dim pDlg As New EH_ParseAssemblyProgressDialog
            pDlg.Height = 50
            pDlg.Width = 500
            EH_FormPlacementUtil.CenterFormOnScreen(pDlg, True)
            ' Shifts the centred dialog 130 pixels down.
            pDlg.Location = New System.Drawing.Point(pDlg.Left, pDlg.Top + 130)
            pDlg.SetMaxSteps(1 + Assemblies.Count)
            pDlg.SetStep("Loading local assembly...")
            EH_LogServer.AddMessage(String.Format("Parser dialog instantiated"), _
                                    EH_RuntimeMessageType.Info, "EH_ComponentServer::ParseAllAssemblies")

            'parse Grasshopper Assembly
            Dim data_in_bytes() As Byte
            ' Parsed without a path, so proxies from the host assembly have an empty
            ' AssemblyLocation.
            A = System.Reflection.Assembly.GetAssembly(GetType(EH_GrasshopperPlugin))
            Call ParseAssembly(A)

            ' While attached, this handler can answer any unresolved assembly request with the
            ' host assembly. It is detached in the Finally block, even when loading throws.
            AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf Resolve_GHA_Assembly
            Try

            For Each iAsm In Assemblies

                pDlg.SetStep(String.Format("Loading remote assembly {0}...", System.IO.Path.GetFileName(iAsm)))
                ' An assembly loaded from bytes reports no file location, which is why iAsm is
                ' passed to ParseAssembly explicitly. If the read fails, the file is loaded by
                ' path instead.
                If (b_parse_COFF_images = True) Then
                    data_in_bytes = ReadAssembly(iAsm)
                    If data_in_bytes Is Nothing OrElse data_in_bytes.Length = 0 Then
                        EH_LogServer.AddMessage("Assembly could not be loaded as a COFF image", _
                                                EH_RuntimeMessageType.Error)
                        EH_LogServer.AddMessage("Assembly loaded using alternative LoadFrom() method", _
                                                EH_RuntimeMessageType.Info)
                        A = System.Reflection.Assembly.LoadFrom(iAsm)
                    Else
                        A = System.Reflection.Assembly.Load(data_in_bytes)
                    End If
                Else
                    A = System.Reflection.Assembly.LoadFrom(iAsm)
                End If
                ' An exception from loading or parsing any file leaves this loop. After the
                ' Finally block it propagates, and later files are not parsed.
                ParseAssembly(A, iAsm)
            Next
            Finally
                RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf Resolve_GHA_Assembly

                pDlg.Hide()
                pDlg.Dispose()
            End Try

            ' Shown once after all files, not per conflict.
            If (DiscardedProxyCount > 0) Then
                MsgBox(String.Format("{0} classes could not be loaded because of ID conflicts", DiscardedProxyCount) & vbCrLf & _
                    "If you load a file which contains data from one of these" & vbCrLf & _
                    "discarded types, the loading process might fail.", MsgBoxStyle.Exclamation, "Grasshopper loading sequence")
            End If
            ' Returns True whenever the method finishes without an exception.
            Return True
        End Function

        ''' <summary>
        ''' Ignores which assembly was requested and always supplies the assembly defining this
        ''' class.
        ''' </summary>
        Protected Function Resolve_GHA_Assembly(ByVal sender As Object, ByVal args As ResolveEventArgs) As Assembly
            Return System.Reflection.Assembly.GetAssembly(GetType(EH_ComponentServer))
        End Function

        ''' <summary>
        ''' Returns Nothing when the file does not exist. Any exception, including OverflowException
        ''' from Convert.ToInt32 on files over Int32.MaxValue bytes, is logged and also gives
        ''' Nothing, which makes the caller load by path.
        ''' </summary>
        Public Shared Function ReadAssembly(ByVal iPath As String) As Byte()
            If Not File.Exists(iPath) Then Return Nothing

            Dim rtn_ As Byte()
            Try
                Dim fs_ As FileStream
                Dim fi_ As New FileInfo(iPath)
                ReDim rtn_(Convert.ToInt32(fi_.Length))
                fs_ = New FileStream(iPath, FileMode.Open, FileAccess.Read)
                fs_.Read(rtn_, 0, rtn_.Length)
                fs_.Close()
            Catch ex As Exception
                EH_LogServer.AddMessage("Assembly reading failed: " & ex.Message, EH_RuntimeMessageType.Error)
                rtn_ = Nothing
            End Try

            Return rtn_
        End Function

        ''' <summary>
        ''' Only public exported types are checked. Each candidate is instantiated once to read its
        ''' metadata. A type that is both a component and a graph is registered only as a component,
        ''' because that test comes first. Returns False for an assembly with no exported types.
        ''' </summary>
        Protected Function ParseAssembly(ByVal A As Reflection.Assembly, Optional ByVal iPath As String = Nothing) As Boolean
            EH_LogServer.AddMessage(String.Format("Start assembly parsing ({0})", A.FullName), EH_RuntimeMessageType.Info)
            ' Set to Unset for each assembly, so a ReplaceAll or SkipAll choice only applies to
            ' the rest of this assembly.
            Dim solution As EH_GuidConflictSolution = EH_GuidConflictSolution.Unset

            Dim Types() As System.Type = A.GetExportedTypes()
            If (Types Is Nothing) Then Return False
            If (Types.Length = 0) Then Return False

            Dim T As System.Type
            Dim m_IEHDefObj As IEH_DefinitionObject, nDefObj_AL As EH_ObjectProxy
            Dim m_IEHGraph As Graphs.IEH_Graph

            For Each T In Types
                If IsPotentialComponent(T) = True Then
                    'definitions are located in the output folder or sub-folders --> store path
                    EH_LogServer.AddMessage("Potential component type found: " & T.FullName, EH_RuntimeMessageType.Info)
                    m_IEHDefObj = CType(Activator.CreateInstance(T), IEH_DefinitionObject)
                    nDefObj_AL = New EH_ObjectProxy(m_IEHDefObj, iPath)
                    If (IsComponentCached(nDefObj_AL.Guid) = True) Then
                        ' The format swaps the arguments, printing the Guid first and the name in
                        ' braces.
                        EH_LogServer.AddMessage(String.Format("Guid conflict: {1} {{{0}}}", nDefObj_AL.Name, nDefObj_AL.Guid), EH_RuntimeMessageType.Info)
                        m_DiscardedCount += 1
                        ' Passes the cached proxy as A and the newcomer as B. The prompt may
                        ' update solution through ByRef.
                        ConflictSolutionPrompt(m_ObjectCache.Item(nDefObj_AL.Guid), nDefObj_AL, solution)
                        Select Case (solution)
                            ' Unset counts as skipping, so the existing proxy stays cached.
                            Case EH_GuidConflictSolution.SkipAll, EH_GuidConflictSolution.Skip, EH_GuidConflictSolution.Unset
                                Continue For
                            Case Else
                                ' proceed to adding the new component/parameter
                        End Select
                    End If
                    ' Reached for new Guids and for the replace choices. The older proxy is
                    ' dropped.
                    RegisterProxy(nDefObj_AL)
                    EH_LogServer.AddMessage(String.Format("Found new IEH_DefinitionObject instance: {0} {1}", nDefObj_AL.Name, nDefObj_AL.Guid), EH_RuntimeMessageType.Info)
                ElseIf IsPotentialGraph(T) = True Then
                    m_IEHGraph = CType(Activator.CreateInstance(T), Graphs.IEH_Graph)
                    ' Graph duplicates are logged as errors and the first definition is kept. The
                    ' user is never prompted.
                    If m_GraphCache.ContainsKey(m_IEHGraph.GraphTypeID) Then
                        EH_LogServer.AddMessage(String.Format("Duplicate graph definition encountered: {0}", m_IEHGraph.GraphTypeID), _
                                                EH_RuntimeMessageType.Error, "EH_ComponentServer")
                    Else
                        m_GraphCache.Add(m_IEHGraph.GraphTypeID, New EH_GraphProxy(m_IEHGraph, T))
                    End If
                End If
            Next
            ' The +N figure is the total size of the component cache, not the number added by this
            ' assembly.
            EH_LogServer.AddMessage(String.Format("Finished assembly parsing ({0}) +{1}", A.FullName, m_ObjectCache.Count), EH_RuntimeMessageType.Info)
            Return True
        End Function

        ''' <summary>
        ''' These checks are exactly what Activator.CreateInstance(T) in ParseAssembly needs: a
        ''' concrete, non-generic-definition class with a public parameterless constructor that
        ''' implements the interface.
        ''' </summary>
        Protected Shared Function IsPotentialComponent(ByVal T As System.Type) As Boolean
            'check basic requirements
            If T.IsClass = False Then Return False
            If T.IsAbstract = True Then Return False
            If T.IsGenericTypeDefinition = True Then Return False
            If HasEmptyConstructor(T) = False Then Return False
            If GetType(IEH_DefinitionObject).IsAssignableFrom(T) = False Then Return False
            Return True
        End Function

        Protected Shared Function IsPotentialGraph(ByVal T As System.Type) As Boolean
            'check basic requirements
            If T.IsClass = False Then Return False
            If T.IsAbstract = True Then Return False
            If T.IsGenericTypeDefinition = True Then Return False
            If HasEmptyConstructor(T) = False Then Return False
            If GetType(Grasshopper.Kernel.Graphs.IEH_Graph).IsAssignableFrom(T) = False Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Type.GetConstructor with a type array looks only at public instance constructors.
        ''' </summary>
        Protected Shared Function HasEmptyConstructor(ByVal T As System.Type) As Boolean
            Dim ci As System.Reflection.ConstructorInfo = T.GetConstructor(Type.EmptyTypes)
            If (ci Is Nothing) Then Return False
            If (ci.IsPublic = False) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Removing first makes Add replace an existing entry instead of throwing on a duplicate
        ''' key.
        ''' </summary>
        Protected Sub RegisterProxy(ByVal nComp As EH_ObjectProxy)
            RemoveCachedComponent(nComp.Guid)
            m_ObjectCache.Add(nComp.Guid, nComp)
        End Sub

        Public ReadOnly Property DiscardedProxyCount() As Integer
            Get
                Return m_DiscardedCount
            End Get
        End Property

        ''' <summary>
        ''' Once ReplaceAll or SkipAll is chosen, later conflicts return at once without a dialog.
        ''' Otherwise a modal dialog owned by the Rhino main window shows both proxies and writes
        ''' the user's choice back.
        ''' </summary>
        Public Sub ConflictSolutionPrompt(ByVal A As EH_ObjectProxy, ByVal B As EH_ObjectProxy, ByRef solution As EH_GuidConflictSolution)
            If solution = EH_GuidConflictSolution.ReplaceAll Then Exit Sub
            If solution = EH_GuidConflictSolution.SkipAll Then Exit Sub

            Dim mDialog As New EH_ComponentGuidConflictDialog
            mDialog.SetupDialog(A, B)
            EH_FormPlacementUtil.CenterFormOnScreen(mDialog, True)
            mDialog.ShowDialog(RhUtil.RhinoApp.MainWnd)
            solution = mDialog.Solution
            mDialog.Dispose()
        End Sub

        ''' <summary>
        ''' Returns a new list in Guid order, so changing it does not change the cache.
        ''' </summary>
        Public ReadOnly Property ObjectProxyCache() As List(Of EH_ObjectProxy)
            Get
                Dim rtn_list_ As New List(Of EH_ObjectProxy)
                rtn_list_.AddRange(m_ObjectCache.Values)

                Return rtn_list_
            End Get
        End Property

        ''' <summary>
        ''' Holds only the names of proxies exposed in the UI, for text-box autocompletion.
        ''' </summary>
        Public ReadOnly Property ObjectProxyStringCollection() As AutoCompleteStringCollection
            Get
                Dim rtn_list_ As New AutoCompleteStringCollection


                For Each nDefObj As EH_ObjectProxy In m_ObjectCache.Values
                    If nDefObj.ExposeInUI = False Then Continue For
                    rtn_list_.Add(nDefObj.Name)
                Next

                Return rtn_list_
            End Get
        End Property

        ''' <summary>
        ''' Ranks each exposed proxy by its best hit over the space-separated keys. Tier 4 means the
        ''' name starts with a key. Tier 3 means a key starts a later word of the name. Tier 2 means
        ''' a key starts the description or a word in it. Tier 1 means any other substring hit. Each
        ''' tier is sorted by name, then the tiers are joined best first and cut to max_hits.
        ''' max_hits must not be negative; 0 gives an empty list. A blank key gives no hits.
        ''' </summary>
        Public Function FindComponents(ByVal search_key As String, ByVal max_hits As Integer) As List(Of EH_ObjectProxy)

            Dim rtn_lst As New List(Of EH_ObjectProxy)
            Dim sec_lst As New List(Of EH_ObjectProxy)
            Dim third_lst As New List(Of EH_ObjectProxy)
            Dim fourth_lst As New List(Of EH_ObjectProxy)
            ' separate single keys
            Dim search_pieces As String() = search_key.Split(" ".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)


            Dim found As Integer, idx As Integer
            For Each Compo As EH_ObjectProxy In m_ObjectCache.Values
                If Compo.ExposeInUI = False Then Continue For
                found = 0 ' initialize.. no hits so far
                For Each E As String In search_pieces
                    idx = -1 ' initialize
                    ' A name-prefix hit is the best possible score, so the loop stops checking
                    ' further keys.
                    idx = Compo.Name.IndexOf(E, StringComparison.OrdinalIgnoreCase)
                    Select Case idx
                        Case 0
                            found = 4
                            Exit For
                        Case Is > 0
                            ' A hit preceded by a space starts a word, e.g. key "add" in "Vector
                            ' Add" scores 3, while in "Padding" it scores 1.
                            If Compo.Name.Chars(idx - 1) = " "c Then
                                found = Math.Max(found, 3)
                            Else
                                found = Math.Max(found, 1)
                            End If
                        Case Else
                            ' no hit in Name
                    End Select
                    ' Also checked after weaker name hits. A word-start description hit stops the
                    ' loop, e.g. with keys "sum vec", "sum" starting the description of a proxy
                    ' named "Vector" stops at 2 before "vec" could score 4.
                    idx = Compo.Description.IndexOf(E, StringComparison.OrdinalIgnoreCase)
                    Select Case idx
                        Case 0
                            found = Math.Max(found, 2)
                            Exit For
                        Case Is > 0
                            If Compo.Description.Chars(idx - 1) = " "c Then
                                found = Math.Max(found, 2)
                                Exit For
                            Else
                                found = Math.Max(found, 1)
                            End If
                    End Select
                Next

                ' Proxies with no hit in any key are left out.
                Select Case (found)
                    Case 0
                        Continue For
                    Case 1
                        fourth_lst.Add(Compo)
                    Case 2
                        third_lst.Add(Compo)
                    Case 3
                        sec_lst.Add(Compo)
                    Case 4
                        rtn_lst.Add(Compo)
                End Select

            Next

            ' Uses EH_ObjectProxy.CompareTo, so each tier is in name order.
            rtn_lst.Sort()
            ' RemoveRange keeps the first max_hits entries, e.g. 7 hits with max_hits 5 removes 2
            ' from index 5.
            If rtn_lst.Count >= max_hits Then
                rtn_lst.RemoveRange(max_hits, rtn_lst.Count - max_hits)
                Return rtn_lst
            End If

            sec_lst.Sort()
            rtn_lst.AddRange(sec_lst)
            If rtn_lst.Count >= max_hits Then
                rtn_lst.RemoveRange(max_hits, rtn_lst.Count - max_hits)
                Return rtn_lst
            End If

            third_lst.Sort()
            rtn_lst.AddRange(third_lst)

            If rtn_lst.Count >= max_hits Then
                rtn_lst.RemoveRange(max_hits, rtn_lst.Count - max_hits)
                Return rtn_lst
            End If

            fourth_lst.Sort()
            rtn_lst.AddRange(fourth_lst)
            If rtn_lst.Count >= max_hits Then
                rtn_lst.RemoveRange(max_hits, rtn_lst.Count - max_hits)
                Return rtn_lst
            End If

            Return rtn_lst

        End Function

        Public Function IsComponentCached(ByVal id As Guid) As Boolean
            Return m_ObjectCache.ContainsKey(id)
        End Function

        ''' <summary>
        ''' Returns False when the id was not cached.
        ''' </summary>
        Public Function RemoveCachedComponent(ByVal id As Guid) As Boolean
            Return m_ObjectCache.Remove(id)
        End Function

        ''' <summary>
        ''' Unlike ObjectProxyCache, this copy is sorted by graph name.
        ''' </summary>
        Public ReadOnly Property GraphProxyCache() As List(Of EH_GraphProxy)
            Get
                Dim rtn_list_ As New List(Of EH_GraphProxy)
                rtn_list_.AddRange(m_GraphCache.Values)
                rtn_list_.Sort()
                Return rtn_list_
            End Get
        End Property

        Public Function IsGraphCached(ByVal id As Guid) As Boolean
            Return m_GraphCache.ContainsKey(id)
        End Function

        Public Function RemoveCachedGraph(ByVal id As Guid) As Boolean
            Return m_GraphCache.Remove(id)
        End Function

        ''' <summary>
        ''' Creates a new instance on every call from the cached type's parameterless constructor.
        ''' An unknown id gives Nothing.
        ''' </summary>
        Public Function EmitObject(ByVal id As Guid) As IEH_DefinitionObject
            If m_ObjectCache.ContainsKey(id) = True Then
                Dim T As System.Type = m_ObjectCache(id).Type
                Dim temp As Object = Activator.CreateInstance(T)
                Return DirectCast(temp, IEH_DefinitionObject)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Works like EmitObject but uses the graph cache. An unknown id gives Nothing.
        ''' </summary>
        Public Function EmitGraph(ByVal id As Guid) As Grasshopper.Kernel.Graphs.IEH_Graph
            If m_GraphCache.ContainsKey(id) = True Then
                Dim T As System.Type = m_GraphCache(id).Type
                Dim temp As Object = Activator.CreateInstance(T)
                Return DirectCast(temp, Grasshopper.Kernel.Graphs.IEH_Graph)
            Else
                Return Nothing
            End If
        End Function

    End Class

End Namespace
