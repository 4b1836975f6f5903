' Holds one object being laid out and two force parts acting on it: a pull from
' ConstructLinkForces toward the sources wired into its parameters, and a push from
' ConstructNodeForces away from other objects. AdjustTarget adds both and moves the object's
' pivot, so both construct calls must run first in each step.
Imports System.Drawing

Namespace Kernel.Sorting

  Public Class EH_NetworkNode

    Protected m_target As IEH_DefinitionObject
    Protected m_pivot As System.Drawing.PointF
    ''' <summary>
    ''' Pull holds link attraction and push holds repulsion; each pair is reset only by its own
    ''' construct call.
    ''' </summary>
    Protected m_pull_x As Single
    Protected m_pull_y As Single
    Protected m_push_x As Single
    Protected m_push_y As Single

    ''' <summary>
    ''' A node for obj; its pivot is taken from the object's attributes at this moment.
    ''' </summary>
    Public Sub New(ByVal obj As IEH_DefinitionObject)
      m_target = obj
      If (obj IsNot Nothing) AndAlso (obj.Attributes IsNot Nothing) Then m_pivot = obj.Attributes.Pivot
    End Sub

    Public Sub ConstructLinkForces()

      'Clear
      m_pull_x = 0.0F
      m_pull_y = 0.0F

      'Check all attributes
      Dim attribs As New List(Of IEH_Attributes)
      m_target.Attributes.AppendToAttributeTree(attribs)
      For Each att As IEH_Attributes In attribs

        'Check if the attributes pertain to a parameter
        If (TypeOf (att.Owner) Is IEH_Param) Then
          Dim param As IEH_Param = DirectCast(att.Owner, IEH_Param)

          'Grab the inputgrip of the parameter attributes
          Dim ipt As PointF = param.Attributes.InputGrip

          'Grab the outputgrip of a parameter source
          Dim opt As PointF = PointF.Empty
          For Each src As IEH_Param In param.Sources

            opt = src.Attributes.OutputGrip

            'I ain't touching no famous equations, rather go with procedural code.
            Dim dx As Single, dy As Single, d2 As Single, d As Single, f As Single
            dx = opt.X - ipt.X
            dy = opt.Y - ipt.Y
            d2 = dx * dx + dy * dy
            ' Coincident grips give no direction, so they are skipped rather than divided by zero.
            If (d2 = 0.0F) Then Continue For
            ' The pull points toward the source with magnitude 1000/d², e.g. a source 10 units to
            ' the right adds (10, 0).
            d = Convert.ToSingle(Math.Sqrt(d2)) : f = 1000.0F / d2 : dx /= d : dy /= d : dx *= f : dy *= f

            m_pull_x += dx : m_pull_y += dy

          Next

        End If
      Next


    End Sub
    Public Sub ConstructNodeForces(ByVal objs As List(Of IEH_DefinitionObject))

      'Clear
      m_push_x = 0.0F
      m_push_y = 0.0F

      'Memory
      Dim dx As Single, dy As Single, d2 As Single, d As Single, f As Single, pt As New PointF
      ' Refreshed each call, since the pivot taken at construction is stale once AdjustTarget has
      ' moved the object.
      Me.m_pivot = Me.m_target.Attributes.Pivot

      'Check all other attributes in the canvas
      For Each obj As IEH_DefinitionObject In objs
        ' Skips the node's own object in the context.
        If (Me.m_target.InstanceGuid = obj.InstanceGuid) Then
          Continue For
        End If

        Me.RectangleClosestPoint(obj.Attributes.Extents, pt)

        dx = Me.m_pivot.X - pt.X
        dy = Me.m_pivot.Y - pt.Y
        d2 = dx * dx + dy * dy

        ' A pivot inside another object's extents, or within about 0.3 of them, has no usable
        ' direction and gets a fixed push of +100 on both axes; otherwise the push points away
        ' with magnitude 1000/d⁴, e.g. 0.1 at distance 10.
        If (d2 < 0.1F) Then
          m_push_x += 100.0F
          m_push_y += 100.0F
        Else
          d = Convert.ToSingle(Math.Sqrt(d2)) : f = 1000.0F / (d2 * d2) : dx /= d : dy /= d : dx *= f : dy *= f
          m_push_x += dx
          m_push_y += dy
        End If
      Next
    End Sub
    ''' <summary>
    ''' Clamps m_pivot into rec, so pt is the nearest rectangle point, or the pivot itself when
    ''' inside; it reads m_pivot, so that must be refreshed first.
    ''' </summary>
    Protected Sub RectangleClosestPoint(ByVal rec As RectangleF, ByRef pt As System.Drawing.PointF)
      If (m_pivot.X <= rec.Left) Then
        If (m_pivot.Y <= rec.Top) Then
          pt.X = rec.Left : pt.Y = rec.Top : Return
        ElseIf (m_pivot.Y >= rec.Bottom) Then
          pt.X = rec.Left : pt.Y = rec.Bottom : Return
        Else
          pt.X = rec.Left : pt.Y = m_pivot.Y : Return
        End If
      ElseIf (m_pivot.X >= rec.Right) Then
        If (m_pivot.Y <= rec.Top) Then
          pt.X = rec.Right : pt.Y = rec.Top : Return
        ElseIf (m_pivot.Y >= rec.Bottom) Then
          pt.X = rec.Right : pt.Y = rec.Bottom : Return
        Else
          pt.X = rec.Right : pt.Y = m_pivot.Y : Return
        End If
      Else
        If (m_pivot.Y <= rec.Top) Then
          pt.X = m_pivot.X : pt.Y = rec.Top : Return
        ElseIf (m_pivot.Y >= rec.Bottom) Then
          pt.X = m_pivot.X : pt.Y = rec.Bottom : Return
        Else
          pt.X = m_pivot.X : pt.Y = m_pivot.Y : Return
        End If
      End If
    End Sub

    ''' <summary>
    ''' E.g. a total force (250, -30) with bDamp 0.5 becomes (125, -15), and with bLimit 100 ends as
    ''' (100, -15).
    ''' </summary>
    Public Sub AdjustTarget(Optional ByVal bDamp As Single = 1.0F, Optional ByVal bLimit As Single = 100.0F)

      'Construct total force
      Dim fx As Single = m_pull_x + m_push_x
      Dim fy As Single = m_pull_y + m_push_y

      'Dampen forces
      fx *= bDamp : fy *= bDamp

      'Limit forces
      fx = Math.Min(Math.Max(-bLimit, fx), bLimit)
      fy = Math.Min(Math.Max(-bLimit, fy), bLimit)

      'Drop zero forces
      If (fx = 0.0F AndAlso fy = 0.0F) Then Return

      'Apply force
      Me.m_target.Attributes.Pivot += New SizeF(fx, fy)
      ' Laid out again after the pivot moves so the extents and grips read in the next step follow
      ' the new position.
      Me.m_target.Attributes.PerformLayout()

    End Sub

  End Class
End Namespace
