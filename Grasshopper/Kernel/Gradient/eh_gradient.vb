' Models a colour gradient as a list of grips, each sitting at a factor between 0 and 1 and
' carrying two colours: index 0 applies on its left and index 1 on its right. ColorAt and
' Render_Gradient sort the grips on demand, tracked by m_sorted, and blend each grip's right
' colour into the next grip's left colour. The blend is eased by a cosine curve unless Linear is
' set. The editor calls MouseDown, MouseMove and MouseUp in that order, and they share the drag
' state in m_active_grip, m_newgrip and m_drag_start_x. Write and Read persist the flags and one
' chunk per grip.
Imports System.Drawing.Drawing2D
Imports Grasshopper.Kernel
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.GUI.Colours
Imports GH_IO.Serialization
Imports Grasshopper.Plugin

Namespace Kernel.Gradient
  Public Class EH_Gradient
    Implements GH_IO.GH_ISerializable

#Region " Members "

    Protected m_grips As List(Of EH_GradientGrip)
    ''' <summary>
    ''' False after AddGrip or Read. ColorAt, Render_Gradient and MouseMove sort the list and set it
    ''' True; RemoveGrip keeps the remaining order, so it leaves this alone.
    ''' </summary>
    Protected m_sorted As Boolean = False
    ''' <summary>
    ''' While True the mouse handlers return False at once and Render_Grips draws neither the
    ''' new-grip icon nor the grip markers.
    ''' </summary>
    Protected m_locked As Boolean = False
    Protected m_linear As Boolean = EH_InstanceServer.SettingsServer.GetValue("Gradient_LinearByDefault", False)

    'App State
    Protected m_drag_start_x As Int32
    ''' <summary>
    ''' Grip being pressed or dragged between MouseDown and MouseUp. A grip created from the
    ''' new-grip icon is held here before it is in m_grips, and MouseMove adds or removes it.
    ''' </summary>
    Protected m_active_grip As EH_GradientGrip = Nothing
    ''' <summary>
    ''' True when MouseDown created the active grip, which makes MouseUp open a colour picker for
    ''' it.
    ''' </summary>
    Protected m_newgrip As Boolean = False

#End Region

#Region " Construction & Destruction "

    Public Sub New()
      m_grips = New List(Of EH_GradientGrip)()
    End Sub

    ''' <summary>
    ''' Each grip is cloned through its copy constructor, so editing the copy leaves the source's
    ''' grips untouched. AddGrip clears m_sorted, so the copied sorted flag survives only when the
    ''' source has no grips.
    ''' </summary>
    Public Sub New(ByVal other As EH_Gradient)
      m_grips = New List(Of EH_GradientGrip)()

      m_sorted = other.m_sorted
      m_locked = other.m_locked
      m_linear = other.m_linear

      For Each grip As EH_GradientGrip In other.m_grips
        AddGrip(New EH_GradientGrip(grip))
      Next
    End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' bIntermediate is True mid-interaction, as in dragging or live picker updates. It is False
    ''' for committed changes such as toggling Linear, accepting the editor, or a grip's own
    ''' GripChanged.
    ''' </summary>
    Public Event GradientChanged(ByVal sender As EH_Gradient, ByVal bIntermediate As Boolean)
    Public Sub OnGradientChanged(ByVal bIntermediate As Boolean)
      RaiseEvent GradientChanged(Me, bIntermediate)
    End Sub

    Public Event SelectionChanged(ByVal sender As EH_Gradient, ByVal SelectedGrip As EH_GradientGrip)
    Public Sub OnSelectionChanged()
      OnSelectionChanged(SelectedGrip)
    End Sub
    Public Sub OnSelectionChanged(ByVal bGrip As EH_GradientGrip)
      RaiseEvent SelectionChanged(Me, bGrip)
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Returns the internal list itself, so grips added through it skip the GripChanged
    ''' subscription and the m_sorted reset that AddGrip performs.
    ''' </summary>
    Public ReadOnly Property Grips() As IList(Of EH_GradientGrip)
      Get
        Return m_grips
      End Get
    End Property

    ''' <summary>
    ''' Locking deselects every grip; unlocking restores nothing, and no GradientChanged is raised
    ''' either way.
    ''' </summary>
    Public Property Locked() As Boolean
      Get
        Return m_locked
      End Get
      Set(ByVal newval As Boolean)
        If (m_locked = newval) Then Return

        m_locked = newval

        If (m_locked) Then
          UnselectAllGrips()
        End If
      End Set
    End Property

    Public Property Linear() As Boolean
      Get
        Return m_linear
      End Get
      Set(ByVal newval As Boolean)
        If (m_linear = newval) Then Return

        m_linear = newval
        OnGradientChanged(False)
      End Set
    End Property

