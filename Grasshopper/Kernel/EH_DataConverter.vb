Imports Grasshopper.Kernel.Expressions
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports System.Math

Namespace Kernel
  ''' <summary>
  ''' Delivers operations for data conversion, string formatting and unit abrevations.
  ''' </summary>
  Public NotInheritable Class EH_DataConverter
    ''' <summary>
    ''' Private so the class cannot be instantiated; every method of this class is Shared and is
    ''' called through the type name.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "Unit Information"
    ''' <summary>
    ''' Reads the custom unit name field of the active document's model units directly, whatever
    ''' unit system is selected, so for a standard system the result is whatever that field happens
    ''' to hold.
    ''' </summary>
    Public Shared Function RhinoUnitName() As String
      Return RhUtil.RhinoApp().ActiveDoc().Properties().ModelUnits().m_custom_unit_name
    End Function
    ''' <summary>
    ''' Maps the active document's unit system to the short symbol that FormatLine, FormatCircle and
    ''' FormatArc append. Nothing is cached, so every call queries the active document again and
    ''' follows unit changes immediately.
    ''' </summary>
    Public Shared Function RhinoUnitSymbol() As String
      Dim Symbol As String = ""
      Select Case RhUtil.RhinoApp().ActiveDoc().Properties().ModelUnits().m_unit_system
        Case IOn.unit_system.angstroms : Symbol = "Å"
        Case IOn.unit_system.astronomical : Symbol = "AU"
        Case IOn.unit_system.centimeters : Symbol = "cm"
        Case IOn.unit_system.decimeters : Symbol = "dm"
        Case IOn.unit_system.dekameters : Symbol = "Dm"
        Case IOn.unit_system.feet : Symbol = "ft"
        Case IOn.unit_system.gigameters : Symbol = "Gm"
        Case IOn.unit_system.hectometers : Symbol = "Hm"
        Case IOn.unit_system.inches : Symbol = "in"
        Case IOn.unit_system.kilometers : Symbol = "Km"
        Case IOn.unit_system.lightyears : Symbol = "ly"
        Case IOn.unit_system.megameters : Symbol = "Mm"
        Case IOn.unit_system.meters : Symbol = "m"
        Case IOn.unit_system.microinches : Symbol = "μ inch"
        Case IOn.unit_system.microns : Symbol = "μ"
        Case IOn.unit_system.miles : Symbol = "mi"
        Case IOn.unit_system.millimeters : Symbol = "mm"
        Case IOn.unit_system.mils : Symbol = "mils"
        Case IOn.unit_system.nanometers : Symbol = "nm"
        Case IOn.unit_system.nautical_mile : Symbol = "nmi"
        Case IOn.unit_system.parsecs : Symbol = "parsec"
        Case IOn.unit_system.printer_pica : Symbol = "pica"
        Case IOn.unit_system.printer_point : Symbol = "pt"
        Case IOn.unit_system.yards : Symbol = "yd"
        ' A unit system not listed above, such as a custom one, falls back to the custom unit
        ' name, the same value RhinoUnitName returns.
        Case Else : Symbol = RhUtil.RhinoApp().ActiveDoc().Properties().ModelUnits().m_custom_unit_name
      End Select
      Return Symbol
    End Function
#End Region

