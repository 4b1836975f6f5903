Namespace GH_IO.Serialization

  ''' <summary>
  ''' The write half: an object that writes itself to an archive chunk. Callers also spell it
  ''' IGH_Writeable and IGH_Writable; those add nothing, so every spelling names this one Write.
  ''' </summary>
  Public Interface IGH_Writer
    Function Write(ByVal writer As GH_IWriter) As Boolean
  End Interface

  Public Interface IGH_Writeable
    Inherits IGH_Writer
  End Interface

  Public Interface IGH_Writable
    Inherits IGH_Writer
  End Interface

  ''' <summary>The read half; IGH_Readable is another spelling of it.</summary>
  Public Interface IGH_Reader
    Function Read(ByVal reader As GH_IReader) As Boolean
  End Interface

  Public Interface IGH_Readable
    Inherits IGH_Reader
  End Interface

  ''' <summary>Both halves, for types that are parts of a larger chunk.</summary>
  Public Interface GH_IChunkPart
    Inherits IGH_Writeable, IGH_Writable, IGH_Readable
  End Interface

  ''' <summary>
  ''' An object that writes itself to and reads itself from an archive chunk. It holds every
  ''' spelling above, so an implementer may name its Write and Read by any of them.
  ''' </summary>
  Public Interface GH_ISerializable
    Inherits GH_IChunkPart
  End Interface

End Namespace