#End Region

#Region " Grip Collection Methods "

    ''' <summary>
    ''' Picks a colour that continues the gradient at t from the nearest grips on each side. With
    ''' grips at 0.2 and 0.6, t = 0.3 gives fact = (0.3 - 0.2) / 0.4 = 0.25 between the left grip's
    ''' right colour and the right grip's left colour. No easing is applied here, even when Linear
    ''' is False.
    ''' </summary>
    Public Sub AddGrip(ByVal t As Double)
      Dim left_grip As EH_GradientGrip = NearestGrip(t, EH_GradientGripSide.left)
      Dim right_grip As EH_GradientGrip = NearestGrip(t, EH_GradientGripSide.right)

      If (left_grip Is Nothing AndAlso right_grip Is Nothing) Then
        AddGrip(t, Color.White)
        Return
      End If

      ' Outside the existing range the new grip copies the outer edge it extends: the first grip's
      ' left colour or the last grip's right colour.
      If (left_grip Is Nothing) Then
        AddGrip(t, right_grip(0))
        Return
      End If
      If (right_grip Is Nothing) Then
        AddGrip(t, left_grip(1))
        Return
      End If

      Dim gripdist As Double = right_grip.Factor - left_grip.Factor

      ' Zero distance means t sits exactly on a grip, which counts as both neighbours, so the new
      ' grip takes the midpoint of that grip's two colours.
      If (gripdist = 0) Then
        AddGrip(t, EH_GradientGrip.Blend(left_grip(1), right_grip(0), 0.5))
        Return
      End If

      Dim fact As Double = (t - left_grip.Factor) / gripdist

      AddGrip(t, EH_GradientGrip.Blend(left_grip(1), right_grip(0), fact))
    End Sub
    Public Sub AddGrip(ByVal t As Double, ByVal c As Color)
      AddGrip(New EH_GradientGrip(t, c))
    End Sub
    Public Sub AddGrip(ByVal t As Double, ByVal c0 As Color, ByVal c1 As Color)
      AddGrip(New EH_GradientGrip(t, c0, c1))
    End Sub
    ''' <summary>
    ''' Throws on Nothing, subscribes to the grip's GripChanged so later grip edits raise
    ''' GradientChanged, and marks the list unsorted; adding raises no event itself.
    ''' </summary>
    Public Sub AddGrip(ByVal g As EH_GradientGrip)
      If (g Is Nothing) Then Throw New System.Exception("Gradient grip cannot be a null reference")

      AddHandler g.GripChanged, AddressOf Me.GripChanged
      m_grips.Add(g)

      m_sorted = False
    End Sub
    Public Sub RemoveGrip(ByVal i As Int32)
      RemoveGrip(m_grips(i))
    End Sub
    ''' <summary>
    ''' Unsubscribes before removal. Raises no event and leaves selection flags alone, so callers
    ''' such as MouseMove raise the events.
    ''' </summary>
    Public Sub RemoveGrip(ByVal G As EH_GradientGrip)
      RemoveHandler G.GripChanged, AddressOf Me.GripChanged
      m_grips.Remove(G)
    End Sub

    Private Sub GripChanged(ByVal sender As EH_GradientGrip)
      OnGradientChanged(False)
    End Sub

#End Region

