''' <summary>
''' Build step of src/App.vbproj: writes the Win32 string resource (type 0xEBB, id 101) that the
''' precompiled pages read, as a .res file. Arguments: the markup text file, the offset of its
''' first byte in the resource (the bytes before it are padding), its length in bytes, the .res file.
''' </summary>
Module StringResource

    Function Main(ByVal args As String()) As Integer
        Dim text As Byte() = IO.File.ReadAllBytes(args(0))
        Dim offset As Integer = CInt(args(1)), length As Integer = CInt(args(2))
        If text.Length <> length Then
            Console.Error.WriteLine(args(0) & " has " & text.Length & " bytes; the page's chunks take " & length)
            Return 1
        End If
        Dim data(offset + length - 1) As Byte
        For i As Integer = 0 To offset - 1
            data(i) = 32
        Next
        text.CopyTo(data, offset)
        ' An empty entry, then the entry of type 0xEBB, id 101 and its data, DWORD-aligned
        Using w As New IO.BinaryWriter(IO.File.Create(args(3)))
            For Each entry As Integer() In {New Integer() {0, 0, 0}, New Integer() {data.Length, &HEBB, 101}}
                w.Write(entry(0))
                w.Write(32)
                w.Write(&HFFFFUS) : w.Write(CUShort(entry(1)))
                w.Write(&HFFFFUS) : w.Write(CUShort(entry(2)))
                w.Write(New Byte(15) {})
            Next
            w.Write(data)
            w.Write(New Byte((4 - data.Length Mod 4) Mod 4 - 1) {})
        End Using
        Return 0
    End Function
End Module
