' Shows one node of a data structure as a box on a canvas and builds a tree of items, where each
' expanded item owns child items laid out in a row in one direction. Items cache the branch or
' data value that their index points to, and AppropriateCachedPointers refreshes those caches down
' the tree. Selection runs upward: selecting one item marks its siblings and every ancestor group
' as implied. Rendering is done one layer at a time by recursing from the root. RenderGrips
' rebuilds the expand and collapse grips that RespondToMouseDown later hit-tests, so grips only
' respond after a render has run, and dragging one box pulls its neighbours back within
' OrbitRadius.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace GUI.DataStructure

  Partial Public Class EH_DataItem

    Implements IEH_ResponsiveCanvasObject

#Region " Fields "

    ''' <summary>
    ''' The whole structure this item belongs to; Expand passes the same reference to every child,
    ''' so all items in one tree share it.
    ''' </summary>
    Protected m_struct As IEH_DataStructure = Nothing
    ''' <summary>
    ''' The branch this item shows, or the whole structure for the root; left Nothing when the index
    ''' resolves to a data value instead.
    ''' </summary>
    Protected m_branch As IEH_DataStructure = Nothing
    ''' <summary>
    ''' The data value this item shows when its index names data rather than a branch; such an item
    ''' has its children discarded.
    ''' </summary>
    Protected m_goo As IEH_Goo = Nothing

    ''' <summary>
    ''' Nothing only for the root, which is where Root and the upward selection walk stop.
    ''' </summary>
    Protected m_parent As EH_DataItem = Nothing
    ''' <summary>
    ''' Nothing while collapsed; Expand only builds children when this is Nothing and Collapse sets
    ''' it back, so callers check for both Nothing and an empty list.
    ''' </summary>
    Protected m_children As List(Of EH_DataItem)
    ''' <summary>
    ''' Nothing marks the root; for other items it locates the branch or value in m_struct.
    ''' </summary>
    Protected m_index As EH_DataStructureIndex = Nothing

    ''' <summary>
    ''' Unselected, Selected (the clicked item) or SelectionImplied (its siblings and ancestors);
    ''' the Selected property treats both of the last two as selected.
    ''' </summary>
    Protected m_selected As EH_DataItemSelection = EH_DataItemSelection.Unselected
    ''' <summary>
    ''' Direction in which this item was placed away from its parent, fixed at construction.
    ''' </summary>
    Protected m_direction As EH_DataItemDirection = EH_DataItemDirection.Unset
    ''' <summary>
    ''' Direction its children were laid out in, used for the collapse grips and reset to Unset by
    ''' Collapse.
    ''' </summary>
    Protected m_expanddirection As EH_DataItemDirection = EH_DataItemDirection.Unset

    Protected m_box As Rectangle = Rectangle.Empty
    ''' <summary>
    ''' Rebuilt during RenderGrips and hit-tested by Contains and RespondToMouseDown.
    ''' </summary>
    Protected m_grips As New List(Of EH_DataItemGrip)

    ''' <summary>
    ''' Drag state: m_dragstart is the mouse point at press and m_draganchor is the box centre at
    ''' that moment; each move adds the mouse offset to the anchor.
    ''' </summary>
    Protected m_dragging As Boolean = False
    Protected m_dragstart As Point = Point.Empty
    Protected m_draganchor As Point = Point.Empty

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Pen width in pixels of every backbone line, shared by all items.
    ''' </summary>
    Public Shared BackboneWidth As Integer = 10

    ''' <summary>
    ''' Creates a root with no index and no parent, so it binds to the whole structure and starts
    ''' with an empty box that the caller places.
    ''' </summary>
    Public Sub New(ByVal Tree As IEH_DataStructure)
      m_index = Nothing
      m_parent = Nothing
      m_struct = Tree
      m_direction = EH_DataItemDirection.B
      ' The root starts on the selection path, so it draws in the SelectedItems layer until
      ' something else is chosen.
      m_selected = EH_DataItemSelection.SelectionImplied
      Me.AppropriateCachedPointers()
    End Sub
    ''' <summary>
    ''' Creates a child item and places its box beside the parent's box in direction nDir; nParent
    ''' is dereferenced for its box, so it must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal Tree As IEH_DataStructure, ByVal nParent As EH_DataItem, ByVal nIndex As EH_DataStructureIndex, ByVal nDir As EH_DataItemDirection)

      ASSERT(Tree IsNot Nothing, "Cannot construct a child data node without a valid tree reference")
      ASSERT(nIndex IsNot Nothing, "Cannot construct a shild data node without a valid index reference")
      ASSERT(nDir <> EH_DataItemDirection.Unset, "EH_DataItem cannot be constructed with an unset direction")
      m_struct = Tree
      m_direction = nDir
      m_index = nIndex
      m_parent = nParent
      Me.AppropriateCachedPointers()

      ' Starts from a copy of the parent's box, since Rectangle is a value type, and then shifts
      ' it by whole box sizes.
      m_box = nParent.m_box

      ' Example: a parent box of 100x20, direction B and LastIndex 2 give lvl 3, so the copy moves
      ' down by 3*20 + 3*EH_GripPainter.Offset + EH_GripPainter.GripSize while X stays put; L and
      ' T shift toward negative X or Y, R and B toward positive.
      Dim lvl As Integer = nIndex.LastIndex + 1
      Select Case nDir
        Case EH_DataItemDirection.L
          m_box.Offset(-m_box.Width * lvl, 0)
          m_box.Offset(-EH_GripPainter.Offset * lvl, 0)
          m_box.Offset(-EH_GripPainter.GripSize, 0)
        Case EH_DataItemDirection.T
          m_box.Offset(0, -m_box.Height * lvl)
          m_box.Offset(0, -EH_GripPainter.Offset * lvl)
          m_box.Offset(0, -EH_GripPainter.GripSize)
        Case EH_DataItemDirection.B
          m_box.Offset(0, m_box.Height * lvl)
          m_box.Offset(0, EH_GripPainter.Offset * lvl)
          m_box.Offset(0, EH_GripPainter.GripSize)
        Case EH_DataItemDirection.R
          m_box.Offset(m_box.Width * lvl, 0)
          m_box.Offset(EH_GripPainter.Offset * lvl, 0)
          m_box.Offset(EH_GripPainter.GripSize, 0)
      End Select

    End Sub