#Region " Selection Management "

    ''' <summary>
    ''' Get returns the first selected grip in list order. Set selects only newval, clears every
    ''' other grip and raises SelectionChanged once if any flag changed; Nothing clears the whole
    ''' selection.
    ''' </summary>
    Public Property SelectedGrip() As EH_GradientGrip
      Get
        For Each grip As EH_GradientGrip In m_grips
          If (grip.Selected) Then Return grip
        Next
        Return Nothing
      End Get
      Set(ByVal newval As EH_GradientGrip)
        If (newval Is Nothing) Then
          UnselectAllGrips()
          Return
        End If

        Dim changed As Boolean = False

        For Each grip As EH_GradientGrip In m_grips
          If (grip Is newval) Then
            If (grip.Selected = False) Then
              grip.Selected = True
              changed = True
            End If
          Else
            If (grip.Selected = True) Then
              grip.Selected = False
              changed = True
            End If
          End If
        Next

        If (changed) Then OnSelectionChanged(newval)
      End Set
    End Property
    ''' <summary>
    ''' Raises SelectionChanged with Nothing once, and only if at least one grip was selected.
    ''' </summary>
    Public Sub UnselectAllGrips()

      Dim changed As Boolean = False

      For Each grip As EH_GradientGrip In m_grips
        If (grip.Selected = True) Then
          changed = True
          grip.Selected = False
        End If
      Next

      If (changed) Then
        OnSelectionChanged(Nothing)
      End If
    End Sub

#End Region

#Region " Gradient Editor GUI "

