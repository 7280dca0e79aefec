Imports System.IO
Imports System.IO.Compression
Imports Xunit

''' <summary>
''' The stored-code format that every database job rests on: InsertCode stores Zip of the editor
''' text, and GetCode, Search and Submit_Code read it back with UnZip.
''' </summary>
Public Class StoredCodeTests

    <Fact>
    Public Sub UnZipGivesBackWhatZipStored()
        Dim source As String = "Public Sub Main()" & vbCrLf & vbTab & "MsgBox(""Grüße, 你好"")" & vbLf & "End Sub" & vbCrLf
        Assert.Equal(source, UnZip(Zip(source)))

        ' A sample whose gzip data spans several reads of the decompressor.
        Dim random As New Random(1)
        Dim large As New System.Text.StringBuilder()
        For i As Integer = 1 To 200000
            large.Append(ChrW(AscW("a"c) + random.Next(26)))
        Next
        Assert.Equal(large.ToString(), UnZip(Zip(large.ToString())))
    End Sub

    <Fact>
    Public Sub ZipWritesTheUtf16ByteCountBeforeTheGzipData()
        Dim stored As Byte() = Convert.FromBase64String(Zip("abc"))
        Assert.Equal(6, BitConverter.ToInt32(stored, 0))

        Using gzip As New GZipStream(New MemoryStream(stored, 4, stored.Length - 4), CompressionMode.Decompress)
            Dim text As New StreamReader(gzip, System.Text.Encoding.Unicode)
            Assert.Equal("abc", text.ReadToEnd())
        End Using
    End Sub

End Class