#End Region

#Region " Setup "

    ''' <summary>
    ''' Re-resolves m_branch and m_goo from m_index, then repeats this for every child, dropping
    ''' children that are Nothing or whose index is no longer valid. An item with an invalid index
    ''' returns with both caches Nothing and leaves its own children untouched.
    ''' </summary>
    Public Sub AppropriateCachedPointers()

      ASSERT(m_struct IsNot Nothing, "EH_DataItem cannot be constructed with a Null DataStructure reference")

      ' Both caches are cleared first so a stale value never survives a failed lookup.
      m_goo = Nothing
      m_branch = Nothing

      If m_index Is Nothing Then
        m_branch = m_struct ' Root node
      Else

        If m_index.IsValid = False Then Return

        ' A copy is used so changing the offset does not alter this item's own index.
        Dim parent_index As New EH_DataStructureIndex(m_index)
        parent_index.Offset = 0 ' Move to parent branch.

        ' A branch at this index wins; only when none exists is a data value looked up, and
        ' finding one turns this into a value item whose children are discarded. If neither
        ' exists, the children are still refreshed below.
        If m_struct.BranchExists(parent_index, m_branch) = False Then
          If m_struct.DataExists(parent_index, m_goo) Then
            m_children = Nothing
            Return
          End If
        End If

      End If

      If m_children IsNot Nothing Then
        ' Walks backward so RemoveAt does not shift entries that have not been visited yet.
        For i As Integer = m_children.Count - 1 To 0 Step -1
          If m_children(i) Is Nothing Then
            m_children.RemoveAt(i)
          Else
            m_children(i).AppropriateCachedPointers()
            ' A child whose index became invalid after the structure changed is dropped; its own
            ' refresh returned early with its caches Nothing.
            If m_children(i).m_index.IsValid = False Then m_children.RemoveAt(i)
          End If
        Next
      End If

    End Sub

    Public Overridable ReadOnly Property [Structure]() As IEH_DataStructure
      Get
        Return m_struct
      End Get
    End Property

    ''' <summary>
    ''' Setting the index does not refresh m_branch or m_goo; AppropriateCachedPointers has to run
    ''' afterwards.
    ''' </summary>
    Public Overridable Property Index() As EH_DataStructureIndex
      Get
        Return m_index
      End Get
      Set(ByVal value As EH_DataStructureIndex)
        m_index = value
      End Set
    End Property
    Public Overridable ReadOnly Property Direction() As EH_DataItemDirection
      Get
        Return m_direction
      End Get
    End Property

    ''' <summary>
    ''' Follows m_parent links recursively up to the item that has no parent.
    ''' </summary>
    Public ReadOnly Property Root() As EH_DataItem
      Get
        If m_parent Is Nothing Then Return Me Else Return m_parent.Root
      End Get
    End Property

