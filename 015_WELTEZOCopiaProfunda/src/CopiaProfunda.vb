' Deep copy of a <Serializable> object through a binary serialization round trip.
Public Class CopiaProfunda
  Public Shared Function SuperClon(Of T)(ByVal obj As T) As T
    If obj Is Nothing Then Return obj
    Using ms As New MemoryStream
      Dim bf As New BinaryFormatter
      bf.Serialize(ms, obj)
      ms.Position = 0
      Return CType(bf.Deserialize(ms), T)
    End Using
  End Function
End Class
