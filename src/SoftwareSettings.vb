' Holds app-wide values and a pair of string compression helpers. Zip turns text into UTF-16
' bytes, gzips them, puts the uncompressed byte count in front as a 4-byte integer and returns the
' result as Base64. UnZip reverses those steps and uses the count to size its output buffer.
' HomePage and the code text read in Search both pass through UnZip, so stored values must follow
' Zip's format.
Imports System.IO.Compression
Imports System.IO

Module SoftwareSettings
    ''' <summary>
    ''' Every OleDbConnection that Search opens is built from this string.
    ''' </summary>
    Public DataConnection As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=HSSourceDB.accdb;Persist Security Info=False;"
    ''' <summary>
    ''' Unzipped when the module initializes, so a malformed value would make the first use of any
    ''' member in this module fail.
    ''' </summary>
    Public HomePage As String = UnZip("fjEAAB+LCAAAAAAABADtW21z00YQ3s+d6X8QMJ220yaOIaRADQN5gdBJiqcOKXzKyJYcu1i2aimYtNP/3mefO1myYhvZVgIeGE3s093t3r7d3t1zTk1uyb68kj05kbdSlwNx5BDlYzlCqS6vZRell2h35LZsSAXPn3IP71raR8/9CYpt2ZQtfJ/IUFzpSyRdifE3QNmVHqkO5HfweiLfyjdSkw7aA7Sk7z56evbdsU+NXGL089FyKA3U7YGrh3cH8vXlPUp99Bhg5Ev0r0xQTPIKUBdjFIejxxJCM1/+lgtQvJfH0qK8seW4gb9L9NGRJlses/QBn5WxHr+iTwe8h9BdR3HQq4vyAHwe4LkvD1GqXpEp4ihXpU0elfbfqS3Jo7L1qP8jvN2BH7YwnovxHkKqeZRtq9UGtFfJu/RdTD59cgzovaJcRtCiK+e0ifJoUjKvML1GzT/gobRVaBGitihtG5IGoO/Bmkp/Cj5DjO0yAn9GzTOrYY9vh2jvMXo0Xlq2zwt62Kc9po/8H2untTQZl5c34K+sfa5P01QvF1Tv4Nchxr8AlQd757VoZ575/ALG2jlk6YPPcCJiinl9koPOnXYh+tm+C796bQ291gHlon67n3nWNzvexYr7cYv3aGsftJ3c2PdkZ82yawc6f5m+rhby1Txfr9tK2oHMX6qvi/hqtq+rmCXr5uvtNfb1MjzK9fe6ze0Yo63vieZm/P05+WuT3IbUQqVa37n6NS/P8nvypujJLDwii57k0ZDbciyNDBq0QzRoC593MWOT0g6+t9HXoQ7K7TEkVFToQP6APifyCt8JHlTJIUK18fk6L1fLyqEWmo6h1Ch3k1o5GQ1V8hHs5aGmAzurrN+NMapZXlJu02WZRzFLtnk0eTSsOK3uloviZabvcuOEoDwBB0W6HHD0aVeXGJiZtTFLbcayljzUtXAeDawcShfT145F0PqYNz7rA/rfZ4+BOAX0MXhZyDOvh1FaPGsPML5Ka5C/IU+e6vsEBXxEfHLEZ5Oy9MktIn6np9QRM5KPVo39gDFyOO73PaVt5PqqbV300+9wYe9XFvC/6Z1E2OcZkR4xVvVxj/ERwQOTK8tynNMR1LMm5iLGkTcTU11cape5/RzcNW6yGUcj4TS3QlYRJ1XmQPWM4bGs3ValX90qq8Tix3vffGbcBm2DGcggUkkW3F4pC77Gp67PMXPX5lKzPuV4Mb4ZWZQ25aER+wTrqkefe9xH7IJzzGypcWpQQZ8RkmZok5kvJMm6LWZExRLNDmVIyqy2qqsZrQyJs5Y0Uh/IB9TpyLGka4G5d3HkOe+czscrisM1vcc2jfuROIx9U0r2aA51DLCSm7m7mg5KvbzPkqh8zrUzBqfh2K6rxGV5UbTLO7Ierdtl7LTGq7DPDBXbyBix3KHNL+kPF95zuEfQ/XBvvC/ucqUvN3Z0Xje5c44nZIy44wwZ4WbHoTFkoswlVh7ZFbtMWXzml5a1hsv1zpsjV7njn+LTZ8xf8gZgODFyk7sg4zPTrtJkraefZVvE2CArh/FEZCVs5XaLRr7ktjXbciBvkBt+4Pm0Oe6p+7NIfixZ7iNwd3OeM7MgkT5rtxHbPJtv2tyLBhNeMPvTv5hVs1pFN6zX9LyanOJSW9/snJ7Mpavk0yN7mrjg+qCaNLhyJTp/Pvn1GSSrQ5o3Y/uX6+ldaDwomeceT3Llc23gKZvnndJz6y7mpCIXJ6XL+hOecnleT0z9xmzuXhPXBmJLEa6w9FWozlVfV+Wy+R7ir2yeA+KYQ9ijQ3SlV/IIJ1xby+X55hqizfDcZ84pl/Mxd2nvyHuE9eJTnAS+4j2Lj/Dp8J7JXYTu2TYYRV2eOa/ijIFt0x3WI+5HutxDmRuNvtyXB/IL/p7yFGv6ZpHGxSiyuOMq2NGiVllljNSn+isPReR1hJfkr3vlBG/t8ZdaefsXQWKLo9w1ey4KqHFLkt+xZhHjKIcZh+h5yc/UDxV866+dNrCP131xhZm8CdoWLebYG5UOzxTKPWQsx2yL7a+lfHvDcsboCRe2dI1jh8R9HEl+0Wp06VpsqJ+7lVHfBmjR2vfU6cLWn0G+DawXLUaCYkLap3IjMnWsdfQMfQY7pkjWGamuSnuKObKPvfVd/NWxerzFLD2UHczXcqXucg6qr5RvxHNs0WgZQJPkJBhlYsenXq8RyxXwr6BXzBgy32c8X/YtSraH5wz6vQC9RlybcjQZxQbfU2m2rlg0e269bee3ibY6JayzxoHHHd7yJIhFmzz1htHc9XQthjgiVXKSDO2bypmgbreWtnwAzbISztbweuxvZq1iul3Ev895nto6vUXUcausy94Bp7VFddecleShVfP3l30HMf8ut/LR21zTJ7k/zt8+V6bcP9c4T7M8a5n/FHgi/wNUEUiyfjEAAA==")
    Public Function Zip(ByVal text As String) As String
        ' Unicode here means UTF-16, two bytes per character, so "abc" gives 6 bytes, and that
        ' count becomes the prefix.
        Dim buffer As Byte() = System.Text.Encoding.Unicode.GetBytes(text)
        Dim ms As New MemoryStream()
        ' Passing True leaves ms open after the gzip stream is disposed, and the dispose is what
        ' writes the final compressed bytes.
        Using zipStream As New GZipStream(ms, CompressionMode.Compress, True)
            zipStream.Write(buffer, 0, buffer.Length)
        End Using

        ms.Position = 0

        ' New Byte(n) makes n + 1 elements, so Length - 1 gives exactly Length bytes.
        Dim compressed As Byte() = New Byte(CInt(ms.Length - 1)) {}
        ms.Read(compressed, 0, compressed.Length)

        ' Length + 3 gives Length + 4 elements: four bytes for the length prefix followed by the
        ' compressed data.
        Dim gzBuffer As Byte() = New Byte(compressed.Length + 3) {}
        System.Buffer.BlockCopy(compressed, 0, gzBuffer, 4, compressed.Length)
        ' BitConverter uses the machine's byte order, and UnZip reads the prefix back with the
        ' same converter.
        System.Buffer.BlockCopy(BitConverter.GetBytes(buffer.Length), 0, gzBuffer, 0, 4)
        Return Convert.ToBase64String(gzBuffer)
    End Function

    Public Function UnZip(ByVal compressedText As String) As String
        Dim gzBuffer As Byte() = Convert.FromBase64String(compressedText)
        Using ms As New MemoryStream()
            ' The first four bytes hold the original byte count, and everything after them is the
            ' gzip stream.
            Dim msgLength As Integer = BitConverter.ToInt32(gzBuffer, 0)
            ms.Write(gzBuffer, 4, gzBuffer.Length - 4)

            ' A prefix of 6 gives a 6-byte buffer, and a prefix of 0 gives an empty one.
            Dim buffer As Byte() = New Byte(msgLength - 1) {}

            ms.Position = 0
            Using zipStream As New GZipStream(ms, CompressionMode.Decompress)
                ' A Read may return fewer bytes than asked, so it is repeated until the buffer is
                ' full or the data ends.
                Dim total As Integer = 0
                Dim count As Integer = -1
                While total < buffer.Length And count <> 0
                    count = zipStream.Read(buffer, total, buffer.Length - total)
                    total += count
                End While
            End Using
            ' The whole buffer is decoded, so if the data ended early, the unfilled tail stays as
            ' zero bytes and comes out as NUL characters.
            Return System.Text.Encoding.Unicode.GetString(buffer, 0, buffer.Length)

        End Using
    End Function
End Module