#End Region

#Region " Selection Management "

    ''' <summary>
    ''' True for both Selected and SelectionImplied.
    ''' </summary>
    Public ReadOnly Property Selected() As Boolean
      Get
        Return m_selected <> EH_DataItemSelection.Unselected
      End Get
    End Property
    ''' <summary>
    ''' Clears the state of this item and every descendant but leaves ancestors and siblings alone,
    ''' so callers start from Root to clear the whole tree.
    ''' </summary>
    Public Sub Unselect()

      m_selected = EH_DataItemSelection.Unselected
      If m_children Is Nothing Then Return
      For Each item As EH_DataItem In m_children
        If item Is Nothing Then Continue For
        item.Unselect()
      Next

    End Sub
    ''' <summary>
    ''' Marks this item as the clicked one, raises its unselected siblings to SelectionImplied (a
    ''' sibling already Selected keeps that state), then marks the ancestors through ImpliedSelect.
    ''' Callers here unselect the root first, so only one path is lit.
    ''' </summary>
    Public Sub [Select]()

      m_selected = EH_DataItemSelection.Selected

      If m_parent Is Nothing Then Return
      If m_parent.m_children IsNot Nothing Then
        For Each item As EH_DataItem In m_parent.m_children
          If item Is Nothing Then Continue For
          If item.m_selected = EH_DataItemSelection.Unselected Then item.m_selected = EH_DataItemSelection.SelectionImplied
        Next
      End If
      m_parent.ImpliedSelect()

    End Sub
    ''' <summary>
    ''' Marks this item and all of its siblings as implied, overwriting even a Selected sibling,
    ''' then climbs through the parents until the root is reached.
    ''' </summary>
    Protected Sub ImpliedSelect()

      m_selected = EH_DataItemSelection.SelectionImplied

      If m_parent Is Nothing Then Return
      If m_parent.m_children IsNot Nothing Then
        For Each item As EH_DataItem In m_parent.m_children
          If item Is Nothing Then Continue For
          item.m_selected = EH_DataItemSelection.SelectionImplied
        Next
      End If
      m_parent.ImpliedSelect()

    End Sub

#End Region

