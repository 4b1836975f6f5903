Namespace GH_IO

  ''' <summary>
  ''' Callers name the serializable interface both GH_IO.GH_ISerializable and
  ''' GH_IO.Serialization.GH_ISerializable. The one in GH_IO lives in this module: a qualified
  ''' GH_IO.GH_ISerializable finds it, while a bare GH_ISerializable in a file that imports both
  ''' namespaces finds the namespace type first. It adds nothing to the Serialization interface, so
  ''' its implementers pass to GH_Archive.AppendObject and ExtractObject.
  ''' </summary>
  Public Module GH_Interfaces

    Public Interface GH_ISerializable
      Inherits Serialization.GH_ISerializable
    End Interface

  End Module

End Namespace
