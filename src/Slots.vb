''' <summary>
''' The slot area that other programs write: 1000 slots of one Single each, slot N at offset
''' 4 × N of a file in the temp folder that every process maps into memory.
''' </summary>
Module Slots

    Private view As MemoryMappedViewAccessor

    Friend Function ReadSlot(ByVal index As Integer) As Single
        If view Is Nothing Then
            view = MemoryMappedFile.CreateFromFile(Path.Combine(Path.GetTempPath(), "TaltaNia.slots"), FileMode.OpenOrCreate, Nothing, 4000).CreateViewAccessor()
        End If
        Return view.ReadSingle(4 * index)
    End Function

End Module
