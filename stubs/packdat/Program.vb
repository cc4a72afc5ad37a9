' Packs the publishing tool's stand-in into the viewer's .dat file, in the layout
' Utils.ExportDat reads: raw DEFLATE of six big-endian UInt32 (offset and size of ps4pub, di and
' sc), then the files. di and sc are never run by the viewer and stay empty.
' Usage: packdat <ps4pub.exe> <PS4PKGViewer.dat>
Imports System.IO
Imports System.IO.Compression

Module Program
    Sub Main(ByVal args As String())
        Dim tool As Byte() = File.ReadAllBytes(args(0))
        Dim header As New List(Of Byte)
        For Each value As Integer In {24, tool.Length, 24 + tool.Length, 0, 24 + tool.Length, 0}
            header.AddRange({CByte(value >> 24 And 255), CByte(value >> 16 And 255), CByte(value >> 8 And 255), CByte(value And 255)})
        Next
        Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(args(1))))
        Using output As FileStream = File.Create(args(1)), deflate As New DeflateStream(output, CompressionMode.Compress)
            deflate.Write(header.ToArray(), 0, header.Count)
            deflate.Write(tool, 0, tool.Length)
        End Using
    End Sub
End Module