#Region " Bounds Management "

    ''' <summary>
    ''' Hit test covering the box plus any grips drawn by the last render.
    ''' </summary>
    Public Overridable Function Contains(ByVal pt As Point) As Boolean

      If m_box.Contains(pt) Then Return True
      For Each grip As EH_DataItemGrip In m_grips
        If grip.Contains(pt) Then Return True
      Next
      Return False

    End Function

    Public Overridable Property Box() As Rectangle
      Get
        Return m_box
      End Get
      Set(ByVal value As Rectangle)
        m_box = value
      End Set
    End Property

#End Region

#Region " Expand / Collapse "

    ''' <summary>
    ''' Builds one child item per sub-branch (Twig) or per data value (Leaf) of m_branch, all placed
    ''' in direction dir. Returns False without building anything when already expanded, when there
    ''' is no branch, or when there is nothing to show; on success the selection moves to the first
    ''' child.
    ''' </summary>
    Public Function Expand(ByVal dir As EH_DataItemDirection) As Boolean

      If m_children IsNot Nothing Then Return False
      If m_branch Is Nothing Then Return False
      ' Recorded before the kind is checked, so the early returns below leave it set.
      m_expanddirection = dir

      Select Case m_branch.Kind
        Case EH_DataStructureKind.Twig

          If m_branch.BranchCount = 0 Then Return False
          m_children = New List(Of EH_DataItem)
          Dim ind As EH_DataStructureIndex

          ' Root children get a one-level index idx; deeper children copy this item's index,
          ' append idx and point Offset at the new last entry, so an index of length 2 with idx 3
          ' becomes length 3 with Offset 2.
          For idx As Integer = 0 To m_branch.BranchCount - 1
            ind = Nothing
            If m_index Is Nothing Then
              ind = New EH_DataStructureIndex(idx)
            Else
              ind = New EH_DataStructureIndex(m_index)
              ind.AppendDimension(idx)
              ind.Offset = ind.Indices.Length - 1
            End If
            Dim itmc As New EH_DataItem(m_struct, Me, ind, dir)
            m_children.Add(itmc)
          Next

        Case EH_DataStructureKind.Leaf

          If m_branch.DataCount = 0 Then Return False
          m_children = New List(Of EH_DataItem)
          Dim ind As EH_DataStructureIndex

          ' Same index scheme as the Twig case, but counted over data values instead of
          ' sub-branches.
          For idx As Integer = 0 To m_branch.DataCount - 1
            ind = Nothing
            If m_index Is Nothing Then
              ind = New EH_DataStructureIndex(idx)
            Else
              ind = New EH_DataStructureIndex(m_index)
              ind.AppendDimension(idx)
              ind.Offset = ind.Indices.Length - 1
            End If
            Dim itmc As New EH_DataItem(m_struct, Me, ind, dir)
            m_children.Add(itmc)
          Next

        Case EH_DataStructureKind.Empty

          Return False

      End Select

      ' The Twig and Leaf cases only reach here after adding at least one child, so m_children(0)
      ' exists. The whole tree is unselected first so the new first child becomes the only
      ' Selected item.
      Me.Root.Unselect()
      m_children(0).Select()
      ' Old expand grips are dropped so they cannot be clicked before the next render rebuilds
      ' them.
      m_grips.Clear()
      Return True

    End Function
    ''' <summary>
    ''' Discards all children and their descendants at once; grips are cleared even when nothing was
    ''' expanded, and the return value says whether anything collapsed.
    ''' </summary>
    Public Function Collapse() As Boolean

      m_grips.Clear()

      If m_children Is Nothing Then Return False

      m_children.Clear()
      m_children = Nothing
      m_expanddirection = EH_DataItemDirection.Unset
      Return True

    End Function

#End Region

#Region " Rendering "

    ''' <summary>
    ''' Draws one layer for this item and then the same layer for each child in list order, so a
    ''' caller draws the whole tree by calling this on the root once per layer. Unselected and
    ''' selected items are split into separate layers so a caller can draw the selection path after
    ''' the rest.
    ''' </summary>
    Public Overridable Sub RenderItem(ByVal G As Graphics, ByVal layer As EH_DataDrawLayer, ByVal mode As EH_DataDrawMode)

      If m_struct Is Nothing Then Return

      Select Case layer
        Case EH_DataDrawLayer.Ribbons : Me.RenderGroupRibbon(G, layer, mode)
        Case EH_DataDrawLayer.UnselectedBackbones, _
             EH_DataDrawLayer.SelectedBackbones : Me.RenderBackBone(G, layer, mode)
        Case EH_DataDrawLayer.UnselectedItems
          ' The colon joins both calls into the single-line If, so grips and item are drawn only
          ' for items in the matching state.
          If m_selected = EH_DataItemSelection.Unselected Then Me.RenderGrips(G, layer) : Me.RenderItemUnselected(G, layer, mode)
        Case EH_DataDrawLayer.SelectedItems
          If m_selected <> EH_DataItemSelection.Unselected Then Me.RenderGrips(G, layer) : Me.RenderItemSelected(G, layer, mode)

        Case EH_DataDrawLayer.ItemBox
      End Select

      If m_children Is Nothing Then Return
      If m_children.Count = 0 Then Return

      For i As Integer = 0 To m_children.Count - 1
        m_children(i).RenderItem(G, layer, mode)
      Next

    End Sub
    ''' <summary>
    ''' Draws a polyline from this item's centre through its children's centres in list order. The
    ''' first child's state picks the layer and the colour, and Select and ImpliedSelect mark it
    ''' together with its siblings.
    ''' </summary>
    Private Sub RenderBackBone(ByVal G As Graphics, ByVal layer As EH_DataDrawLayer, ByVal mode As EH_DataDrawMode)

      If m_children Is Nothing Then Return
      If m_children.Count = 0 Then Return
      Select Case layer
        Case EH_DataDrawLayer.SelectedBackbones : If m_children(0).Selected = False Then Return
        Case EH_DataDrawLayer.UnselectedBackbones : If m_children(0).Selected = True Then Return
        Case Else : Return
      End Select

      Dim P As Pen

      Dim GP As New List(Of PointF)
      GP.Add(New PointF(m_box.X + 0.5F * m_box.Width, m_box.Y + 0.5F * m_box.Height))
      For i As Integer = 0 To m_children.Count - 1
        GP.Add(New PointF(m_children(i).m_box.X + 0.5F * m_children(i).m_box.Width - 0.5F, m_children(i).m_box.Y + 0.5F * m_children(i).m_box.Height - 0.5F))
      Next
      If m_children(0).Selected Then
        P = New Pen(Color.Black, BackboneWidth)
      Else
        ' Unselected backbones use black at alpha 50 of 255; the selected path is solid black.
        P = New Pen(Color.FromArgb(50, Color.Black), BackboneWidth)
      End If
      P.LineJoin = Drawing2D.LineJoin.Round
      G.DrawLines(P, GP.ToArray)
      P.Dispose()

    End Sub
    ''' <summary>
    ''' Drawn only by the item that is Selected itself, not implied, so exactly the clicked item's
    ''' sibling group gets a ribbon.
    ''' </summary>
    Private Sub RenderGroupRibbon(ByVal G As Graphics, ByVal layer As EH_DataDrawLayer, ByVal mode As EH_DataDrawMode)

      If m_selected <> EH_DataItemSelection.Selected Then Return
      If m_parent Is Nothing Then Return
      Dim relatives As List(Of EH_DataItem) = m_parent.m_children
      If relatives Is Nothing Then Return
      If relatives.Count = 0 Then Return

      Dim RibbonColor As Color = Color.FromArgb(100, Color.Black)

      ' A lone sibling gets a filled ellipse in its box; two or more siblings get a 40-pixel
      ' round-capped line through all of their centres.
      If relatives.Count = 1 Then

        Dim br As New SolidBrush(RibbonColor)
        G.FillEllipse(br, relatives(0).m_box)
        br.Dispose()

      Else

        Dim P As New Pen(RibbonColor, 40.0F)
        P.LineJoin = Drawing2D.LineJoin.Round
        P.StartCap = LineCap.Round
        P.EndCap = LineCap.Round
        Dim pts As New List(Of Point)
        For i As Integer = 0 To relatives.Count - 1
          ' The Double centre coordinates are converted implicitly to Integer for the Point
          ' constructor.
          pts.Add(New Point(relatives(i).m_box.X + 0.5 * relatives(i).m_box.Width, relatives(i).m_box.Y + 0.5 * relatives(i).m_box.Height))
        Next
        G.DrawLines(P, pts.ToArray)
        P.Dispose()

      End If

    End Sub
    Private Sub RenderItemSelected(ByVal G As Graphics, ByVal layer As EH_DataDrawLayer, ByVal mode As EH_DataDrawMode)

      If m_index Is Nothing Then Return
      If m_goo IsNot Nothing Then

      ElseIf m_branch IsNot Nothing Then

        Select Case m_branch.Kind
          Case EH_DataStructureKind.Empty

          Case EH_DataStructureKind.Twig

        End Select

      End If

    End Sub
    Private Sub RenderItemUnselected(ByVal G As Graphics, ByVal layer As EH_DataDrawLayer, ByVal mode As EH_DataDrawMode)

      If m_index Is Nothing Then Return
      If m_goo IsNot Nothing Then

      ElseIf m_branch IsNot Nothing Then

        Select Case m_branch.Kind
          Case EH_DataStructureKind.Empty

          Case EH_DataStructureKind.Twig

        End Select

      End If

    End Sub
    ''' <summary>
    ''' Rebuilds m_grips from the current state and draws them; RespondToMouseDown and Contains use
    ''' whatever list the last call left.
    ''' </summary>
    Protected Overridable Sub RenderGrips(ByVal G As Graphics, ByVal layer As EH_DataDrawLayer)

      ' Unselected items lose their grips, so nothing on them can be hit.
      If Me.Selected = False Then m_grips.Clear()

      ' A collapsed root shows expand grips on all four sides in whichever item layer runs this;
      ' an expanded root falls through to the normal rules.
      If m_index Is Nothing Then
        m_grips.Clear()
        If m_children Is Nothing Then
          m_grips.Add(New EH_DataItemGrip(m_box, EH_DataItemGripType.Expand, EH_DataItemDirection.L))
          m_grips.Add(New EH_DataItemGrip(m_box, EH_DataItemGripType.Expand, EH_DataItemDirection.T))
          m_grips.Add(New EH_DataItemGrip(m_box, EH_DataItemGripType.Expand, EH_DataItemDirection.R))
          m_grips.Add(New EH_DataItemGrip(m_box, EH_DataItemGripType.Expand, EH_DataItemDirection.B))
          For Each grip As EH_DataItemGrip In m_grips : EH_GripPainter.DrawGrip(G, grip) : Next
          Return
        End If
      End If

      ' Other items draw grips only in the SelectedItems layer and only while selected; items with
      ' no m_branch, such as value items, get none.
      If layer = EH_DataDrawLayer.SelectedItems AndAlso Me.Selected Then
        m_grips.Clear()

        If m_branch IsNot Nothing Then

          If m_children Is Nothing Then
            ' A collapsed branch offers expansion only at right angles to the direction it was
            ' placed in; an item placed with B gets R and L grips.
            Select Case m_direction
              Case EH_DataItemDirection.L, EH_DataItemDirection.R
                m_grips.Add(New EH_DataItemGrip(m_box, EH_DataItemGripType.Expand, EH_DataItemDirection.T))
                m_grips.Add(New EH_DataItemGrip(m_box, EH_DataItemGripType.Expand, EH_DataItemDirection.B))
              Case EH_DataItemDirection.T, EH_DataItemDirection.B
                m_grips.Add(New EH_DataItemGrip(m_box, EH_DataItemGripType.Expand, EH_DataItemDirection.R))
                m_grips.Add(New EH_DataItemGrip(m_box, EH_DataItemGripType.Expand, EH_DataItemDirection.L))
            End Select
          Else
            ' An expanded branch gets a collapse grip on its own box and, when its first child is
            ' on the selection path, a second one on its last child's box.
            m_grips.Add(New EH_DataItemGrip(m_box, EH_DataItemGripType.CollapseNear, m_expanddirection))
            If m_children.Count > 0 AndAlso m_children(0).Selected Then m_grips.Add(New EH_DataItemGrip(m_children(m_children.Count - 1).m_box, EH_DataItemGripType.CollapseFar, m_expanddirection))
          End If
        End If

        For Each grip As EH_DataItemGrip In m_grips : EH_GripPainter.DrawGrip(G, grip) : Next

      End If
    End Sub

