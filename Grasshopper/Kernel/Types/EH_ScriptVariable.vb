' Wraps any value passed to a script parameter and turns the framework's own Goo types into plain
' values for the script. CastFrom does all the work, for the constructor too. A value that isn't a
' Goo is kept as it is. Known Goo kinds are unwrapped into their plain value or into new or
' duplicated OpenNURBS objects. Any other Goo is kept as its own Duplicate. Duplicate passes the
' stored value back through CastFrom.
Imports Grasshopper.Kernel
Imports RMA.OpenNURBS

Namespace Kernel.Types
Public Class EH_ScriptVariable
    Inherits EH_Goo

    Public Sub New()
    End Sub
    Public Sub New(ByVal data As Object)
        CastFrom(data)
    End Sub

    Public Overrides Function Duplicate() As IEH_Goo
        ' A stored value that isn't a Goo goes through CastFrom unchanged, so the copy refers to
        ' the same object rather than a clone.
        Return New EH_ScriptVariable(m_value)
    End Function

    '''<summary>
    ''' Gets the wrapped value.
    '''</summary>
    Public ReadOnly Property Value() As System.Object
        Get
            Return m_value
        End Get
    End Property

    Protected m_value As Object = Nothing
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
        ' Clearing first means a Nothing source leaves the variable empty, and ToString then
        ' reports "Empty variable".
        m_value = Nothing
        If (source Is Nothing) Then Return True

        'First, let's see if the type implements our interface. 
        If (Not GetType(IEH_Goo).IsAssignableFrom(source.GetType)) Then
            'No? Then store the item as it is. 
            m_value = source
            Return True 'Success!
        End If
        Dim castSource As IEH_Goo = CType(source, IEH_Goo)

        'Ok, we're dealing with an EH type...
        'seek anything we can duplicate. 
        If (TypeOf castSource Is EH_Number) Then
            m_value = CType(castSource, EH_Number).Value
            Return True
        ElseIf (TypeOf castSource Is EH_Integer) Then
            m_value = CType(castSource, EH_Integer).Value
            Return True
        ElseIf (TypeOf castSource Is EH_Boolean) Then
            m_value = CType(castSource, EH_Boolean).Value
            Return True
        ElseIf (TypeOf castSource Is EH_String) Then
            m_value = CType(castSource, EH_String).Value
            Return True
        ElseIf (TypeOf castSource Is EH_Time) Then
            m_value = CType(castSource, EH_Time).Value
            Return True
        ElseIf (TypeOf castSource Is EH_Colour) Then
            m_value = CType(castSource, EH_Colour).DuplicateColour.Value
            Return True
        ElseIf (TypeOf castSource Is EH_Interval) Then
            m_value = New OnInterval(CType(castSource, EH_Interval))
            Return True
        ElseIf (TypeOf castSource Is EH_Point) Then
            m_value = New On3dPoint(CType(castSource, EH_Point).Point)
            Return True
        ElseIf (TypeOf castSource Is EH_Vector) Then
            m_value = New On3dVector(CType(castSource, EH_Vector))
            Return True
        ElseIf (TypeOf castSource Is EH_Plane) Then
            m_value = New OnPlane(CType(castSource, EH_Plane))
            Return True
        ElseIf (TypeOf castSource Is EH_Line) Then
            m_value = New OnLine(CType(castSource, EH_Line))
            Return True
        ElseIf (TypeOf castSource Is EH_Circle) Then
            m_value = New OnCircle(CType(castSource, EH_Circle))
            Return True
        ElseIf (TypeOf castSource Is EH_Arc) Then
            m_value = New OnArc(CType(castSource, EH_Arc))
            Return True
        ElseIf (TypeOf castSource Is EH_Curve) Then
            ' Curves, meshes and breps are stored as duplicates, so script changes don't reach the
            ' source geometry.
            m_value = CType(castSource, EH_Curve).Curve.DuplicateCurve()
            Return True
        ElseIf (TypeOf castSource Is EH_Mesh) Then
            m_value = CType(castSource, EH_Mesh).Mesh.Duplicate()
            Return True
        ElseIf (TypeOf castSource Is EH_Surface) Then
            ' Surfaces are handed over through their BRep, so the script gets a brep rather than a
            ' surface object.
            m_value = CType(castSource, EH_Surface).BRep.Duplicate()
            Return True
        ElseIf (TypeOf castSource Is EH_Brep) Then
            m_value = CType(castSource, EH_Brep).BRep.Duplicate()
            Return True
        ElseIf (TypeOf castSource Is EH_Guid) Then
            m_value = CType(castSource, EH_Guid).Value
            Return True
        End If

        'Just duplicate.
        m_value = castSource.Duplicate()
        Return True
    End Function

    Public Overrides Function ToString() As String
        If (m_value Is Nothing) Then Return "Empty variable"
        ' Reports the runtime type of the stored value, for example "Double" for a boxed Double,
        ' rather than the value itself.
        Return m_value.GetType.Name
    End Function
    Public Overrides ReadOnly Property TypeDescription() As String
        Get
            Return "Represents a script function parameter"
        End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return "Variable"
        End Get
    End Property
End Class
End Namespace
