' Builds a precompiled page's string resource: pads each part of the page's markup to the size of
' the slice that its class reads, and writes the parts as a Win32 .res file (type 0xEBB, id 101).
' Usage: ResourceBuilder page-class.vb page-markup.htm out.res
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Module ResourceBuilder

    Function Main(args As String()) As Integer
        Dim sizes = Regex.Matches(File.ReadAllText(args(0)), "WriteUTF8ResourceString\(__w, \d+, (\d+)").Select(Function(m) CInt(m.Groups(1).Value)).ToArray()
        Dim parts = Regex.Split(File.ReadAllText(args(1)), "<%--.*?--%>", RegexOptions.Singleline)
        If parts.Length <> sizes.Length Then Return Fail($"{args(1)} has {parts.Length} parts, {args(0)} reads {sizes.Length}")
        Dim data As New MemoryStream()
        For i = 0 To parts.Length - 1
            Dim padding = sizes(i) - Encoding.UTF8.GetByteCount(parts(i))
            If padding < 0 Then Return Fail($"part {i + 1} of {args(1)} is {-padding} bytes too long")
            Dim bytes = Encoding.UTF8.GetBytes(parts(i).Insert(parts(i).LastIndexOf(vbLf), New String(" "c, padding)))
            data.Write(bytes, 0, bytes.Length)
        Next
        Using res As New BinaryWriter(File.Create(args(2)))
            WriteEntry(res, 0, 0, Array.Empty(Of Byte)()) ' every .res file opens with an empty entry
            WriteEntry(res, &HEBB, 101, data.ToArray())
        End Using
        Return 0
    End Function

    ' One entry: its 32-byte header (numeric type and name, no flags, neutral language), then its data padded to 4 bytes.
    Sub WriteEntry(res As BinaryWriter, type As Integer, id As Integer, data As Byte())
        res.Write(data.Length)
        res.Write(32)
        res.Write(type << 16 Or &HFFFF)
        res.Write(id << 16 Or &HFFFF)
        res.Write(New Byte(15) {})
        res.Write(data)
        res.Write(New Byte((4 - data.Length Mod 4) Mod 4 - 1) {})
    End Sub

    Function Fail(message As String) As Integer
        Console.Error.WriteLine("ResourceBuilder: error: " & message)
        Return 1
    End Function

End Module