#Region "Data Management"
    ''' <summary>
    ''' Determines whether an object should be treated as a collection or not.
    ''' </summary>
    ''' <param name="obj">Object to query.</param>
    ''' <returns>True if the object implements System.Collections.IEnumerable and is not a string or polyline instance.</returns>
    Public Shared Function TreatAsCollection(obj As Object) As Boolean
      ' Nothing is reported as a single value rather than a collection, so callers can pass unset
      ' data without checking first.
      If (obj Is Nothing) Then Return False
      If (Not GetType(System.Collections.IEnumerable).IsAssignableFrom(obj.GetType())) Then Return False
      ' Strings enumerate their characters and polylines their points, yet both are meant as
      ' single values here, so they are excluded after the interface test. Both the OnPolyline
      ' class and the IOnPolyline interface are tested.
      If (TypeOf obj Is String) Then Return False
      If (TypeOf obj Is OnPolyline) Then Return False
      If (TypeOf obj Is IOnPolyline) Then Return False
      Return True
    End Function
#End Region

#Region "Data Formatting"
    ''' <summary>
    ''' The Static local keeps the invariant NumberFormatInfo after the first call, and later calls
    ''' return that same instance. Using it makes the decimal separator a dot in FormatDouble and
    ''' FormatSingle whatever the user's locale.
    ''' </summary>
    Public Shared Function DefaultCulture() As IFormatProvider
      Static rC As IFormatProvider
      If (rC Is Nothing) Then
        rC = Global.System.Globalization.NumberFormatInfo.InvariantInfo
      End If
      Return rC
    End Function

    Public Overloads Shared Function FormatBoolean(Data As Boolean) As String
      If (Data = True) Then Return "True"
      Return "False"
    End Function
    ''' <summary>
    ''' Wrapper overloads like this one return a fixed "Null ..." text for Nothing and otherwise
    ''' hand the raw value to the plain overload; the integer, number, colour and date wrappers
    ''' below follow the same pattern.
    ''' </summary>
    Public Overloads Shared Function FormatBoolean(Data As EH_Boolean) As String
      If (Data Is Nothing) Then Return "Null Boolean"
      Return FormatBoolean(Data.Value)
    End Function

    Public Overloads Shared Function FormatInteger(Data As EH_Integer) As String
      If (Data Is Nothing) Then Return "Null Integer"
      Return FormatInteger(Data.Value)
    End Function
    Public Overloads Shared Function FormatInteger(Data As Integer) As String
      Return Data.ToString()
    End Function

    Public Overloads Shared Function FormatDouble(Data As EH_Number) As String
      If (Data Is Nothing) Then Return "Null Number"
      Return FormatDouble(Data.Value)
    End Function
    ''' <summary>
    ''' Infinities and NaN get fixed short texts before any rounding or range test is applied to
    ''' them.
    ''' </summary>
    Public Overloads Shared Function FormatDouble(Data As Double) As String
      If (Double.IsPositiveInfinity(Data)) Then Return "+Inf"
      If (Double.IsNegativeInfinity(Data)) Then Return "-Inf"
      If (Double.IsNaN(Data)) Then Return "NaN"

      ' Rounding to 10 decimals strips floating-point noise before formatting: 0.1 + 0.2, stored
      ' as 0.30000000000000004, becomes 0.3 and prints as "0.3". It also turns tiny magnitudes
      ' such as 1E-11 into zero.
      Data = Round(Data, 10, MidpointRounding.AwayFromZero)
      ' Zero, and anything else still under this threshold after rounding, prints as "0.0" instead
      ' of falling into the scientific branch below.
      If (Abs(Data) < 4.94E-322) Then Return Data.ToString("0.0", DefaultCulture())
      ' Small non-zero magnitudes switch to scientific notation with six decimals: 1E-8 survives
      ' the rounding and prints as "1.000000E-008".
      If (Abs(Data) < 0.00001) Then Return Data.ToString("E", DefaultCulture())
      ' Large magnitudes also use scientific notation, e.g. 123456.7 prints as "1.234567E+005";
      ' exactly 100000 is not greater than the limit and still prints as "100000.0".
      If (Abs(Data) > 100000) Then Return Data.ToString("E", DefaultCulture())
      ' The custom pattern always shows at least one integer digit and one decimal, adding further
      ' decimals only as needed, so 2 prints as "2.0" and 1234.5 as "1234.5".
      Return Data.ToString("#############0.0###########", DefaultCulture())
    End Function

    ''' <summary>
    ''' Follows FormatDouble's scheme for Single values, with a coarser rounding step and round-trip
    ''' output instead of a fixed pattern.
    ''' </summary>
    Public Overloads Shared Function FormatSingle(Data As Single) As String
      If (Single.IsPositiveInfinity(Data)) Then Return "+Inf"
      If (Single.IsNegativeInfinity(Data)) Then Return "-Inf"
      If (Single.IsNaN(Data)) Then Return "NaN"

      ' The Single is widened to Double, rounded to 8 decimals and narrowed back, so the stored
      ' value may shift to the nearest Single after rounding.
      Data = Convert.ToSingle(Math.Round(Data, 8, MidpointRounding.AwayFromZero))
      ' There is no separate zero case here, so 0 falls into this branch and prints as
      ' "0.000000E+000".
      If (Abs(Data) < 0.00001F) Then Return Data.ToString("E", DefaultCulture())
      If (Abs(Data) > 100000) Then Return Data.ToString("E", DefaultCulture())
      ' "R" gives the shortest text that parses back to the same Single, so 0.1F prints as "0.1"
      ' rather than a long decimal expansion.
      Return Data.ToString("R", DefaultCulture())
    End Function

    Public Overloads Shared Function FormatColour(Data As EH_Colour) As String
      If (Data Is Nothing) Then Return "Null Colour"
      Return FormatColour(Data.Value)
    End Function
    ''' <summary>
    ''' Named colours print their name, e.g. Color.Red gives "Red". Colours built from numbers print
    ''' "R,G,B" and add alpha in parentheses only when it is below 255, so alpha 128 with RGB 10,
    ''' 20, 30 gives "10,20,30 (128)".
    ''' </summary>
    Public Overloads Shared Function FormatColour(Data As Drawing.Color) As String
      If (Data.IsNamedColor) Then Return Data.Name
      If (Data.A < 255) Then
        Return String.Format("{0},{1},{2} ({3})", Data.R, Data.G, Data.B, Data.A)
      End If
      Return String.Format("{0},{1},{2}", Data.R, Data.G, Data.B)
    End Function
    Public Overloads Shared Function FormatColour(Data As IOnColor) As String
      If (Data Is Nothing) Then Return "Null Colour"
      ' Color.FromArgb never produces a named colour, so OpenNURBS colours always print in the
      ' numeric form, with alpha shown when below 255.
      Dim clC As Drawing.Color = Drawing.Color.FromArgb(Data.Alpha, Data.Red, Data.Green, Data.Blue)
      Return FormatColour(clC)
    End Function

    Public Overloads Shared Function FormatDate(Data As EH_Time) As String
      If (Data Is Nothing) Then Return "Null Date"
      Return FormatDate(Data.Value)
    End Function
    Public Overloads Shared Function FormatDate(Data As DateTime) As String
      ' DateTime.MinValue is treated as the unset date and shares the wrapper's "Null Date" text.
      If (Data = DateTime.MinValue) Then Return "Null Date"
      ' No format provider is passed, so day and month names and the "/" date separator come from
      ' the current culture.
      Return Data.ToString("dddd, MMMM/dd/yyyy (HH:mm:ss)")
    End Function

    Public Overloads Shared Function FormatInterval(Data As IOnInterval) As String
      If (Data Is Nothing) Then Return "Null Interval"
      ' m_t(0) and m_t(1) are printed in that order, so a decreasing interval prints with the
      ' larger value first.
      Return FormatInterval(Data.m_t(0), Data.m_t(1))
    End Function
    Public Overloads Shared Function FormatInterval(t0 As Double, t1 As Double) As String
      ' Both ends go through FormatDouble, so the interval from 0 to 1 prints as "0.0 To 1.0".
      Return String.Format("{0} To {1}", FormatDouble(t0), FormatDouble(t1))
    End Function
    Public Overloads Shared Function FormatInterval(Data As EH_Interval2D) As String
      If (Data Is Nothing) Then Return "Null Interval²"
      ' Validity is checked before U0 to V1 are read, so an invalid Interval² never reaches the
      ' number formatting.
      If (Not Data.IsValid) Then Return "Invalid Interval²"
      Dim sU As String = FormatInterval(Data.U0, Data.U1)
      Dim sV As String = FormatInterval(Data.V0, Data.V1)

      ' Doubled braces are literal braces in String.Format, giving for example "u:{0.0 To 1.0}
      ' v:{0.0 To 2.0}".
      Return String.Format("u:{{{0}}} v:{{{1}}}", sU, sV)
    End Function

    Public Overloads Shared Function FormatPoint(Data As EH_Point) As String
      If (Data Is Nothing) Then Return "Null point"
      ' Referenced points are described by how they attach to document geometry instead of by
      ' their coordinates.
      If (Data.IsReferencedGeometry) Then
        Select Case Data.ReferenceData.m_RefType
          Case EH_PointRefType.point_object : Return "Referenced point"
          Case EH_PointRefType.curve_ratio, EH_PointRefType.curve_dist_start, EH_PointRefType.curve_dist_end
            ' The three curve-based reference kinds share one case: a negative m_RefIndex yields
            ' "Point on curve" and an index of zero or more yields "Point on edge".
            If (Data.ReferenceData.m_RefIndex < 0) Then Return "Point on curve"
            Return "Point on edge"
          Case EH_PointRefType.srf_param : Return "Point on surface"
          Case Else
            Return "Invalid Reference"
        End Select
      End If
      ' Points that are not referenced fall through to the coordinate form, e.g. "{1.0, 2.0,
      ' 3.0}".
      Return FormatPoint(Data.Point)
    End Function
    Public Overloads Shared Function FormatPoint(Data As IOn3dPoint) As String
      If (Data Is Nothing) Then Return "Null Point"
      Return String.Format("{{{0}, {1}, {2}}}", FormatDouble(Data.x), FormatDouble(Data.y), FormatDouble(Data.z))
    End Function
    Public Overloads Shared Function FormatPoint(Data As IOn4dPoint) As String
      If (Data Is Nothing) Then Return "Null Point"
      ' Same layout as the 3D overload with the weight w as a fourth component.
      Return String.Format("{{{0}, {1}, {2}, {3}}}", FormatDouble(Data.x), FormatDouble(Data.y), FormatDouble(Data.z), FormatDouble(Data.w))
    End Function

    Public Overloads Shared Function FormatPointCloud(Data As IOnPointCloud) As String
      If (Data Is Nothing) Then Return "Null Pointcloud"
      ' Only the point count is shown, e.g. "Pointcloud (P:250)".
      Return String.Format("Pointcloud (P:{0})", Data.PointCount)
    End Function

    Public Overloads Shared Function FormatVector(Data As IOn3dVector) As String
      If (Data Is Nothing) Then Return "Null Vector"
      ' Unlike FormatPoint, vector components are joined without spaces: "{1.0,0.0,0.0}".
      Return String.Format("{{{0},{1},{2}}}", FormatDouble(Data.x), FormatDouble(Data.y), FormatDouble(Data.z))
    End Function
    Public Overloads Shared Function FormatPlane(Data As IOnPlane) As String
      If (Data Is Nothing) Then Return "Null Plane"
      ' The plane prints as its four plane-equation coefficients rather than origin and axes; for
      ' a plane through the origin with its normal along z the coefficients are 0, 0, 1 and 0.
      Dim eQ As IOnPlaneEquation = Data.plane_equation
      Return String.Format("({0},{1},{2},{3})", FormatDouble(eQ.x), FormatDouble(eQ.y), FormatDouble(eQ.z), FormatDouble(eQ.d))
    End Function

    Public Overloads Shared Function FormatLine(Data As IOnLine) As String
      If (Data Is Nothing) Then Return "Null Line"
      If (Not Data.IsValid) Then Return "Invalid Line"
      ' The length uses the "0.00####" format through the current culture, so it shows two to six
      ' decimals with the local separator: a length of 3 in millimetres gives "Line(L:3.00 mm)".
      Return String.Format("Line(L:{0:0.00####} {1})", Data.Length(), RhinoUnitSymbol())
    End Function
    Public Overloads Shared Function FormatCircle(Data As IOnCircle) As String
      If (Data Is Nothing) Then Return "Null Circle"
      If (Not Data.IsValid) Then Return "Invalid Circle"
      ' Only the radius is shown, formatted like the line length, e.g. "Circle(R:1.50 mm)".
      Return String.Format("Circle(R:{0:0.00####} {1})", Data.radius, RhinoUnitSymbol())
    End Function
    Public Overloads Shared Function FormatArc(Data As IOnArc) As String
      If (Data Is Nothing) Then Return "Null Arc"
      If (Not Data.IsValid) Then Return "Invalid Arc"
      ' Radius and sweep angle are both shown; radius 2.5 spanning 90 degrees gives "Arc(R:2.50 mm
      ' A:90.00°)", with two spaces before A.
      Return String.Format("Arc(R:{0:0.00####} {1}  A:{2:0.00}°)", Data.radius, RhinoUnitSymbol(), Data.AngleDegrees)
    End Function
    ''' <summary>
    ''' An EdgeIndex of zero or more switches the noun to "Edge", and referenced geometry gets a
    ''' "Referenced " prefix; both go into the raw overload so every description it builds carries
    ''' them.
    ''' </summary>
    Public Overloads Shared Function FormatCurve(iCrv As EH_Curve) As String
      If (iCrv Is Nothing) Then Return "Null Curve"
      Dim sCrvName As String = "Curve"
      If (iCrv.EdgeIndex >= 0) Then sCrvName = "Edge"
      Dim sPrefix As String = String.Empty
      If (iCrv.IsReferencedGeometry) Then sPrefix = "Referenced "
      Return FormatCurve(iCrv.Curve, sPrefix, sCrvName)
    End Function
    ''' <summary>
    ''' CrvPrefix is inserted exactly as given, so it must carry its own trailing space, as the
    ''' EH_Curve overload supplies.
    ''' </summary>
    Public Overloads Shared Function FormatCurve(iCrv As IOnCurve, Optional CrvPrefix As String = "", Optional CrvName As String = "Curve") As String
      If (iCrv Is Nothing) Then Return String.Format("Null {0}", CrvName)
      If (Not iCrv.IsValid) Then Return String.Format("Invalid {0}", CrvName)

      ' The tests run from most to least specific, and a curve matched by an earlier test never
      ' reaches a later one: a circle is closed and planar but reads "Circular", not "Closed
      ' Planar".
      If (iCrv.IsArc()) Then
        If (iCrv.IsClosed) Then Return String.Format("{0}Circular {1}", CrvPrefix, CrvName)
        Return String.Format("{0}Arc-like {1}", CrvPrefix, CrvName)
      ElseIf (iCrv.IsEllipse) Then
        Return String.Format("{0}Elliptical {1}", CrvPrefix, CrvName)
      ElseIf (iCrv.IsLinear()) Then
        ' Linear curves are split by IsPolyline: exactly 2 reads "Line-like" and any other result
        ' "Linear"; a referenced linear edge with a result of 2 gives "Referenced Line-like Edge".
        If (iCrv.IsPolyline = 2) Then Return String.Format("{0}Line-like {1}", CrvPrefix, CrvName)
        Return String.Format("{0}Linear {1}", CrvPrefix, CrvName)
      ElseIf (iCrv.IsPolyline > 0) Then
        Return String.Format("{0}Polyline {1}", CrvPrefix, CrvName)
      Else
        Dim sClosed As String = ""
        Dim sPlanar As String = ""
        If (iCrv.IsClosed) Then sClosed = "Closed "
        ' Periodic replaces Closed instead of adding to it, so a periodic planar curve reads
        ' "Periodic Planar Curve".
        If (iCrv.IsPeriodic) Then sClosed = "Periodic "
        If (iCrv.IsPlanar) Then sPlanar = "Planar "
        ' Example: a closed, non-periodic planar free-form curve gives "Closed Planar Curve";
        ' without qualifiers the result is just the prefix and the noun.
        Return String.Format("{0}{1}{2}{3}", CrvPrefix, sClosed, sPlanar, CrvName)
      End If
    End Function
    Public Overloads Shared Function FormatSurface(iSrf As EH_Surface) As String
      If (iSrf Is Nothing) Then Return "Null Surface"
      ' Referenced surfaces are reported by that fact alone, without their geometry being
      ' examined.
      If (iSrf.IsReferencedGeometry) Then Return "Referenced Surface"
      Return FormatSurface(iSrf.BRep)
    End Function
    Public Overloads Shared Function FormatSurface(iSrf As IOnBrep) As String
      If (iSrf Is Nothing) Then Return "Null Surface"
      ' Topology is checked before geometry, and each failure has its own text.
      If (Not iSrf.IsValidTopology) Then Return "Invalid Topology"
      If (Not iSrf.IsValidGeometry) Then Return "Invalid Geometry"

      ' Exactly one face counts as a surface; zero faces and several faces both read
      ' "PolySurface".
      If (iSrf.m_F.Count = 1) Then
        Dim sCls As String = ""
        Dim sPrd As String = ""
        Dim sTrm As String = ""
        ' IsSurface separates untrimmed from trimmed single faces.
        If (iSrf.IsSurface) Then
          sTrm = "Untrimmed "
        Else
          sTrm = "Trimmed "
        End If
        ' Periodic and Closed exclude each other: a face periodic in either direction is never
        ' called Closed, and closedness in only one direction adds no word.
        If (iSrf.Face(0).IsPeriodic(0) OrElse iSrf.Face(0).IsPeriodic(1)) Then  'Surface periodic in u or v direction
          sPrd = "Periodic "
        ElseIf (iSrf.Face(0).IsClosed(0) AndAlso iSrf.Face(0).IsClosed(1)) Then 'Surface closed in both directions
          sCls = "Closed "
        End If
        ' Examples of results are "Untrimmed Closed Surface" and "Trimmed Periodic Surface".
        Return String.Format("{0}{1}{2}Surface", sTrm, sPrd, sCls)
      Else
        Return "PolySurface"
      End If
    End Function
    Public Overloads Shared Function FormatBRep(iBRep As EH_Brep) As String
      If (iBRep Is Nothing) Then Return "Null Brep"
      If (iBRep.IsReferencedGeometry) Then Return "Referenced Brep"
      Return FormatBRep(iBRep.BRep)
    End Function
    Public Overloads Shared Function FormatBRep(iBRep As IOnBrep) As String
      If (iBRep Is Nothing) Then Return "Null Brep"
      If (Not iBRep.IsValidTopology) Then Return "Invalid Topology"
      If (Not iBRep.IsValidGeometry) Then Return "Invalid Geometry"

      If (iBRep.m_F.Count = 1) Then
        ' A single-face brep is described by FormatSurface, which repeats the validity checks and
        ' yields texts such as "Trimmed Surface".
        Return FormatSurface(iBRep)
      Else
        ' Breps with any face count other than one are classified only by IsSolid.
        If (iBRep.IsSolid) Then Return "Closed Brep"
        Return "Open Brep"
      End If
    End Function
    Public Overloads Shared Function FormatBox(iBox As EH_Box) As String
      If (iBox Is Nothing) Then Return "Null Box"
      ' Referenced boxes return early; otherwise the wrapper's IsDegenerate drives the same labels
      ' as the IOnBoundingBox overload.
      If (iBox.IsReferencedGeometry) Then Return "Referenced Box"

      ' Results 1, 2 and 3 get that number as a superscript; any other result, 0 included, reads
      ' plain "Box".
      Select Case iBox.IsDegenerate
        Case 1 : Return "Degenerate¹ Box"
        Case 2 : Return "Degenerate² Box"
        Case 3 : Return "Degenerate³ Box"
        Case Else : Return "Box"
      End Select
    End Function
    Public Overloads Shared Function FormatBox(iBox As IOnBoundingBox) As String
      If (iBox Is Nothing) Then Return "Null Box"
      Select Case iBox.IsDegenerate
        Case 1 : Return "Degenerate¹ Box"
        Case 2 : Return "Degenerate² Box"
        Case 3 : Return "Degenerate³ Box"
        Case Else : Return "Box"
      End Select
    End Function

    Public Overloads Shared Function FormatMesh(iMesh As EH_Mesh) As String
      If (iMesh Is Nothing) Then Return "Null Mesh"
      Dim sPrefix As String = String.Empty
      ' The prefix is passed on to the raw overload, which places it directly before "Mesh".
      If (iMesh.IsReferencedGeometry) Then sPrefix = "Referenced "

      Return FormatMesh(iMesh.Mesh, sPrefix)
    End Function
    Public Overloads Shared Function FormatMesh(iMesh As IOnMesh, Optional sPrefix As String = "") As String
      If (iMesh Is Nothing) Then Return "Null Mesh"
      If (Not iMesh.IsValid) Then Return "Invalid Mesh"
      ' Vertex and face counts are separated by two spaces, e.g. "Referenced Mesh (V:8  F:6)".
      Return String.Format("{0}Mesh (V:{1}  F:{2})", sPrefix, iMesh.VertexCount, iMesh.FaceCount)
    End Function

    Public Overloads Shared Function FormatMeshFace(iFace As EH_MeshFace) As String
      If (iFace Is Nothing) Then Return "Null face"
      ' Valid faces print their vertex indices, T for triangles and Q for quads, e.g. "T{0;1;2}";
      ' invalid faces print all four indices after "Invalid".
      If (iFace.IsValid) Then
        If (iFace.IsTriangle) Then
          Return String.Format("T{{{0};{1};{2}}}", iFace.A, iFace.B, iFace.C)
        Else
          Return String.Format("Q{{{0};{1};{2};{3}}}", iFace.A, iFace.B, iFace.C, iFace.D)
        End If
      Else
        Return String.Format("Invalid{{{0};{1};{2};{3}}}", iFace.A, iFace.B, iFace.C, iFace.D)
      End If
    End Function
    Public Overloads Shared Function FormatGeometry(iGeometry As IEH_GeometricGoo) As String
      If (iGeometry Is Nothing) Then Return "Null Geometry"
      ' The reference test comes before the validity test, so referenced geometry is never
      ' reported as invalid here.
      If (iGeometry.IsReferencedGeometry) Then Return "Referenced " & iGeometry.TypeName
      If (Not iGeometry.IsValid) Then Return "Invalid " & iGeometry.TypeName
      Return iGeometry.TypeName
    End Function
#End Region

#Region "Simple Conversions"
    Public Overloads Shared Function ToRectangle([in] As RectangleF) As Rectangle
      ' Each edge is rounded separately by Convert.ToInt32, which rounds halves to even: a
      ' RectangleF with edges 0.5, 1.5, 2.5 and 3.5 becomes FromLTRB(0, 2, 2, 4). Because edges
      ' and not sizes are rounded, width and height can change.
      Return Rectangle.FromLTRB(Convert.ToInt32([in].Left), Convert.ToInt32([in].Top), Convert.ToInt32([in].Right), Convert.ToInt32([in].Bottom))
    End Function
    Public Overloads Shared Function ToNumericString(V As Integer) As String
      Return String.Format("{0}", V)
    End Function

    Public Overloads Shared Function ToText(iObj As Object) As String
      ' Nothing becomes an empty string rather than raising an exception.
      If (iObj Is Nothing) Then Return String.Empty
      Return iObj.ToString()
    End Function
    Public Overloads Shared Function ToText(iObj As Object, ByRef Value As String) As Boolean
      ' Value is left untouched when iObj is Nothing, and the return value tells the caller
      ' whether it was set.
      If (iObj Is Nothing) Then Return False
      Value = iObj.ToString()
      Return True
    End Function

    ''' <summary>
    ''' Converts a Guid, an EH_Guid or a text holding a Guid.
    ''' </summary>
    Public Overloads Shared Function ToGuid(iObj As Object, ByRef Value As Guid) As Boolean
      ' A boxed Guid and an EH_Guid are taken as they are; any other object is turned into text,
      ' trimmed and parsed.
      If (iObj Is Nothing) Then Return False

      If (TypeOf iObj Is Guid) Then
        Value = DirectCast(iObj, Guid)
        Return True
      End If

      If (TypeOf iObj Is EH_Guid) Then
        Value = DirectCast(iObj, EH_Guid).Value
        Return True
      End If

      Dim tGuid As Guid
      ' Guid.TryParse accepts the standard Guid text forms, with or without braces. On failure
      ' Value keeps whatever it held before.
      If (Guid.TryParse(iObj.ToString().Trim(), tGuid)) Then
        Value = tGuid
        Return True
      End If
      Return False
    End Function
    ''' <summary>
    ''' Converts a DateTime, an EH_Time or a text holding a date and/or time.
    ''' </summary>
    Public Overloads Shared Function ToDateTime(iObj As Object, ByRef Value As DateTime) As Boolean
      ' A boxed DateTime and an EH_Time are taken directly; Value is written only when a
      ' conversion succeeds.
      If (iObj Is Nothing) Then Return False

      If (TypeOf iObj Is DateTime) Then
        Value = DirectCast(iObj, DateTime)
        Return True
      End If

      If (TypeOf iObj Is EH_Time) Then
        Value = DirectCast(iObj, EH_Time).Value
        Return True
      End If

      Dim tDate As DateTime
      ' Other objects are parsed through their ToString with DateTime.TryParse, which reads the
      ' text using the current culture, so the same text can give different dates under different
      ' settings.
      If (DateTime.TryParse(iObj.ToString(), tDate)) Then
        Value = tDate
        Return True
      End If
      Return False
    End Function

    Public Overloads Shared Function ToBoolean(iObj As Object, ByRef Value As Boolean) As Boolean
      If (iObj Is Nothing) Then Return False

      'Try plain boolean.
      If (TypeOf iObj Is Boolean) Then
        Value = CBool(iObj)
        Return True
      End If

      'Try our own boolean.
      If (TypeOf iObj Is EH_Boolean) Then
        Value = DirectCast(iObj, EH_Boolean).Value
        Return True
      End If

      'Try numeric 
      Dim dVal As Double
      If (ToDouble(iObj, dVal)) Then
        ' Any magnitude under 1E-12 counts as False, so 1E-13 reads False while 0.001 reads True.
        If (Abs(dVal) < 0.000000000001) Then
          Value = False
        Else
          Value = True
        End If
        Return True
      End If

      Dim bRes As Boolean
      Try
        ' Convert.ToBoolean handles IConvertible values and the texts "True" and "False" in any
        ' letter case; anything else throws, which is reported as failure.
        Value = Convert.ToBoolean(iObj)
        bRes = True
      Catch eX As Exception
        bRes = False
      End Try
      Return bRes
    End Function
    ''' <summary>
    ''' Attempts to convert a value to a double-precision floating poing value.
    ''' </summary>
    ''' <param name="iObj">Object to convert.</param>
    ''' <param name="Value">Converted value is returned here.</param>
    ''' <returns>True if conversion was successful, false if it wasn't.</returns>
    Public Overloads Shared Function ToDouble(iObj As Object, ByRef Value As Double) As Boolean
      ' Every branch either sets Value and returns True or returns False; Value stays untouched on
      ' failure.
      If (iObj Is Nothing) Then Return False

      'Try EH_Number casting.
      If (TypeOf iObj Is EH_Number) Then
        Value = DirectCast(iObj, EH_Number).Value
        Return True
      End If

      'Try EH_Integer casting.
      If (TypeOf iObj Is EH_Integer) Then
        Value = DirectCast(iObj, EH_Integer).Value
        Return True
      End If

      'Try straight double casting.
      If (TypeOf iObj Is Double) Then
        Value = CDbl(iObj)
        Return True
      End If

      If (TypeOf iObj Is Integer) Then
        Value = CDbl(iObj)
        Return True
      End If

      If (TypeOf iObj Is EH_Boolean) Then
        ' Booleans map to 1 and 0, the reverse of ToBoolean's zero test.
        If (DirectCast(iObj, EH_Boolean).Value = True) Then
          Value = 1.0#
        Else
          Value = 0.0#
        End If
        Return True
      End If

      If (TypeOf iObj Is Boolean) Then
        If (CBool(iObj) = True) Then
          Value = 1.0#
        Else
          Value = 0.0#
        End If
        Return True
      End If

      'Try expression evaluation.
      If (TypeOf iObj Is String OrElse TypeOf iObj Is EH_String) Then
        Dim sStr As String = Nothing
        If (TypeOf iObj Is String) Then
          sStr = DirectCast(iObj, String)
        Else
          sStr = DirectCast(iObj, EH_String).Value
        End If
        ' Empty text fails immediately instead of being handed to the parser.
        If (String.IsNullOrEmpty(sStr)) Then Return False

        Dim eP As New EH_ExpressionParser

        'Rewrite syntax.
        Dim vRes As Expressions.IEH_ParserVariant = Nothing
        ' The text is first rewritten by EH_ExpressionSyntaxWriter and then evaluated; an
        ' exception from either step ends the conversion with False rather than trying the later
        ' tests.
        Try
          sStr = EH_ExpressionSyntaxWriter.RewriteAll(sStr)
          vRes = eP.Evaluate(sStr)
        Catch eX As Exception
          Return False
        End Try
        If (vRes Is Nothing) Then Return False
        If (vRes.IsNumeric) Then
          Value = vRes.VariantToDouble()
          Return True
        End If
      End If

      ' A one-dimensional interval yields its Length and an Interval² its Area; the interval from
      ' 2 to 5 gives 3.
      If (TypeOf iObj Is IOnInterval) Then
        Dim iInt As IOnInterval = DirectCast(iObj, IOnInterval)
        Value = iInt.Length
        Return True
      End If

      If (TypeOf iObj Is EH_Interval2D) Then
        Dim iInt As EH_Interval2D = DirectCast(iObj, EH_Interval2D)
        Value = iInt.Area
        Return True
      End If

      'Try vector conversion.
      Dim on_3dv As On3dVector = ToOn3dVector(iObj)
      ' Anything ToOn3dVector accepts is reduced to a length: a vector or point gives its distance
      ' from the origin, a plane the distance of its origin, a straight two-point curve the
      ' distance between its ends. The point (3, 4, 0) yields 5.
      If (on_3dv IsNot Nothing) Then
        Value = on_3dv.Length()
        Return True
      End If

      'Try lineal measurement of curves.
      Dim on_crv As OnCurve = ToCurve(iObj)
      ' Remaining curves give their length from GetLength; straight two-point curves were already
      ' measured by the vector test above.
      If (on_crv IsNot Nothing) Then
        on_crv.GetLength(Value)
        Return True
      End If

      Dim bRes As Boolean
      Try
        Value = Convert.ToDouble(iObj)
        bRes = True
      Catch eX As Exception
        Return False
      End Try
      Return bRes
    End Function
    Public Overloads Shared Function ToInteger(iObj As Object, ByRef Value As Integer) As Boolean
      If (iObj Is Nothing) Then Return False
      ' Try integer
      If (TypeOf iObj Is EH_Integer) Then
        Value = DirectCast(iObj, EH_Integer).Value
        Return True
      ElseIf (TypeOf iObj Is Integer) Then
        Value = DirectCast(iObj, Integer)
        Return True
      End If

      'Try boolean
      If (TypeOf iObj Is EH_Boolean) Then
        If (DirectCast(iObj, EH_Boolean).Value = True) Then
          Value = 1 : Return True
        Else
          Value = 0 : Return True
        End If
      ElseIf (TypeOf iObj Is Boolean) Then
        If (DirectCast(iObj, Boolean) = True) Then
          Value = 1 : Return True
        Else
          Value = 0 : Return True
        End If
      End If

      ' Try Colour
      If (TypeOf iObj Is EH_Colour) Then
        ' A colour becomes its packed ARGB value: opaque red is &HFFFF0000, which as a signed
        ' Integer is -65536. ToColor's final FromArgb reverses this.
        Value = DirectCast(iObj, EH_Colour).Value.ToArgb()
        Return True
      End If

      'Try conversions to doubles
      Dim d As Double
      If (ToDouble(iObj, d)) Then
        ' NaN is rejected because it compares false against both bounds and Convert.ToInt32 cannot
        ' represent it.
        If (Double.IsNaN(d)) Then Return False
        If (d > Integer.MaxValue) Then
          Value = Integer.MaxValue : Return True
        ElseIf (d < Integer.MinValue) Then
          Value = Integer.MinValue : Return True
        Else
          Value = Convert.ToInt32(d) : Return True
        End If
      End If

      Return False
    End Function
    Public Overloads Shared Function ToColor(iObj As Object, ByRef Col As Drawing.Color) As Boolean
      If (iObj Is Nothing) Then Return False
      'Try standard conversions
      If (TypeOf iObj Is EH_Colour) Then
        ' Colour wrappers, Drawing colours and OpenNURBS colours are taken directly, keeping their
        ' alpha.
        Col = DirectCast(iObj, EH_Colour).Value
        Return True
      ElseIf (TypeOf iObj Is Drawing.Color) Then
        Col = DirectCast(iObj, Drawing.Color)
        Return True
      End If

      If (TypeOf iObj Is IOnColor) Then
        Dim iC As IOnColor = DirectCast(iObj, IOnColor)
        Col = System.Drawing.Color.FromArgb(iC.Alpha, iC.Red, iC.Green, iC.Blue)
        Return True
      End If

      'Try interesting things with strings.
      If (TypeOf iObj Is String) Then iObj = New EH_String(DirectCast(iObj, String))
      ' Plain strings were wrapped just above so both text forms share this parsing path.
      If (TypeOf iObj Is EH_String) Then
        'First try to convert to integers.
        Dim sStr As String = DirectCast(iObj, EH_String).Value
        If (String.IsNullOrEmpty(sStr)) Then Return False
        ' Every separator form, including the dot and an opening parenthesis, becomes a comma and
        ' closing parentheses are dropped; the split removes empty pieces. "(255;128;0)" thus
        ' becomes ",255,128,0" and then the pieces 255, 128 and 0. Text with a decimal point such
        ' as "0.5" splits into two integers.
        sStr = sStr.Replace(";", ",")
        sStr = sStr.Replace(":", ",")
        sStr = sStr.Replace(".", ",") 'Some locales use a dot as separator.
        sStr = sStr.Replace(")", "")
        sStr = sStr.Replace("(", ",")
        If (sStr.Contains(",")) Then
          Dim sElements() As String = sStr.Split(",".ToCharArray(), System.StringSplitOptions.RemoveEmptyEntries)
          Dim iElements As New List(Of Integer)

          For i As Integer = 0 To sElements.Length - 1
            Dim value As Integer
            ' Any piece that is not an integer fails the whole conversion; integers outside 0 to
            ' 255 are clamped, so "300,10,-5" gives 255, 10 and 0.
            If (Int32.TryParse(sElements(i), value)) Then
              'Clamp.
              value = Math.Max(value, 0) : value = Math.Min(value, 255)
              iElements.Add(value)
            Else
              Return False
            End If
          Next
          ' Three values make an opaque colour; with four the last one is alpha, so "10,20,30,40"
          ' has alpha 40 and RGB 10, 20, 30. Any other count fails.
          If (iElements.Count = 3) Then Col = System.Drawing.Color.FromArgb(255, iElements(0), iElements(1), iElements(2)) : Return True
          If (iElements.Count = 4) Then Col = System.Drawing.Color.FromArgb(iElements(3), iElements(0), iElements(1), iElements(2)) : Return True
          Return False
        End If

        'If conversion from integers did not work try to convert form names.
        sStr = DirectCast(iObj, EH_String).Value
        Dim clC As System.Drawing.Color = System.Drawing.Color.FromName(sStr)
        If (clC.IsKnownColor OrElse clC.IsSystemColor) Then
          Col = clC
          Return True
        Else
          Return False
        End If
      End If

      ' Coordinate-like values map each component from -1..1 onto 0..255 after clamping: (1, 0,
      ' -1) gives (255, 128, 0), because 0 maps to 127.5 and Convert.ToInt32 rounds that half to
      ' the even 128. W is ignored and the result is opaque.
      Dim scIn As GenericCoordinates = GenericCoordinates.AttemptExtract(iObj)
      If (scIn IsNot Nothing) Then
        Dim dX As Double = Max(Min(scIn.X, 1.0#), -1.0#)
        Dim dY As Double = Max(Min(scIn.Y, 1.0#), -1.0#)
        Dim dZ As Double = Max(Min(scIn.Z, 1.0#), -1.0#)
        Dim cR As Integer = Convert.ToInt32((dX + 1.0#) * 0.5 * 255)
        Dim cG As Integer = Convert.ToInt32((dY + 1.0#) * 0.5 * 255)
        Dim cB As Integer = Convert.ToInt32((dZ + 1.0#) * 0.5 * 255)
        Col = System.Drawing.Color.FromArgb(cR, cG, cB)
        Return True
      End If

      'As a last, desperate resort, try integer conversion.
      Dim iVc As Integer = 0
      ' Remaining values go through ToInteger and are read as packed ARGB, so 0 gives fully
      ' transparent black and -65536 gives opaque red.
      If (ToInteger(iObj, iVc)) Then
        Col = System.Drawing.Color.FromArgb(iVc)
        Return True
      End If

      Return False
    End Function

#End Region

#Region "Geometrical Primitives"
    Public Overloads Shared Function ToOn3dPoint(iObj As Object) As On3dPoint
      ' Anything GenericCoordinates accepts becomes a point, including vectors, plane origins,
      ' colours mapped to -1..1 and text evaluating to a point; W is dropped.
      Dim scIn As GenericCoordinates = GenericCoordinates.AttemptExtract(iObj)
      If (scIn Is Nothing) Then Return Nothing
      Return New On3dPoint(scIn.X, scIn.Y, scIn.Z)
    End Function
    Public Overloads Shared Function ToOn3dVector(iObj As Object) As On3dVector
      If (iObj Is Nothing) Then Return Nothing
      'Try direct conversion
      Dim scIn As GenericCoordinates = GenericCoordinates.AttemptExtract(iObj)
      ' Coordinates are tried first; only when they fail is a straight two-point curve turned into
      ' the vector from its start to its end.
      If (scIn IsNot Nothing) Then Return New On3dVector(scIn.X, scIn.Y, scIn.Z)

      'Try conversion of lines to vectors.
      Dim iL As OnLine = ToOnLine(iObj)
      If (iL IsNot Nothing) Then Return iL.to - iL.from

      Return Nothing
    End Function
    Public Overloads Shared Function ToOn4dPoint(iObj As Object) As On4dPoint
      ' W is kept as the fourth coordinate; point and vector sources without a weight contribute 0
      ' there.
      Dim scIn As GenericCoordinates = GenericCoordinates.AttemptExtract(iObj)
      If (scIn Is Nothing) Then Return Nothing
      Return New On4dPoint(scIn.X, scIn.Y, scIn.Z, scIn.W)
    End Function
    Public Overloads Shared Function ToOnPlane(d As Object) As OnPlane
      If (d Is Nothing) Then Return Nothing
      ' An EH_Plane must be valid to convert; an invalid one returns Nothing instead of being
      ' tried as a point or curve.
      If (TypeOf d Is EH_Plane) Then
        Dim pL As EH_Plane = DirectCast(d, EH_Plane)
        If (pL.IsValid) Then Return New OnPlane(pL)
        Return Nothing
      ElseIf (TypeOf d Is IOnPlane) Then
        Dim pI As IOnPlane = DirectCast(d, IOnPlane)
        Return New OnPlane(pI)
      End If

      ' Any coordinate-like value becomes a plane at that point, parallel to world XY.
      Dim iPt As On3dPoint = ToOn3dPoint(d)
      If (iPt IsNot Nothing) Then Return New OnPlane(iPt, New On3dVector(1, 0, 0), New On3dVector(0, 1, 0))

      ' Curves and surfaces succeed only when planar, returning the plane their IsPlanar test
      ' fills in; anything else ends with Nothing.
      Dim iCrv As OnCurve = ToCurve(d)
      If (iCrv IsNot Nothing) Then
        Dim iPl As New OnPlane
        If (iCrv.IsPlanar(iPl)) Then Return iPl
      End If

      Dim iSrf As OnSurface = ToSurface(d)
      If (iSrf IsNot Nothing) Then
        Dim iPl As New OnPlane
        If (iSrf.IsPlanar(iPl)) Then Return iPl
      End If

      Return Nothing
    End Function
    Public Overloads Shared Function ToOnColor(iObj As Object) As OnColor
      If (iObj Is Nothing) Then Return Nothing
      Dim col As Drawing.Color
      ' Delegates to ToColor, so every text, numeric and coordinate form ToColor accepts works
      ' here as well.
      If (ToColor(iObj, col)) Then Return New OnColor(col)
      Return Nothing
    End Function
    Public Overloads Shared Function ToOnInterval(iObj As Object) As OnInterval
      If (iObj Is Nothing) Then Return Nothing
      If (TypeOf iObj Is IOnInterval) Then Return New OnInterval(DirectCast(iObj, IOnInterval))
      If (TypeOf iObj Is EH_Interval2D) Then
        Dim iX As EH_Interval2D = DirectCast(iObj, EH_Interval2D)
        Return New OnInterval(iX.U0, iX.U1)
      End If
      If (TypeOf iObj Is EH_Curve) Then
        Dim iC As EH_Curve = DirectCast(iObj, EH_Curve)
        ' Referenced curves need their geometry loaded; if loading fails there is no domain to
        ' return.
        If (Not iC.LoadGeometry) Then Return Nothing
        Return New OnInterval(iC.Curve.Domain)
      End If
      If (TypeOf iObj Is IOnCircle) Then Return New OnInterval(0, 2.0# * PI)
      If (TypeOf iObj Is IOnArc) Then
        Dim rA As IOnArc = DirectCast(iObj, IOnArc)
        Dim rC As New OnArcCurve(rA)
        Return New OnInterval(rC.Domain)
      End If
      If (TypeOf iObj Is IOnLine) Then Return New OnInterval(0, 1)
      If (TypeOf iObj Is IOnPolyline) Then
        Dim rP As IOnPolyline = DirectCast(iObj, IOnPolyline)
        Dim rC As New OnPolylineCurve(rP)
        Return New OnInterval(rC.Domain)
      End If

      Dim dblValue As Double
      If (ToDouble(iObj, dblValue)) Then Return New OnInterval(0.0#, dblValue)

      Return Nothing
    End Function
    Public Overloads Shared Function ToOnLine(iObj As Object) As OnLine
      If (iObj Is Nothing) Then Return Nothing
      If (TypeOf iObj Is IOnLine) Then
        Dim iL As IOnLine = DirectCast(iObj, IOnLine)
        Return New OnLine(iL)
      End If

      Dim rcCrv As OnCurve = ToCurve(iObj)
      If (rcCrv Is Nothing) Then Return Nothing
      ' Only curves that are linear and for which IsPolyline returns exactly 2 become a line,
      ' running from the curve's start point to its end point; other straight curves give Nothing.
      If (Not rcCrv.IsLinear) Then Return Nothing
      If (rcCrv.IsPolyline <> 2) Then Return Nothing
      Return New OnLine(rcCrv.PointAtStart, rcCrv.PointAtEnd)
    End Function
    Public Overloads Shared Function ToOnCircle(iObj As Object) As OnCircle
      If (iObj Is Nothing) Then Return Nothing
      If (TypeOf iObj Is IOnCircle) Then
        Dim iC As IOnCircle = DirectCast(iObj, IOnCircle)
        Return New OnCircle(iC)
      End If
      Dim iBase As OnCurve = ToCurve(iObj)
      ' A general curve must be planar, must be an arc within that plane, and the arc must be a
      ' full circle; each failed test returns Nothing.
      If (iBase Is Nothing) Then Return Nothing
      Dim iP As New OnPlane
      If (Not iBase.IsPlanar(iP)) Then Return Nothing

      'Test if the curve is an arc.
      Dim iA As New OnArc
      If (Not iBase.IsArc(iP, iA)) Then Return Nothing

      'Test if the arc is a circle.
      If (Not iA.IsCircle) Then Return Nothing
      Return New OnCircle(iA)
    End Function
    Public Overloads Shared Function ToOnArc(iObj As Object) As OnArc
      If (iObj Is Nothing) Then Return Nothing
      If (TypeOf iObj Is IOnArc) Then
        Dim iArc As IOnArc = DirectCast(iObj, IOnArc)
        Return New OnArc(iArc)
      ElseIf (TypeOf iObj Is IOnCircle) Then
        Dim iC As IOnCircle = DirectCast(iObj, IOnCircle)
        ' A circle becomes an arc spanning the full angle 2π.
        Return New OnArc(iC, 2 * PI)
      End If

      Dim iBase As OnCurve = ToCurve(iObj)
      If (iBase Is Nothing) Then Return Nothing
      Dim iP As New OnPlane
      ' A planar curve that IsArc recognises in its own plane is returned as that arc, whatever
      ' its sweep.
      If (Not iBase.IsPlanar(iP)) Then Return Nothing

      'Test if the curve is an arc.
      Dim iA As New OnArc
      If (Not iBase.IsArc(iP, iA)) Then Return Nothing
      Return iA
    End Function
#End Region

#Region "Data Casting"
    ''' <summary>
    ''' The order of tests decides the wrapper type: goo first, then geometry, then plain values,
    ''' intervals and finally the ByRef geometry converters. The first test that succeeds supplies
    ''' the result.
    ''' </summary>
    Public Overloads Shared Function ToGoo(Data As Object) As IEH_Goo
      If (Data Is Nothing) Then Return Nothing

      'Try Grasshopper data types.
      If (TypeOf Data Is IEH_Goo) Then Return DirectCast(Data, IEH_Goo).Duplicate()

      'Try geometry types.
      Dim tGeom As IEH_GeometricGoo = EH_DataConverter.ToGeometry(Data)
      ' Geometry is tried before plain values, so anything ToGeometry accepts, including
      ' coordinate-like values and text that evaluates to a point, comes back as geometry and
      ' never reaches the checks below.
      If (tGeom IsNot Nothing) Then Return tGeom

      'Try numeric system
      If (TypeOf Data Is Double) Then Return New EH_Number(CDbl(Data))
      If (TypeOf Data Is Single) Then Return New EH_Number(CSng(Data))
      If (TypeOf Data Is Decimal) Then Return New EH_Number(CDec(Data))
      If (TypeOf Data Is String) Then Return New EH_String(DirectCast(Data, String))
      If (TypeOf Data Is Integer) Then Return New EH_Integer(CInt(Data))
      If (TypeOf Data Is Byte) Then Return New EH_Integer(CInt(DirectCast(Data, Byte)))

      'Try colours
      If (TypeOf Data Is Drawing.Color) Then Return New EH_Colour(DirectCast(Data, Drawing.Color))

      'Try Intervals
      Dim iInt1 As EH_Interval = Nothing
      ' Intervals come before Interval², so a value both converters accept becomes a
      ' one-dimensional interval.
      If (ToInterval(Data, iInt1)) Then Return iInt1

      'Try Interval²
      Dim iInt2 As EH_Interval2D = Nothing
      If (ToInterval2D(Data, iInt2)) Then Return iInt2

      'Try conversions to geometrical entities.
      Dim tEdg As EH_MeshFace = Nothing
      ' These converters run only after ToGeometry has declined the value; mesh faces are tried
      ' before curves, surfaces, breps, meshes and boxes.
      If (ToMeshFace(Data, tEdg)) Then Return tEdg

      Dim tCrv As EH_Curve = Nothing
      If (ToCurve(Data, tCrv)) Then Return tCrv

      Dim tSrf As EH_Surface = Nothing
      If (ToSurface(Data, tSrf)) Then Return tSrf

      Dim tBrp As EH_Brep = Nothing
      If (ToBRep(Data, tBrp)) Then Return tBrp

      Dim tMsh As EH_Mesh = Nothing
      If (ToMesh(Data, tMsh)) Then Return tMsh

      Dim tBox As EH_Box = Nothing
      If (ToBox(Data, tBox)) Then Return tBox

      Return Nothing
    End Function
    Public Overloads Shared Function ToGeometry(Data As Object) As IEH_GeometricGoo
      ' Existing geometry goo is returned through DuplicateGeometry rather than as the input
      ' itself.
      If (Data Is Nothing) Then Return Nothing

      'Try Grasshopper data types.
      If (TypeOf Data Is IEH_GeometricGoo) Then Return DirectCast(Data, IEH_GeometricGoo).DuplicateGeometry()

      'Test if the incoming datatype is a Guid
      If (TypeOf Data Is Guid) Then
        ' A Guid is taken as the id of a document object and resolved through an object reference;
        ' an object without geometry yields Nothing from ObjRefToGeometry.
        Dim tObjRef As New MRhinoObjRef(DirectCast(Data, Guid))
        Return ObjRefToGeometry(tObjRef)
      End If

      If (TypeOf Data Is EH_Guid) Then
        Dim gID As EH_Guid = DirectCast(Data, EH_Guid)
        Dim tObjRef As New MRhinoObjRef(gID.Value)
        Return ObjRefToGeometry(tObjRef)
      End If

      'Try to interpret plane type infrastructure.
      If (TypeOf Data Is IOnPlane) Then
        ' Planes are checked before points because GenericCoordinates also accepts a plane,
        ' through its origin, and would otherwise turn it into a point.
        Dim ipL As IOnPlane = DirectCast(Data, IOnPlane)
        Return New EH_Plane(ipL)
      End If

      'Try to interpret geometric primitive types.
      Dim i3dP As On3dPoint = ToOn3dPoint(Data)
      ' Any other coordinate-like value, such as a vector, a colour or text evaluating to a point,
      ' becomes a new point.
      If (i3dP IsNot Nothing) Then
        Dim iP As New EH_Point
        iP.CreateFromCoordinate(i3dP)
        Return iP
      End If

      If (TypeOf Data Is IOnBoundingBox) Then
        Dim iB As IOnBoundingBox = DirectCast(Data, IOnBoundingBox)
        Return New EH_Box(iB)
      End If

      If (TypeOf Data Is EH_Box) Then
        Dim b As EH_Box = DirectCast(Data, EH_Box)
        Return b.DuplicateBoxGeometry()
      End If

      'Try to interpret as a curve
      Dim iCrv As OnCurve = ToCurve(Data)
      ' Curves come before breps and meshes last; the first extractor that succeeds decides the
      ' wrapper type.
      If (iCrv IsNot Nothing) Then
        Return New EH_Curve(iCrv)
      End If

      'Try to interpret as Brep.
      Dim iBRep As OnBrep = ToBRep(Data)
      If (iBRep IsNot Nothing) Then Return New EH_Brep(iBRep)

      'Try to interpret as Mesh.
      Dim iMsh As OnMesh = ToMesh(Data)
      If (iMsh IsNot Nothing) Then Return New EH_Mesh(iMsh)

      Return Nothing
    End Function
    ''' <summary>
    ''' Builds wrappers from the referenced object's id, choosing the wrapper by geometry type;
    ''' geometry types not listed yield Nothing.
    ''' </summary>
    Public Overloads Shared Function ObjRefToGeometry([in] As MRhinoObjRef) As IEH_GeometricGoo
      'Skip object references without geometry.
      If ([in].Geometry() Is Nothing) Then Return Nothing

      Select Case [in].GeometryType()
        Case IRhinoObject.GEOMETRY_TYPE.point_object
          'Create point object
          Dim ehPt As New EH_Point()
          ehPt.CreateFromPointObject([in].Object().Attributes().m_uuid)
          Return ehPt
        Case IRhinoObject.GEOMETRY_TYPE.mesh_object
          Return New EH_Mesh([in].Object().Attributes().m_uuid)
        Case IRhinoObject.GEOMETRY_TYPE.curve_object
          Return New EH_Curve([in].Object().Attributes().m_uuid)
        Case IRhinoObject.GEOMETRY_TYPE.surface_object
          Return New EH_Surface([in].Object().Attributes().m_uuid)
        Case IRhinoObject.GEOMETRY_TYPE.polysrf_object
          Return New EH_Brep([in].Object().Attributes().m_uuid)
      End Select
      Return Nothing
    End Function

    Public Overloads Shared Function ToInterval(iObj As Object, ByRef target As EH_Interval) As Boolean
      If (iObj Is Nothing) Then Return False
      ' An IOnInterval is used directly and anything else goes through ToOnInterval. In both paths
      ' an existing target is overwritten with Set and a missing one is created, so a caller's
      ' instance is kept.
      If (TypeOf iObj Is IOnInterval) Then
        If (target Is Nothing) Then
          target = New EH_Interval(DirectCast(iObj, IOnInterval))
          Return True
        Else
          target.Set(DirectCast(iObj, IOnInterval))
          Return True
        End If
      End If

      Dim iI As OnInterval = ToOnInterval(iObj)
      If (iI IsNot Nothing) Then
        If (target Is Nothing) Then
          target = New EH_Interval(iI)
          Return True
        Else
          target.Set(iI)
          Return True
        End If
      End If

      Return False
    End Function
    Public Overloads Shared Function ToInterval2D(iObj As Object, ByRef target As EH_Interval2D) As Boolean
      If (iObj Is Nothing) Then Return False

      'Check if iObj is an Interval²
      If (TypeOf iObj Is EH_Interval2D) Then
        ' An Interval² is duplicated into a new target or copied into an existing one through Set.
        If (target Is Nothing) Then
          target = DirectCast(iObj, EH_Interval2D).DuplicateInterval()
        Else
          target.Set(DirectCast(iObj, EH_Interval2D))
        End If
        Return True
      End If

      'Check if iObj is a surface.
      If (TypeOf iObj Is EH_Surface) Then
        Dim [iS] As EH_Surface = DirectCast(iObj, EH_Surface)
        ' A surface without a face gives no domain and fails; otherwise the face's u and v domains
        ' become the two intervals.
        If ([iS].Face Is Nothing) Then Return False

        If (target Is Nothing) Then
          target = New EH_Interval2D([iS].Face.Domain(0), [iS].Face.Domain(1))
          Return True
        Else
          target.Set([iS].Face.Domain(0), [iS].Face.Domain(1))
          Return True
        End If
      End If

      Dim iAlp As EH_Interval = Nothing
      ' A one-dimensional interval is used for both directions, so the number 5 gives u:{0.0 To
      ' 5.0} v:{0.0 To 5.0}.
      If (ToInterval(iObj, iAlp)) Then
        If (target Is Nothing) Then
          target = New EH_Interval2D(iAlp, iAlp)
          Return True
        Else
          target.Set(iAlp, iAlp)
          Return True
        End If
      End If

      Return False
    End Function

    ''' <summary>
    ''' Converts any input to a point.
    ''' </summary>
    ''' <param name="iObj">Input object.</param>
    ''' <param name="Pt">Point output variable.</param>
    ''' <returns>True if conversion succeeded, false if it failed.</returns>
    Public Overloads Shared Function ToPoint(iObj As Object, ByRef Pt As EH_Point) As Boolean
      ' When Pt is Nothing and the input is an EH_Point, Pt becomes that same instance, not a
      ' copy, so later changes through Pt also reach the caller's input; an existing Pt is instead
      ' updated from the input's Point.
      If (iObj Is Nothing) Then Return False
      If (TypeOf iObj Is EH_Point) Then
        If (Pt Is Nothing) Then
          Pt = DirectCast(iObj, EH_Point)
          Return True
        Else
          Pt.Set(DirectCast(iObj, EH_Point).Point)
          Return True
        End If
      End If

      Dim p As On3dPoint = ToOn3dPoint(iObj)
      If (p Is Nothing) Then Return False
      ' Other inputs are reduced to coordinates; an existing Pt is reused and overwritten through
      ' CreateFromCoordinate.
      If (Pt Is Nothing) Then Pt = New EH_Point
      Pt.CreateFromCoordinate(p)
      Return True
    End Function
    ''' <summary>
    ''' Converts any input to a vector.
    ''' </summary>
    ''' <param name="iObj">Input object.</param>
    ''' <param name="V">Vector output variable.</param>
    ''' <returns>True if conversion succeeded, false if it failed.</returns>
    Public Overloads Shared Function ToVector(iObj As Object, ByRef V As EH_Vector) As Boolean
      ' A vector is taken directly; otherwise ToOn3dVector also accepts points, plane origins and
      ' straight two-point curves, the last giving end minus start.
      If (iObj Is Nothing) Then Return False
      If (TypeOf iObj Is IOn3dVector) Then
        If (V Is Nothing) Then
          V = New EH_Vector(DirectCast(iObj, IOn3dVector))
          Return True
        Else
          V.Set(DirectCast(iObj, IOn3dVector))
          Return True
        End If
      End If

      Dim ipV As On3dVector = ToOn3dVector(iObj)
      If (ipV IsNot Nothing) Then
        If (V Is Nothing) Then
          V = New EH_Vector(ipV) : Return True
        Else
          V.Set(ipV) : Return True
        End If
      End If

      Return False
    End Function
    ''' <summary>
    ''' Converts any input to a plane.
    ''' </summary>
    ''' <param name="iObj">Input object.</param>
    ''' <param name="V">Plane output variable.</param>
    ''' <returns>True if conversion succeeded, false if it failed.</returns>
    Public Overloads Shared Function ToPlane(iObj As Object, ByRef V As EH_Plane) As Boolean
      If (iObj Is Nothing) Then Return False
      If (TypeOf iObj Is IOnPlane) Then
        If (V Is Nothing) Then
          V = New EH_Plane(DirectCast(iObj, IOnPlane))
          Return True
        Else
          V.Set(DirectCast(iObj, IOnPlane))
          Return True
        End If
      End If

      ' Falls back on ToOnPlane, so a point gives a plane at that point parallel to world XY and a
      ' planar curve or surface gives its own plane.
      Dim ip As OnPlane = ToOnPlane(iObj)
      If (ip IsNot Nothing) Then
        If (V Is Nothing) Then
          V = New EH_Plane(ip)
          Return True
        Else
          V.Set(ip)
          Return True
        End If
      End If

      Return False
    End Function
    Public Overloads Shared Function ToCircle(iObj As Object, ByRef V As EH_Circle) As Boolean
      If (iObj Is Nothing) Then Return False
      If (TypeOf iObj Is IOnCircle) Then
        If (V Is Nothing) Then
          V = New EH_Circle(DirectCast(iObj, IOnCircle))
          Return True
        Else
          V.Set(DirectCast(iObj, IOnCircle))
          Return True
        End If
      End If

      ' Curves that are exactly circles are tried before arcs.
      Dim i_cr As OnCircle = ToOnCircle(iObj)
      If (i_cr IsNot Nothing) Then
        If (V Is Nothing) Then
          V = New EH_Circle(i_cr) : Return True
        Else
          V.Set(i_cr) : Return True
        End If
      End If

      'Try arc casting
      Dim i_ar As OnArc = ToOnArc(iObj)
      ' Any remaining arc, including one shorter than a full turn, is passed on in its IOnCircle
      ' form.
      If (i_ar IsNot Nothing) Then
        If (V Is Nothing) Then
          V = New EH_Circle(DirectCast(i_ar, IOnCircle))
          Return True
        Else
          V.Set(DirectCast(i_ar, IOnCircle))
          Return True
        End If
      End If

      Return False
    End Function
    Public Overloads Shared Function ToArc(iObj As Object, ByRef V As EH_Arc) As Boolean
      If (iObj Is Nothing) Then Return False
      If (TypeOf iObj Is IOnArc) Then
        If (V Is Nothing) Then
          V = New EH_Arc(DirectCast(iObj, IOnArc))
          Return True
        Else
          V.Set(DirectCast(iObj, IOnArc))
          Return True
        End If
      End If

      ' ToOnArc also accepts circles as full arcs and planar curves recognised as arcs.
      Dim i_ar As OnArc = ToOnArc(iObj)
      If (i_ar IsNot Nothing) Then
        If (V Is Nothing) Then
          V = New EH_Arc(i_ar) : Return True
        Else
          V.Set(i_ar) : Return True
        End If
      End If

      Return False
    End Function
    Public Overloads Shared Function ToLine(iObj As Object, ByRef V As EH_Line) As Boolean
      If (iObj Is Nothing) Then Return False
      If (TypeOf iObj Is IOnLine) Then
        If (V Is Nothing) Then
          V = New EH_Line(DirectCast(iObj, IOnLine))
          Return True
        Else
          V.Set(DirectCast(iObj, IOnLine))
          Return True
        End If
      End If

      ' Curves qualify only under ToOnLine's rule of being linear with IsPolyline returning
      ' exactly 2.
      Dim i_lin As OnLine = ToOnLine(iObj)
      If (i_lin IsNot Nothing) Then
        If (V Is Nothing) Then
          V = New EH_Line(i_lin) : Return True
        Else
          V.Set(i_lin) : Return True
        End If
      End If

      Return False
    End Function

    Public Overloads Shared Function ToCurve(iObj As Object) As OnCurve
      ' GenericCurve holds a duplicated or newly built curve for every type it accepts, so the
      ' returned curve is separate from the input's own curve object.
      Dim gC As GenericCurve = GenericCurve.AttemptExtract(iObj)
      If (gC Is Nothing) Then Return Nothing
      Return gC.Curve
    End Function
    Public Overloads Shared Function ToCurve(iObj As Object, ByRef Curve As EH_Curve) As Boolean
      If (iObj Is Nothing) Then Return False
      ' An EH_Curve is copied into the target with Set from the wrapper itself; other sources are
      ' first reduced to a bare curve and the target is set from that.
      If (TypeOf iObj Is EH_Curve) Then
        If (Curve Is Nothing) Then Curve = New EH_Curve
        Curve.Set(DirectCast(iObj, EH_Curve))
        Return True
      End If

      Dim gC As GenericCurve = GenericCurve.AttemptExtract(iObj)
      If (gC IsNot Nothing) Then
        If (Curve Is Nothing) Then Curve = New EH_Curve()
        Curve.Set(gC.Curve)
        Return True
      End If

      Return False
    End Function

    Public Overloads Shared Function ToSurface(iObj As Object) As OnSurface
      ' Returns the surface GenericSurface extracts, or Nothing for unsupported types.
      Dim gS As GenericSurface = GenericSurface.AttemptExtract(iObj)
      If (gS Is Nothing) Then Return Nothing
      Return gS.Surface
    End Function
    Public Overloads Shared Function ToSurface(iObj As Object, ByRef Srf As EH_Surface) As Boolean
      If (iObj Is Nothing) Then Return False

      If (TypeOf iObj Is EH_Surface) Then
        If (Srf Is Nothing) Then Srf = New EH_Surface
        Dim iIn As EH_Surface = DirectCast(iObj, EH_Surface)
        ' Caches are cleared and the reference id copied before the brep is replaced, so the
        ' target holds a new OnBrep built from the input's brep and still refers to the same
        ' document object.
        Srf.ClearCaches()
        Srf.ReferenceID = iIn.ReferenceID
        If (iIn.BRep Is Nothing) Then
          Srf.BRep = Nothing
        Else
          Srf.BRep = New OnBrep(iIn.BRep)
        End If
        Return True
      End If

      Dim sBox As GenericBRep = GenericBRep.AttemptExtract(iObj)
      If (sBox IsNot Nothing) Then
        ' Only single-face breps count as surfaces, so a polysurface makes the conversion fail. A
        ' reused target drops its reference id because its geometry no longer comes from the
        ' document.
        If (sBox.BRep.m_F.Count <> 1) Then Return False
        If (Srf Is Nothing) Then
          Srf = New EH_Surface(sBox.BRep)
          Return True
        End If
        Srf.BRep = New OnBrep(sBox.BRep)
        Srf.ReferenceID = Guid.Empty
        Return True
      End If

      Return False
    End Function

    Public Overloads Shared Function ToBox(iObj As Object, ByRef Box As EH_Box) As Boolean
      If (iObj Is Nothing) Then Return False
      If (TypeOf iObj Is EH_Box) Then
        ' A box wrapper is copied into a new box or into the existing one through Set.
        If (Box Is Nothing) Then Box = New EH_Box(DirectCast(iObj, EH_Box)) : Return True
        Box.Set(DirectCast(iObj, EH_Box)) : Return True
      End If

      If (TypeOf iObj Is IOnBoundingBox) Then
        Dim iB As IOnBoundingBox = DirectCast(iObj, IOnBoundingBox)
        If (Box Is Nothing) Then Box = New EH_Box(iB) : Return True
        Box.Set(iB) : Return True
      End If

      ' Any other geometry is reduced to its bounding box, so a curve gives the box around it and
      ' a point a degenerate one.
      Dim gooX As IEH_GeometricGoo = ToGeometry(iObj)
      If (gooX IsNot Nothing) Then
        If (Box Is Nothing) Then Box = New EH_Box(gooX.Boundingbox) : Return True
        Box.Set(gooX.Boundingbox) : Return True
      End If

      Return False
    End Function

    Public Overloads Shared Function ToBRep(iObj As Object) As OnBrep
      ' Returns the brep GenericBRep extracts, which also covers surfaces and boxes.
      Dim gB As GenericBRep = GenericBRep.AttemptExtract(iObj)
      If (gB Is Nothing) Then Return Nothing
      Return gB.BRep
    End Function
    Public Overloads Shared Function ToBRep(iObj As Object, ByRef Brp As EH_Brep) As Boolean
      If (iObj Is Nothing) Then Return False
      If (TypeOf iObj Is EH_Brep) Then
        If (Brp Is Nothing) Then Brp = New EH_Brep()
        Dim [iS] As EH_Brep = DirectCast(iObj, EH_Brep)
        ' As in ToSurface, caches are cleared and the reference id is copied before the brep is
        ' rebuilt from the input's.
        Brp.ClearCaches()
        Brp.ReferenceID = [iS].ReferenceID
        If ([iS].BRep Is Nothing) Then
          Brp.BRep = Nothing
        Else
          Brp.BRep = New OnBrep([iS].BRep)
        End If
        Return True
      End If

      Dim sBox As GenericBRep = GenericBRep.AttemptExtract(iObj)
      If (sBox Is Nothing) Then Return False

      If (Brp Is Nothing) Then
        Brp = New EH_Brep(sBox.BRep)
        Return True
      End If

      ' A reused target gets a new OnBrep built from the extracted one and loses its reference id;
      ' unlike ToSurface any face count is accepted.
      Brp.BRep = New OnBrep(sBox.BRep)
      Brp.ReferenceID = Guid.Empty
      Return True
    End Function

    Public Overloads Shared Function ToMesh(iObj As Object) As OnMesh
      ' Returns the mesh GenericMesh extracts, or Nothing for unsupported types.
      Dim gM As GenericMesh = GenericMesh.AttemptExtract(iObj)
      If (gM Is Nothing) Then Return Nothing
      Return gM.Mesh
    End Function
    Public Overloads Shared Function ToMesh(iObj As Object, ByRef Msh As EH_Mesh) As Boolean
      If (iObj Is Nothing) Then Return False

      If (TypeOf iObj Is EH_Mesh) Then
        If (Msh Is Nothing) Then Msh = New EH_Mesh()
        Msh.Set(DirectCast(iObj, EH_Mesh))
        Return True
      End If

      Dim gM As GenericMesh = GenericMesh.AttemptExtract(iObj)
      If (gM Is Nothing) Then Return False

      ' A reused target receives a new OnMesh built from the extracted mesh and loses its
      ' reference id.
      If (Msh Is Nothing) Then Msh = New EH_Mesh(gM.Mesh) : Return True
      Msh.Mesh = New OnMesh(gM.Mesh)
      Msh.ReferenceID = Guid.Empty
      Return True
    End Function

    Public Overloads Shared Function ToMeshFace(iObj As Object, ByRef Msh As EH_MeshFace) As Boolean
      ' Only the two mesh-face types are accepted, with no fallback, so ToGoo moves on to its
      ' later converters for anything else.
      If (iObj Is Nothing) Then Return False

      If (TypeOf iObj Is EH_MeshFace) Then
        If (Msh Is Nothing) Then Msh = New EH_MeshFace()
        Msh.Set(DirectCast(iObj, EH_MeshFace))
        Return True
      End If

      If (TypeOf iObj Is IOnMeshFace) Then
        If (Msh Is Nothing) Then Msh = New EH_MeshFace()
        Msh.Set(DirectCast(iObj, IOnMeshFace))
        Return True
      End If

      Return False
    End Function

