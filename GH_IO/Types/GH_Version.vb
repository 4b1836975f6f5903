Namespace GH_IO.Types

  ''' <summary>
  ''' A three-part version number, written "major.minor.revision". Nothing orders below every version.
  ''' </summary>
  Public Class GH_Version
    Public Major As Integer
    Public Minor As Integer
    Public Revision As Integer

    Public Sub New(ByVal major As Integer, ByVal minor As Integer, ByVal revision As Integer)
      Me.Major = major
      Me.Minor = minor
      Me.Revision = revision
    End Sub

    ''' <summary>
    ''' For example, a version built from 1, 2, 10 gives "1.2.10".
    ''' </summary>
    Public Overrides Function ToString() As String
      Return String.Format("{0}.{1}.{2}", Major, Minor, Revision)
    End Function

    ''' <summary>
    ''' Orders by Major, then Minor, then Revision. When either side is Nothing, it compares whether
    ''' each side is not Nothing, so Nothing sorts below any version and two Nothings compare equal.
    ''' Example: 1.2.10 against 1.3.0 differs at Minor, and 2 &lt; 3 gives -1.
    ''' </summary>
    Private Shared Function Compare(ByVal a As GH_Version, ByVal b As GH_Version) As Integer
      If a Is Nothing OrElse b Is Nothing Then Return (a IsNot Nothing).CompareTo(b IsNot Nothing)
      If a.Major <> b.Major Then Return a.Major.CompareTo(b.Major)
      If a.Minor <> b.Minor Then Return a.Minor.CompareTo(b.Minor)
      Return a.Revision.CompareTo(b.Revision)
    End Function

    Public Shared Operator <(ByVal a As GH_Version, ByVal b As GH_Version) As Boolean
      Return Compare(a, b) < 0
    End Operator

    Public Shared Operator >(ByVal a As GH_Version, ByVal b As GH_Version) As Boolean
      Return Compare(a, b) > 0
    End Operator
  End Class

End Namespace