#End Region

    ''' <summary>
    ''' Key events are not handled by data items.
    ''' </summary>
    Public Function RespondToKeyDown(ByVal sender As EH_Canvas, ByVal e As KeyEventArgs) As EH_ObjectResponse Implements IEH_ResponsiveCanvasObject.RespondToKeyDown
      Return EH_ObjectResponse.Ignore
    End Function
    Public Function RespondToKeyUp(ByVal sender As EH_Canvas, ByVal e As KeyEventArgs) As EH_ObjectResponse Implements IEH_ResponsiveCanvasObject.RespondToKeyUp
      Return EH_ObjectResponse.Ignore
    End Function
    Public Function RespondToMouseDoubleClick(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse Implements IEH_ResponsiveCanvasObject.RespondToMouseDoubleClick
      Return EH_ObjectResponse.Ignore
    End Function
    ''' <summary>
    ''' Children are asked first, last one first, so the item drawn last and therefore on top gets
    ''' the click; the first answer that is not Ignore ends the search. Grips from the last render
    ''' are tested next, and finally a padded-in box starts a drag.
    ''' </summary>
    Public Function RespondToMouseDown(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse Implements IEH_ResponsiveCanvasObject.RespondToMouseDown

      If m_children IsNot Nothing Then
        For i As Integer = m_children.Count - 1 To 0 Step -1
          Dim item As EH_ObjectResponse = m_children(i).RespondToMouseDown(sender, e)
          If item <> EH_ObjectResponse.Ignore Then Return item
        Next
      End If

      Dim cpt As New Point(e.CanvasX, e.CanvasY)

      ' Check if the mouse is within a grip region
      For Each g As EH_DataItemGrip In m_grips
        If g Is Nothing Then Continue For
        If g.Contains(cpt) Then
          Select Case g.m_type
            Case EH_DataItemGripType.Expand
              ' Expanding or collapsing ends the interaction at once instead of starting a drag.
              Me.Expand(g.m_direction)
              Return EH_ObjectResponse.Release
            Case EH_DataItemGripType.CollapseNear, EH_DataItemGripType.CollapseFar
              Me.Collapse()
              Return EH_ObjectResponse.Release
          End Select
        End If
      Next

      ' Otherwise check the bounds of the data item
      Dim B As Rectangle = m_box
      ' For example, a padding of 3 makes a 100x20 box test as 94x14 around the same centre.
      B.Inflate(-EH_GripPainter.Padding, -EH_GripPainter.Padding)


      If B.Contains(cpt) Then

        m_dragging = True
        m_dragstart = cpt
        ' The box centre at press time; every move is measured against this, not against the
        ' previous move.
        m_draganchor.X = 0.5 * (m_box.Left + m_box.Right)
        m_draganchor.Y = 0.5 * (m_box.Top + m_box.Bottom)

        ' Clicking an item makes it the only Selected one in the tree.
        Me.Root.Unselect()
        Me.Select()

        Return EH_ObjectResponse.Capture


      Else

        Return EH_ObjectResponse.Ignore

      End If

    End Function
    ''' <summary>
    ''' Children get the event first, as in RespondToMouseDown. While dragging, the centre follows
    ''' the mouse offset: anchor (50,50), press at (55,52) and the mouse at (65,60) give
    ''' MoveTo(60,58).
    ''' </summary>
    Public Function RespondToMouseMove(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse Implements IEH_ResponsiveCanvasObject.RespondToMouseMove

      If m_children IsNot Nothing Then
        For i As Integer = m_children.Count - 1 To 0 Step -1
          Dim item As EH_ObjectResponse = m_children(i).RespondToMouseMove(sender, e)
          If item <> EH_ObjectResponse.Ignore Then Return item
        Next
      End If

      If m_dragging Then
        Dim cpt As New Point(e.CanvasX, e.CanvasY)
        Dim dx As Integer = cpt.X - m_dragstart.X
        Dim dy As Integer = cpt.Y - m_dragstart.Y
        Me.MoveTo(m_draganchor.X + dx, m_draganchor.Y + dy)

        Return EH_ObjectResponse.Capture
      Else
        Return EH_ObjectResponse.Ignore
      End If

    End Function
    ''' <summary>
    ''' Ends any drag on this item and every descendant; the children's answers are ignored and
    ''' Release is always returned.
    ''' </summary>
    Public Function RespondToMouseUp(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse Implements IEH_ResponsiveCanvasObject.RespondToMouseUp

      m_dragging = False

      If m_children IsNot Nothing Then
        For i As Integer = m_children.Count - 1 To 0 Step -1
          Dim item As EH_ObjectResponse = m_children(i).RespondToMouseUp(sender, e)
        Next
      End If
      Return EH_ObjectResponse.Release

    End Function

#Region " Particle Utility "

    ''' <summary>
    ''' Fills universe with particles for this item and every descendant, depth first, each child
    ''' added before its own descendants.
    ''' </summary>
    Public Sub AppendToParticleUniverse(ByVal universe As List(Of EH_DataItemParticle))

      Dim p1 As New EH_DataItemParticle(Me)
      universe.Add(p1)
      Me.AppendToParticleUniverse(universe, p1)

    End Sub
    ''' <summary>
    ''' Adds one particle per child and links them in both directions: the parent with the first
    ''' child, and each child with its next sibling, so children a, b, c give root-a, a-b and b-c.
    ''' This is the same chain that RenderBackBone draws.
    ''' </summary>
    Protected Sub AppendToParticleUniverse(ByVal universe As List(Of EH_DataItemParticle), ByVal root_node As EH_DataItemParticle)

      Dim p As EH_DataItemParticle = Nothing
      Dim relatives As New List(Of EH_DataItemParticle)
      If m_children IsNot Nothing Then
        For Each item As EH_DataItem In m_children
          p = New EH_DataItemParticle(item)
          relatives.Add(p)
          universe.Add(p)
          item.AppendToParticleUniverse(universe, p)
        Next
        If relatives.Count > 0 Then root_node.AddAnchor(relatives(0))
        If relatives.Count > 0 Then relatives(0).AddAnchor(root_node)
        For i As Integer = 0 To relatives.Count - 1

          If i < relatives.Count - 1 Then relatives(i).AddAnchor(relatives(i + 1))
          If i > 0 Then relatives(i).AddAnchor(relatives(i - 1))

        Next
      End If

    End Sub

    ''' <summary>
    ''' Pulls neighbours back to within OrbitRadius of this item's centre and recurses from each
    ''' moved item. The flags passed on keep the walk from turning back: a child repairs its younger
    ''' siblings and its children, a parent repairs its siblings and its own parent, and an older
    ''' sibling carries on toward the first child.
    ''' </summary>
    Protected Sub RepairChain(ByVal bRepairYoungerSiblings As Boolean, _
                               ByVal bRepairOlderSiblings As Boolean, _
                               ByVal bRepairChildren As Boolean, _
                               ByVal bRepairParent As Boolean)

      ' Integer centre, converted implicitly from the Double product.
      Dim cx As Integer = 0.5 * (m_box.Left + m_box.Right)
      Dim cy As Integer = 0.5 * (m_box.Top + m_box.Bottom)

      If bRepairChildren Then
        If m_children IsNot Nothing Then
          If m_children.Count > 0 Then
            m_children(0).ProjectToOrbit(cx, cy)
            m_children(0).RepairChain(True, False, True, False)
          End If
        End If
      End If

      If bRepairParent Then
        If m_parent IsNot Nothing Then
          Dim indx As Integer = m_parent.m_children.IndexOf(Me)
          If indx = 0 Then ' Allow only the first child to repair the parent
            m_parent.ProjectToOrbit(cx, cy)
            m_parent.RepairChain(True, True, False, True)
          End If
        End If
      End If

      If bRepairYoungerSiblings Then
        If m_parent IsNot Nothing Then
          Dim indx As Integer = m_parent.m_children.IndexOf(Me)
          ' The last child has no younger sibling, so the chain stops there.
          If indx < m_parent.m_children.Count - 1 Then
            m_parent.m_children(indx + 1).ProjectToOrbit(cx, cy)
            m_parent.m_children(indx + 1).RepairChain(True, False, True, False)
          End If
        End If
      End If

      If bRepairOlderSiblings Then
        If m_parent IsNot Nothing Then
          Dim indx As Integer = m_parent.m_children.IndexOf(Me)
          If indx > 0 Then
            m_parent.m_children(indx - 1).ProjectToOrbit(cx, cy)
            m_parent.m_children(indx - 1).RepairChain(False, True, True, True)
          End If
        End If
      End If

    End Sub

    ''' <summary>
    ''' Centres the box on (x, y) and pulls the rest of the chain after it.
    ''' </summary>
    Public Sub MoveTo(ByVal x As Integer, ByVal y As Integer)

      ' Integer division keeps the size; for an odd width such as 21 with x 100, X becomes 90 and
      ' the true centre sits at 100.5.
      m_box.X = x - m_box.Width \ 2
      m_box.Y = y - m_box.Height \ 2
      ' All four directions are repaired because the moved item can sit anywhere in the chain.
      Me.RepairChain(True, True, True, True)

    End Sub

    ''' <summary>
    ''' Distance at which the particle anchors stop pulling (EH_DataItemParticle), used as the
    ''' length of the links of a dragged chain.
    ''' </summary>
    Public Shared OrbitRadius As Integer = 40

    ''' <summary>
    ''' An item further than OrbitRadius from the centre (cx, cy) is pulled in along the line
    ''' between the two until it lies on that orbit. Nearer items stay where they are.
    ''' </summary>
    Protected Sub ProjectToOrbit(ByVal cx As Integer, ByVal cy As Integer)

      Dim x As Single = 0.5F * (m_box.Left + m_box.Right) - cx
      Dim y As Single = 0.5F * (m_box.Top + m_box.Bottom) - cy
      Dim d As Single = VectorLength(x, y)
      ' Also guards the division below, since d can only be 0 for an item that is already inside
      ' the orbit.
      If d <= OrbitRadius Then Return

      ' Example: OrbitRadius 40 and an offset of (60, 80) give d 100 and f 0.4, so the new centre
      ' is (cx+24, cy+32).
      Dim f As Single = OrbitRadius / d
      m_box.X = CInt(cx + x * f) - m_box.Width \ 2
      m_box.Y = CInt(cy + y * f) - m_box.Height \ 2

    End Sub

    ''' <summary>
    ''' Euclidean length; the ByRef arguments are only read, and the Double result of Math.Sqrt is
    ''' narrowed to Single.
    ''' </summary>
    Protected Function VectorLength(ByRef x As Single, ByRef y As Single) As Single

      Dim sq_ As Single = x * x + y * y
      Return Math.Sqrt(sq_)

    End Function

#End Region

  End Class

End Namespace