#End Region

#Region "Supporting Enums and Classes"
    ''' <summary>
    ''' Holds four coordinates in the order x, y, z, w; unspecified ones default to 0, so a 2D
    ''' source leaves z and w at 0.
    ''' </summary>
    Public Class GenericCoordinates
      Inherits Object
      Public Sub New(Optional x As Double = 0.0, Optional y As Double = 0.0, Optional z As Double = 0.0, Optional w As Double = 0.0)
        cList = New Double(3) {x, y, z, w}
      End Sub
      Public Property X As Double
        Get
          Return cList(0)
        End Get
        Set(value As Double)
          cList(0) = value
        End Set
      End Property
      Public Property Y As Double
        Get
          Return cList(1)
        End Get
        Set(value As Double)
          cList(1) = value
        End Set
      End Property
      Public Property Z As Double
        Get
          Return cList(2)
        End Get
        Set(value As Double)
          cList(2) = value
        End Set
      End Property
      Public Property W As Double
        Get
          Return cList(3)
        End Get
        Set(value As Double)
          cList(3) = value
        End Set
      End Property

      ''' <summary>
      ''' Public array backing X, Y, Z and W; the properties index it directly, so it must keep its
      ''' four slots.
      ''' </summary>
      Public cList As Double()

      Public Shared Function AttemptExtract(d As Object) As GenericCoordinates
        ' Early abort if the object is null.
        If (d Is Nothing) Then Return Nothing

        'Check for validity
        Dim dOut As GenericCoordinates = AttemptExtract_Exact(d)
        ' Exact point types are tried before looser sources; for an input matching both, the exact
        ' match decides the coordinates.
        If (dOut IsNot Nothing) Then Return dOut

        dOut = AttemptExtract_Indiscriminate(d)
        If (dOut IsNot Nothing) Then Return dOut

        Return Nothing
      End Function

      Private Shared Function AttemptExtract_Exact(d As Object) As GenericCoordinates
        If (TypeOf d Is EH_Point) Then
          Dim iPt As EH_Point = DirectCast(d, EH_Point)
          ' Referenced points must load their geometry first; if loading fails the value is not
          ' treated as coordinates at all.
          If (Not iPt.LoadGeometry) Then Return Nothing
          Return New GenericCoordinates(iPt.Point.x, iPt.Point.y, iPt.Point.z, 0.0)
        ElseIf (TypeOf d Is IOn3dPoint) Then
          Dim iPt As IOn3dPoint = DirectCast(d, IOn3dPoint)
          Return New GenericCoordinates(iPt.x, iPt.y, iPt.z, 0.0)
        ElseIf (TypeOf d Is IOn2dPoint) Then
          Dim iPt As IOn2dPoint = DirectCast(d, IOn2dPoint)
          Return New GenericCoordinates(iPt.x, iPt.y, 0.0, 0.0)
        ElseIf (TypeOf d Is IOn4dPoint) Then
          Dim iPt As IOn4dPoint = DirectCast(d, IOn4dPoint)
          Return New GenericCoordinates(iPt.x, iPt.y, iPt.z, iPt.w)
        ElseIf (TypeOf d Is IOn2fPoint) Then
          Dim iPt As IOn2fPoint = DirectCast(d, IOn2fPoint)
          Return New GenericCoordinates(iPt.x, iPt.y, 0.0, 0.0)
        ElseIf (TypeOf d Is IOn3fPoint) Then
          Dim iPt As IOn3fPoint = DirectCast(d, IOn3fPoint)
          Return New GenericCoordinates(iPt.x, iPt.y, iPt.z, 0.0)
        ElseIf (TypeOf d Is IOn4fPoint) Then
          Dim iPt As IOn4fPoint = DirectCast(d, IOn4fPoint)
          Return New GenericCoordinates(iPt.x, iPt.y, iPt.z, iPt.w)
        ElseIf (TypeOf d Is IOnPoint) Then
          Dim iPt As IOnPoint = DirectCast(d, IOnPoint)
          ' Point objects contribute the location they hold.
          Return New GenericCoordinates(iPt.point.x, iPt.point.y, iPt.point.z, 0.0)
        Else
          Return Nothing
        End If
      End Function
      ''' <summary>
      ''' Accepts values that are not points but carry coordinates: vectors, a plane's origin,
      ''' colours and text evaluating to a point.
      ''' </summary>
      Private Shared Function AttemptExtract_Indiscriminate(d As Object) As GenericCoordinates
        If (TypeOf d Is IOn3dVector) Then
          Dim iVc As IOn3dVector = DirectCast(d, IOn3dVector)
          Return New GenericCoordinates(iVc.x, iVc.y, iVc.z, 0.0)
        ElseIf (TypeOf d Is IOnPlane) Then
          Dim iPl As IOnPlane = DirectCast(d, IOnPlane)
          Return New GenericCoordinates(iPl.origin.x, iPl.origin.y, iPl.origin.z, 0.0)
        ElseIf (TypeOf d Is IOn2dVector) Then
          Dim i2dV As IOn2dVector = DirectCast(d, IOn2dVector)
          Return New GenericCoordinates(i2dV.x, i2dV.y, 0.0, 0.0)
        ElseIf (TypeOf d Is IOn2fVector) Then
          Dim i2dV As IOn2fVector = DirectCast(d, IOn2fVector)
          Return New GenericCoordinates(i2dV.x, i2dV.y, 0.0, 0.0)
        ElseIf (TypeOf d Is IOn3fVector) Then
          Dim i3dV As IOn3fVector = DirectCast(d, IOn3fVector)
          Return New GenericCoordinates(i3dV.x, i3dV.y, i3dV.z, 0.0)
        ElseIf (TypeOf d Is EH_Colour) Then
          Dim eCol As EH_Colour = DirectCast(d, EH_Colour)
          ' Each colour channel maps 0..255 onto -1..1 by c / 127.5 - 1, so 255 gives 1, 0 gives
          ' -1 and 51 gives -0.6; alpha fills W. ToColor's coordinate branch applies the reverse
          ' mapping.
          Return New GenericCoordinates((eCol.R / 127.5) - 1.0, (eCol.G / 127.5) - 1.0, (eCol.B / 127.5) - 1.0, (eCol.A / 127.5) - 1.0)
        ElseIf (TypeOf d Is IOnColor) Then
          Dim iCol As IOnColor = DirectCast(d, IOnColor)
          Return New GenericCoordinates((iCol.Red / 127.5) - 1.0, (iCol.Green / 127.5) - 1.0, (iCol.Blue / 127.5) - 1.0, (iCol.Alpha / 127.5) - 1.0)
        ElseIf (TypeOf d Is System.Drawing.Color) Then
          Dim dClr As System.Drawing.Color = DirectCast(d, System.Drawing.Color)
          Return New GenericCoordinates((dClr.R / 127.5) - 1.0, (dClr.G / 127.5) - 1.0, (dClr.B / 127.5) - 1.0, (dClr.A / 127.5) - 1.0)
        ElseIf (TypeOf d Is EH_String OrElse TypeOf d Is String) Then
          Dim Str As String = Nothing

          If (TypeOf d Is String) Then Str = DirectCast(d, String) Else Str = DirectCast(d, EH_String).Value
          If (String.IsNullOrEmpty(Str)) Then Return Nothing

          Try
            'Try to evaluate expression
            Dim eP As New EH_ExpressionParser
            'Rewrite syntax.
            Str = EH_ExpressionSyntaxWriter.RewriteAll(Str)
            ' The text is rewritten and evaluated as an expression; only a point result counts,
            ' and any other result or an exception gives Nothing.
            Dim pvP As IEH_ParserVariant = eP.Evaluate(Str)
            If (pvP Is Nothing) Then Return Nothing
            If (TypeOf pvP Is VAR_Point) Then
              Dim pVar As VAR_Point = DirectCast(pvP, VAR_Point)
              ' W takes the constructor default of 0.
              Return New GenericCoordinates(pVar.X, pVar.Y, pVar.Z)
            End If
          Catch eX As Exception
            Return Nothing
          End Try
        End If

        Return Nothing
      End Function
    End Class
    ''' <summary>
    ''' Wraps one OnSurface, reachable through both the public field iSurface and the Surface
    ''' property.
    ''' </summary>
    Public Class GenericSurface
      Inherits Object
      Public iSurface As OnSurface
      Public Sub New(nSurface As OnSurface)
        MyBase.New()
        iSurface = nSurface
      End Sub
      Public Property Surface As OnSurface
        Get
          Return iSurface
        End Get
        Set(value As OnSurface)
          iSurface = value
        End Set
      End Property
      Public Shared Function AttemptExtract(d As Object) As GenericSurface
        ' Early abort if the object is null.
        If (d Is Nothing) Then Return Nothing

        'Check for validity
        If (TypeOf d Is EH_Surface) Then
          ' EH_Surface is tested before IOnSurface so referenced surfaces load their geometry
          ' first; the surface is then duplicated.
          Dim [iS] As EH_Surface = DirectCast(d, EH_Surface)
          If (Not [iS].LoadGeometry) Then Return Nothing
          Return New GenericSurface([iS].Surface.DuplicateSurface())
        ElseIf (TypeOf d Is IOnSurface) Then
          Dim [iS] As IOnSurface = DirectCast(d, IOnSurface)
          Return New GenericSurface([iS].DuplicateSurface())
        ElseIf (TypeOf d Is IOnSphere) Then
          Dim [iS] As IOnSphere = DirectCast(d, IOnSphere)
          Return New GenericSurface([iS].RevSurfaceForm())
        ElseIf (TypeOf d Is IOnCone) Then
          Dim iC As IOnCone = DirectCast(d, IOnCone)
          Return New GenericSurface(iC.RevSurfaceForm())
        ElseIf (TypeOf d Is IOnPlane) Then
          Dim iP As IOnPlane = DirectCast(d, IOnPlane)
          Return New GenericSurface(New OnPlaneSurface(iP))
        ElseIf (TypeOf d Is IOnTorus) Then
          Dim iT As IOnTorus = DirectCast(d, IOnTorus)
          Return New GenericSurface(iT.RevSurfaceForm())
        ElseIf (TypeOf d Is IOnBezierSurface) Then
          Dim iB As IOnBezierSurface = DirectCast(d, IOnBezierSurface)
          Dim n As New OnNurbsSurface()
          ' A Bézier surface is converted to NURBS form; if that conversion fails the result is
          ' Nothing.
          If (iB.GetNurbForm(n)) Then Return New GenericSurface(n)
          Return Nothing
        Else
          Return Nothing
        End If
      End Function
    End Class
    Public Class GenericCurve
      Inherits Object
      Public iCurve As OnCurve
      Public Sub New(nCurve As OnCurve)
        MyBase.New()
        iCurve = nCurve
      End Sub
      Public Property Curve As OnCurve
        Get
          Return iCurve
        End Get
        Set(value As OnCurve)
          iCurve = value
        End Set
      End Property
      Public Shared Function AttemptExtract(d As Object) As GenericCurve
        ' Early abort if the object is null.
        If (d Is Nothing) Then Return Nothing

        'Check for validity
        If (TypeOf d Is EH_Curve) Then
          ' EH_Curve is tested before IOnCurve so referenced curves load their geometry first.
          Dim iC As EH_Curve = DirectCast(d, EH_Curve)
          If (Not iC.LoadGeometry) Then Return Nothing
          Return New GenericCurve(iC.Curve.DuplicateCurve())
        ElseIf (TypeOf d Is IOnCurve) Then
          Dim iC As IOnCurve = DirectCast(d, IOnCurve)
          Return New GenericCurve(iC.DuplicateCurve())
        ElseIf (TypeOf d Is IOnLine) Then
          Dim Ln As IOnLine = DirectCast(d, IOnLine)
          Return New GenericCurve(New OnLineCurve(Ln))
        ElseIf (TypeOf d Is IOnPolyline) Then
          Dim P As IOnPolyline = DirectCast(d, IOnPolyline)
          Return New GenericCurve(New OnPolylineCurve(P))
        ElseIf (TypeOf d Is IOnArc) Then
          Dim rA As IOnArc = DirectCast(d, IOnArc)
          Return New GenericCurve(New OnArcCurve(rA))
        ElseIf (TypeOf d Is IOnCircle) Then
          Dim C As IOnCircle = DirectCast(d, IOnCircle)
          Return New GenericCurve(New OnArcCurve(C))
        ElseIf (TypeOf d Is IOnEllipse) Then
          Dim E As IOnEllipse = DirectCast(d, IOnEllipse)
          Dim nC As New OnNurbsCurve
          ' Ellipses are converted to their NURBS form and that curve is duplicated.
          E.GetNurbForm(nC)
          Return New GenericCurve(nC.DuplicateCurve())
        ElseIf (TypeOf d Is IOnGeometry) Then
          Dim rG As IOnGeometry = DirectCast(d, IOnGeometry)
          ' Generic geometry is accepted only when its object type is a curve; any other geometry
          ' ends with Nothing.
          If (rG.ObjectType() = IOn.object_type.curve_object) Then
            Dim rC As IOnCurve = OnCurve.ConstCast(rG)
            Return New GenericCurve(rC.DuplicateCurve())
          End If
        End If

        Return Nothing
      End Function
    End Class
    Public Class GenericBRep
      Inherits Object
      Public iBRep As OnBrep
      Public Sub New(nBRep As OnBrep)
        MyBase.New()
        iBRep = nBRep
      End Sub
      Public Property BRep As OnBrep
        Get
          Return iBRep
        End Get
        Set(value As OnBrep)
          iBRep = value
        End Set
      End Property
      Public Shared Function AttemptExtract(d As Object) As GenericBRep
        ' Early abort if the object is null.
        If (d Is Nothing) Then Return Nothing

        'Check for validity
        If (TypeOf d Is EH_Surface) Then
          ' Surface and brep wrappers must load their geometry; their brep is then duplicated.
          Dim rS As EH_Surface = DirectCast(d, EH_Surface)
          If (Not rS.LoadGeometry) Then Return Nothing
          Return New GenericBRep(rS.BRep.Duplicate())
        ElseIf (TypeOf d Is EH_Brep) Then
          Dim rS As EH_Brep = DirectCast(d, EH_Brep)
          If (Not rS.LoadGeometry) Then Return Nothing
          Return New GenericBRep(rS.BRep.Duplicate())
        ElseIf (TypeOf d Is EH_Box) Then
          Dim rB As EH_Box = DirectCast(d, EH_Box)
          If (Not rB.IsGeometryLoaded) Then Return Nothing
          ' A box with zero area is rejected instead of being turned into a brep.
          If (rB.Area = 0.0#) Then Return Nothing

          Return New GenericBRep(rB.BRep())
        ElseIf (TypeOf d Is IOnBrep) Then
          Dim iB As IOnBrep = DirectCast(d, IOnBrep)
          Return New GenericBRep(New OnBrep(iB))
        Else
          Dim gS As GenericSurface = GenericSurface.AttemptExtract(d)
          ' Anything GenericSurface accepts becomes a single-face brep through BrepForm.
          If (gS IsNot Nothing) Then Return New GenericBRep(gS.Surface.BrepForm)
          If (TypeOf d Is IOnBoundingBox) Then
            Dim gB As IOnBoundingBox = DirectCast(d, IOnBoundingBox)

            Dim ptCorners As New On3dPointArray
            ' A bounding box is rebuilt as a box brep from its corners; the corners are copied
            ' from the On3dPointArray into a list only to obtain the array ON_BrepBox takes.
            gB.GetCorners(ptCorners)
            Dim ptCrnrs As New List(Of On3dPoint)
            For Each pt As On3dPoint In ptCorners
              ptCrnrs.Add(pt)
            Next
            Dim gBrp As OnBrep = OnUtil.ON_BrepBox(ptCrnrs.ToArray())
            Return New GenericBRep(gBrp)
          End If
        End If

        Return Nothing
      End Function
    End Class
    Public Class GenericMesh
      Inherits Object
      Public iMesh As OnMesh
      Public Sub New(nMesh As OnMesh)
        MyBase.New()
        iMesh = nMesh
      End Sub
      Public Property Mesh As OnMesh
        Get
          Return iMesh
        End Get
        Set(value As OnMesh)
          iMesh = value
        End Set
      End Property
      Public Shared Function AttemptExtract(d As Object) As GenericMesh
        ' There is no explicit Nothing check: TypeOf on Nothing is False in every branch, so
        ' Nothing falls through to the final Return Nothing.
        If (TypeOf d Is EH_Mesh) Then
          Dim iM As EH_Mesh = DirectCast(d, EH_Mesh)
          If (Not iM.LoadGeometry) Then Return Nothing
          ' Referenced meshes load their geometry first; mesh inputs are copied into a new OnMesh,
          ' while EH_Box supplies its mesh through its Mesh method.
          Return New GenericMesh(New OnMesh(iM.Mesh))
        ElseIf (TypeOf d Is IOnMesh) Then
          Dim iM As New OnMesh(DirectCast(d, IOnMesh))
          Return New GenericMesh(iM)
        ElseIf (TypeOf d Is EH_Box) Then
          Dim bR As EH_Box = DirectCast(d, EH_Box)
          Return New GenericMesh(bR.Mesh())
        End If
        Return Nothing
      End Function
    End Class
#End Region
  End Class
End Namespace
