' Writes a text file into a .res file as the native resource of type 0xEBB and name 101, which is
' where ReadStringResource finds an ASP.NET page's string resource.
Imports System.IO

Module Program

    Sub Main(args As String())
        Dim data As Byte() = File.ReadAllBytes(args(0))
        Using writer As New BinaryWriter(File.Create(args(1)))
            ' A .res file starts with an empty entry. Each entry is DataSize, HeaderSize, the type
            ' and the name (each &HFFFF and an ID), DataVersion, MemoryFlags, LanguageId, Version
            ' and Characteristics, then the data padded to four bytes.
            For Each entry As Byte() In {New Byte() {}, data}
                writer.Write(entry.Length)
                writer.Write(32)
                writer.Write(If(entry.Length = 0, &HFFFF, &HEBBFFFF))
                writer.Write(If(entry.Length = 0, &HFFFF, &H65FFFF))
                writer.Write(0)
                writer.Write(CShort(If(entry.Length = 0, 0, &H30)))
                writer.Write(CShort(0))
                writer.Write(0L)
                writer.Write(entry)
                writer.Write(New Byte((4 - entry.Length Mod 4) Mod 4 - 1) {})
            Next
        End Using
    End Sub

End Module