#Region " New Grip Mousedown "
    ''' <summary>
    ''' A press within 14 pixels of dest's top-left corner, where Render_Grips draws the new-grip
    ''' icon, creates a selected grip at factor 0.05 with a random colour but does not add it yet.
    ''' Any other press picks the grip within 10 pixels. Returns True when a grip became active.
    ''' </summary>
    Public Function MouseDown(ByVal dest As RectangleF, ByVal pt As PointF) As Boolean

      If (m_locked) Then Return False

      ' Stored in screen coordinates, like the comparison in MouseMove, so the drag threshold does
      ' not depend on the space pt is given in.
      m_drag_start_x = Cursor.Position.X

      Dim tmp As Double = ((dest.X - pt.X) ^ 2 + (dest.Y - pt.Y) ^ 2)
      If (tmp < 14 ^ 2) Then
        'Make a new grip
        Dim rnd As New Random()
        UnselectAllGrips()

        m_active_grip = New EH_GradientGrip(0.05, Color.FromArgb(rnd.Next(255), rnd.Next(255), rnd.Next(255)))
        m_active_grip.Selected = True
        m_newgrip = True

        Return True
      Else
        m_newgrip = False

        If (m_grips.Count = 0) Then Return False

        'Otherwise, just return the nearest grip
        m_active_grip = NearestGrip(dest, pt, 10.0)

        ' A miss leaves no active grip, so MouseMove does nothing until the next press.
        If (m_active_grip Is Nothing) Then
          UnselectAllGrips()
          Return False
        End If

        SelectedGrip = m_active_grip

        Return True
      End If

    End Function
#End Region

#Region " Grip Movement "
    ''' <summary>
    ''' Moves under 4 screen pixels from the press are ignored so a click does not shift a grip.
    ''' Once past that, Int32.MinValue marks the threshold as crossed for the rest of the drag.
    ''' </summary>
    Public Function MouseMove(ByVal dest As RectangleF, ByVal pt As PointF) As Boolean

      If (m_locked) Then Return False
      If (m_active_grip Is Nothing) Then Return False

      If (m_drag_start_x <> Int32.MinValue) Then
        Dim dx As Int32 = Math.Abs(m_drag_start_x - Cursor.Position.X)
        If (dx < 4) Then Return False

        m_drag_start_x = Int32.MinValue
      End If

      Dim block As RectangleF = dest
      ' Widens the zone by 200 pixels left and right and 50 above and below. Leaving it removes
      ' the grip, and re-entering puts the same grip back through the block that follows.
      block.Inflate(200, 50)
      Dim changed As Boolean = False

      If Not block.Contains(pt) Then
        'Mouse is too far away -- delete grip if it is ours.
        If (m_grips.Contains(m_active_grip)) Then
          RemoveGrip(m_active_grip)
          OnGradientChanged(True)
          OnSelectionChanged(Nothing)
          Return True
        Else
          Return False
        End If
      End If

      If Not (m_grips.Contains(m_active_grip)) Then
        AddGrip(m_active_grip)
        OnSelectionChanged(m_active_grip)
        changed = True
      End If

      ' With dest.X = 10 and width 200, pt.X = 60 gives 0.25, and pt.X = 250 gives 1.2, which is
      ' clamped to 1.
      Dim t As Double = (pt.X - dest.X) / dest.Width

      If (t < 0.0) Then t = 0.0
      If (t > 1.0) Then t = 1.0

      ' Returns changed rather than False, so a grip that was just added still reports a change.
      If (t = m_active_grip.Factor) Then Return changed

      m_active_grip.Factor = t

      ' Re-sorted at once so the order and m_sorted stay valid after the factor change.
      m_grips.Sort()
      m_sorted = True

      OnGradientChanged(True)

      Return True
    End Function
#End Region

#Region " Mouseup fires Picker "
    ''' <summary>
    ''' The picker opens only for a new grip that made it into the list, meaning it was dragged past
    ''' the threshold and released inside the zone; a plain click on the icon adds nothing. Drag
    ''' state is reset whenever the gradient is unlocked.
    ''' </summary>
    Public Function MouseUp(ByVal dest As RectangleF, ByVal pt As PointF) As Boolean

      If (m_locked) Then Return False

      If (Not m_active_grip Is Nothing) Then
        If (m_grips.Contains(m_active_grip)) Then
          'Display colour picker when left mouse is released
          If (m_newgrip) Then
            DisplayGripColourPicker(m_active_grip)
          End If
        End If
      End If

      m_newgrip = False
      m_active_grip = Nothing

      Return True
    End Function

    ''' <summary>
    ''' Shows a colour picker in a drop-down menu at the cursor, seeded from the grip's left colour,
    ''' and writes each picked colour into that grip.
    ''' </summary>
    Protected Class EH_GradientGripColourPicker
      Protected m_gradient As EH_Gradient
      Protected m_grip As EH_GradientGrip

      Public Sub New(ByVal nGradient As EH_Gradient, ByVal nGrip As EH_GradientGrip)
        m_gradient = nGradient
        m_grip = nGrip
      End Sub

      Public Sub Show()
        If (m_gradient Is Nothing) Then Return
        If (m_grip Is Nothing) Then Return

        Dim picker As New EH_ColourPicker()

        picker.SetColour(m_grip(0), True)
        picker.ChannelSliders = True
        picker.BackColor = SystemColors.Window
        picker.Width = 200
        picker.Height = 260
        picker.FieldSize = 120

        AddHandler picker.ColourChanged, AddressOf Picker_ColourChanged

        Dim menu As New ToolStripDropDownMenu()
        menu.Width = 200

        EH_DefinitionObject.Menu_AppendGenericCustomItem(menu, picker, AddressOf Menu_ColourPickerKeyDown, True, 200, True)

        menu.Show(Cursor.Position)

      End Sub

      ''' <summary>
      ''' Writes both sides, so a grip with two different colours becomes uniform, then reports an
      ''' intermediate change.
      ''' </summary>
      Private Sub Picker_ColourChanged(ByVal sender As EH_ColourPicker, ByVal e As EH_ColourPickerEventArgs)
        m_grip(0) = e.NewColour
        m_grip(1) = e.NewColour
        m_gradient.OnGradientChanged(True)
      End Sub

      Private Sub Menu_ColourPickerKeyDown(ByVal sender As EH_MenuCustomControlCollection, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case (e.KeyCode)
          Case Keys.Enter
          Case Keys.Return
          Case Keys.Escape
          Case Keys.Cancel
        End Select
      End Sub

    End Class

    Public Sub DisplayGripColourPicker(ByVal grip As EH_GradientGrip)

      Dim picker As New EH_GradientGripColourPicker(Me, grip)
      picker.Show()

    End Sub
#End Region

#Region " Spawn form to edit gradient "
    ''' <summary>
    ''' Edits a copy in a modal editor. Only on OK are the flags and grips replaced, with each
    ''' edited grip cloned again so the dialog's objects never enter this list; Cancel changes
    ''' nothing, and the form is disposed either way.
    ''' </summary>
    Public Sub DisplayGradientEditor()

      Dim form As New GUI.EH_GradientEditor()
      form.Gradient = New EH_Gradient(Me)

      EH_FormPlacementUtil.CenterFormOnCursor(form, True)

      If (form.ShowDialog() = DialogResult.OK) Then
        m_grips.Clear()
        m_sorted = False
        m_locked = form.Gradient.m_locked
        m_linear = form.Gradient.m_linear

        For Each grip As EH_GradientGrip In form.Gradient.m_grips
          Me.AddGrip(New EH_GradientGrip(grip))
        Next

        OnSelectionChanged()
        OnGradientChanged(False)
      End If
      form.Dispose()
    End Sub
#End Region

#Region " Grip Hit Check "
    ''' <summary>
    ''' Maps pt.X to a factor and takes the grip nearest by factor. It accepts that grip only if pt
    ''' lies within maxRadius of its centre on dest's midline. For dest at (0,0) sized 100 x 20, a
    ''' grip at 0.5 sits at (50,10); pt (55,14) gives 25 + 16 = 41, under 100, so it hits.
    ''' </summary>
    Public Function NearestGrip(ByVal dest As RectangleF, ByVal pt As PointF, ByVal maxRadius As Double) As EH_GradientGrip

      If (dest.Width <= 1) Then Return Nothing

      Dim nt, ny, tx, rr As Double

      nt = (pt.X - dest.X) / dest.Width
      Dim g As EH_GradientGrip = Me.NearestGrip(nt)

      If (g Is Nothing) Then Return Nothing

      tx = dest.X + g.Factor * dest.Width
      ny = dest.Top + 0.5 * dest.Height

      rr = (tx - pt.X) ^ 2 + (ny - pt.Y) ^ 2

      If (rr > maxRadius ^ 2) Then Return Nothing

      Return g
    End Function

    ''' <summary>
    ''' The strict comparison keeps the earliest grip in list order on ties, and an empty list gives
    ''' Nothing.
    ''' </summary>
    Public Function NearestGrip(ByVal t As Double) As EH_GradientGrip

      Dim rr As Double = Double.MaxValue
      Dim nearest As EH_GradientGrip = Nothing
      Dim dt As Double

      For Each grip As EH_GradientGrip In m_grips
        dt = Math.Abs(grip.Factor - t)
        If (dt < rr) Then
          rr = dt
          nearest = grip
        End If
      Next

      Return nearest
    End Function
    ''' <summary>
    ''' Left accepts factors at most t and right at least t, so a grip exactly at t is found on both
    ''' sides. Returns Nothing when no grip lies on the requested side.
    ''' </summary>
    Public Function NearestGrip(ByVal t As Double, ByVal side As EH_GradientGripSide) As EH_GradientGrip
      If (side = EH_GradientGripSide.either) Then Return NearestGrip(t)

      Dim rr As Double = Double.MaxValue
      Dim nearest As EH_GradientGrip = Nothing
      Dim dt As Double

      Select Case (side)
        Case EH_GradientGripSide.left
          For Each grip As EH_GradientGrip In m_grips
            If (grip.Factor > t) Then Continue For
            dt = t - grip.Factor
            If (dt < rr) Then
              rr = dt
              nearest = grip
            End If
          Next
        Case EH_GradientGripSide.right
          For Each grip As EH_GradientGrip In m_grips
            If (grip.Factor < t) Then Continue For
            dt = grip.Factor - t
            If (dt < rr) Then
              rr = dt
              nearest = grip
            End If
          Next
      End Select

      Return nearest
    End Function
#End Region

#End Region

#Region " Gradient Manipulation "

#Region " Normalize a gradient "
    ''' <summary>
    ''' Rescales factors so the lowest becomes 0 and the highest 1; 0.2, 0.4 and 0.6 become 0, 0.5
    ''' and 1. Order is preserved, so m_sorted stays valid, and no GradientChanged is raised.
    ''' </summary>
    Public Sub Normalize()
      If (m_grips.Count = 0) Then Return

      If (m_grips.Count = 1) Then
        m_grips(0).Factor = 0.5
        Return
      End If

      Dim min, max As Double
      min = Double.MaxValue
      max = Double.MinValue

      For Each grip As EH_GradientGrip In m_grips
        min = Math.Min(min, grip.Factor)
        max = Math.Max(max, grip.Factor)
      Next

      ' Every grip shares one factor, so there is no range to divide by, and all grips are centred
      ' instead.
      If (max = min) Then
        For Each grip As EH_GradientGrip In m_grips
          grip.Factor = 0.5
        Next
      Else
        For Each grip As EH_GradientGrip In m_grips
          grip.Factor = (grip.Factor - min) / (max - min)
        Next
      End If
    End Sub
#End Region

    ''' <summary>
    ''' Sorts lazily, then returns the outer colours outside the grip range and interpolates inside
    ''' it. An empty gradient is white.
    ''' </summary>
    Public Function ColorAt(ByVal t As Double) As Color
      If (m_sorted = False) Then
        m_grips.Sort()
        m_sorted = True
      End If

      Dim iLast As Int32 = m_grips.Count - 1

      If (iLast < 0) Then Return Color.White

      If (t <= m_grips(0).Factor) Then Return m_grips(0)(0)
      If (t >= m_grips(iLast).Factor) Then Return m_grips(iLast)(1)

      For i As Int32 = 0 To iLast - 1
        ' Uses the first segment whose upper grip reaches t. The earlier checks ensure f0 < t <=
        ' f1 there, so the division is never by zero.
        If (m_grips(i + 1).Factor < t) Then Continue For

        Dim f0 As Double = m_grips(i + 0).Factor
        Dim f1 As Double = m_grips(i + 1).Factor
        Dim fo As Double = (t - f0) / (f1 - f0)

        If (Not m_linear) Then
          ' Cosine easing flattens both segment ends: fo = 0.25 becomes 0.5 * (1 - cos(pi/4)),
          ' about 0.146, while 0.5 stays 0.5.
          fo = 0.5 * (1.0 - Math.Cos(fo * Math.PI))
        End If

        Return EH_GradientGrip.Blend(m_grips(i + 0)(1), m_grips(i + 1)(0), fo)
      Next

      ASSERT_Util.ASSERT(False, "Gradient solver reached an invalid line.")
      Return Color.White
    End Function

#Region " Render the gradient "
    ''' <summary>
    ''' With dest.X = 10 and width 200, factors 0.25 and 0.5 give a full-height slice from 60 to
    ''' 110.
    ''' </summary>
    Private Function GradientBlock(ByVal dest As RectangleF, ByVal t0 As Double, ByVal t1 As Double) As RectangleF
      If (dest.Width <= 0) Then Return dest

      Dim ct0, ct1 As Single
      ct0 = dest.X + Convert.ToSingle(t0) * dest.Width
      ct1 = dest.X + Convert.ToSingle(t1) * dest.Width

      Return RectangleF.FromLTRB(ct0, dest.Top, ct1, dest.Bottom)
    End Function

#Region " Render the background "
    Public Sub Render_Background(ByVal g As Graphics, ByVal dest As RectangleF)
      If (dest.Width <= 0) Then Return
      If (dest.Height <= 0) Then Return

      Dim hatch As New HatchBrush(HatchStyle.LargeCheckerBoard, Color.FromArgb(255, 255, 255), Color.FromArgb(240, 240, 240))

      g.FillRectangle(hatch, dest)

      hatch.Dispose()
    End Sub
#End Region

#Region " Render the main gradient "

    Private Function GripPoint(ByVal grip As EH_GradientGrip, ByVal dest As RectangleF) As PointF
      Dim gf As Single = CType(dest.X + grip.Factor * dest.Width, Single)
      Dim gy As Single = 0.5F * (dest.Top + dest.Bottom)
      Return New PointF(gf, gy)
    End Function
    Private Function DistanceTo(ByVal grip As EH_GradientGrip, ByVal dest As RectangleF, ByVal pt As PointF) As Double
      Dim gp As PointF = GripPoint(grip, dest)
      Dim dx, dy As Single
      dx = gp.X - pt.X
      dy = gp.Y - pt.Y
      Return CType(Math.Sqrt(dx * dx + dy * dy), Single)
    End Function

    ''' <summary>
    ''' Draws three parts: a solid fill before the first grip, one brush per segment, and a solid
    ''' fill after the last grip. The caller's smoothing mode is restored at the end.
    ''' </summary>
    Public Sub Render_Gradient(ByVal g As Graphics, ByVal dest As RectangleF)
      If (dest.Width <= 0) Then Return
      If (dest.Height <= 0) Then Return

      Dim iLast As Int32 = m_grips.Count - 1
      If (iLast < 0) Then Return

      If (Not m_sorted) Then
        m_grips.Sort()
        m_sorted = True
      End If

      Dim smth As SmoothingMode = g.SmoothingMode
      g.SmoothingMode = SmoothingMode.None

      Dim block As RectangleF

      If (m_grips(0).Factor > 0.0) Then
        block = GradientBlock(dest, 0.0, m_grips(0).Factor)
        Using fill As New SolidBrush(m_grips(0)(0))
          g.FillRectangle(fill, block)
        End Using
      End If

      For i As Int32 = 0 To iLast - 1
        Dim t0 As Double = m_grips(i + 0).Factor
        Dim t1 As Double = m_grips(i + 1).Factor
        ' Coincident grips give a zero-width segment, which is skipped so the colour switches
        ' sharply there.
        If (t1 <= t0) Then Continue For

        block = GradientBlock(dest, t0, t1)

        If (m_linear) Then
          Dim grad As LinearGradientBrush
          grad = New LinearGradientBrush(block, m_grips(i + 0)(1), m_grips(i + 1)(0), LinearGradientMode.Horizontal)
          ' TileFlipXY mirrors the brush beyond its rectangle, so pixels rounding past the block
          ' edge do not wrap back to the start colour.
          grad.WrapMode = WrapMode.TileFlipXY
          g.FillRectangle(grad, block)
          grad.Dispose()
        Else
          Dim grad As LinearGradientBrush
          Dim mblock As RectangleF = block
          ' The brush spans twice the block, and the bell shape with focus 0.5 reaches the second
          ' colour at its middle, which is the block's right edge. Filling only the first half
          ' gives a smooth S-shaped change.
          mblock.Width *= 2.0F
          grad = New LinearGradientBrush(mblock, m_grips(i + 0)(1), m_grips(i + 1)(0), LinearGradientMode.Horizontal)
          grad.WrapMode = WrapMode.TileFlipXY
          grad.SetSigmaBellShape(0.5F)
          g.FillRectangle(grad, block)
          grad.Dispose()
        End If
      Next

      If (m_grips(iLast).Factor < 1.0) Then
        block = GradientBlock(dest, m_grips(iLast).Factor, 1.0)
        Using fill As New SolidBrush(m_grips(iLast)(1))
          g.FillRectangle(fill, block)
        End Using
      End If

      g.SmoothingMode = smth
    End Sub
#End Region

#Region " Render the gradient Grips "
    ''' <summary>
    ''' Draws the editing overlay: the new-grip icon when unlocked, guide lines along the midline
    ''' when the view scale exceeds 0.5, and the grip markers.
    ''' </summary>
    Public Sub Render_Grips(ByVal g As Graphics, ByVal dest As RectangleF)
      If (dest.Width <= 0) Then Return
      If (dest.Height <= 0) Then Return

      Dim ty As Int32 = CType((0.5 * (dest.Top + dest.Bottom)), Int32)

      'Draw tiny + if writable
      If (Not m_locked) Then
        Dim tx, iy, tw, th As Int32
        tx = Convert.ToInt32(dest.X)
        iy = Convert.ToInt32(dest.Y)
        Using icon As Image = My.Resources.Gradient_NewGrip
          tw = icon.Width
          th = icon.Height
          g.DrawImage(icon, tx, iy, tw, th)
        End Using
      End If

      g.SmoothingMode = SmoothingMode.None
      Dim scaleX As Single = EH_UI_Box.TransformScale(g)
      If (scaleX > 0.5) Then
        'Only draw a measure bar when there is enough space
        Dim scorlight As Int32 = EH_UI_Box.InterpolateAlphaGradient(0.5, 1.0, 0, 100, scaleX)
        Dim scordark As Int32 = EH_UI_Box.InterpolateAlphaGradient(0.5, 1.0, 0, 120, scaleX)
        Dim plig As Pen = New Pen(Color.FromArgb(scorlight, Color.Black))
        Dim pdar As Pen = New Pen(Color.FromArgb(scordark, Color.White))
        g.DrawLine(plig, dest.Left + 1, ty - 1, dest.Right - 1, ty - 1)
        g.DrawLine(pdar, dest.Left + 1, ty + 1, dest.Right - 1, ty + 1)
        plig.Dispose()
        pdar.Dispose()
      End If

      Dim pen As Pen = New Pen(Color.FromArgb(25, Color.Black), 1.0)
      g.DrawLine(pen, dest.Left, ty, dest.Right, ty)
      pen.Dispose()

      If (m_locked = False) Then
        Dim sx As Int32
        g.SmoothingMode = SmoothingMode.HighQuality

        ' All black discs are drawn before any white centre, so overlapping grips keep their white
        ' centres visible. Selected grips get the larger 12 and 8 pixel discs.
        For Each grip As EH_GradientGrip In m_grips
          sx = CType((dest.X + grip.Factor * (dest.Width - 1)), Int32)
          If (grip.Selected) Then
            g.FillEllipse(Brushes.Black, sx - 6, ty - 6, 12, 12)
          Else
            g.FillEllipse(Brushes.Black, sx - 4, ty - 4, 8, 8)
          End If
        Next

        For Each grip As EH_GradientGrip In m_grips
          sx = CType((dest.X + grip.Factor * (dest.Width - 1)), Int32)
          If (grip.Selected) Then
            g.FillEllipse(Brushes.White, sx - 4, ty - 4, 8, 8)
          Else
            g.FillEllipse(Brushes.White, sx - 2, ty - 2, 4, 4)
          End If
        Next

      End If

    End Sub
#End Region

#End Region

#End Region

#Region " IO Methods "
    ''' <summary>
    ''' Writes grips in the list's current order, which may be unsorted; Read clears m_sorted, so
    ''' the order is restored lazily.
    ''' </summary>
    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.GH_ISerializable.Write
      writer.SetBoolean("Locked", m_locked)
      writer.SetBoolean("Linear", m_linear)
      writer.SetInt32("GripCount", m_grips.Count)

      For i As Int32 = 0 To m_grips.Count - 1
        Dim chunk As GH_IWriter = writer.CreateChunk("Grip", i)
        m_grips(i).Write(chunk)
      Next

      Return True
    End Function

    ''' <summary>
    ''' A missing chunk is logged as an error and skipped, so fewer grips than GripCount may load,
    ''' yet True is still returned. No GradientChanged is raised.
    ''' </summary>
    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.GH_ISerializable.Read
      m_locked = reader.GetBoolean("Locked")
      m_linear = reader.GetBoolean("Linear")
      m_sorted = False

      m_grips.Clear()
      Dim i0 As Int32 = reader.GetInt32("GripCount")

      For i As Int32 = 0 To i0 - 1
        Dim chunk As GH_IReader = reader.FindChunk("Grip", i)
        If (chunk Is Nothing) Then
          reader.AddMessage("Gradient Grip chunk missing at: " & i, GH_Message_Type.error)
          Continue For
        End If

        Dim g As New EH_GradientGrip()
        g.Read(chunk)
        AddGrip(g)
      Next

      m_sorted = False

      Return True
    End Function
#End Region

  End Class
End Namespace
