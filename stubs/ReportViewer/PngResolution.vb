' Stand-in helper for the Microsoft ReportViewer WinForms control's image renderer (a report renderer the package registry
' here does not serve): libgdiplus under Mono writes PNGs without a pHYs chunk, so the page's dpi is put back in here.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace Microsoft.Reporting.WinForms

    Friend Module PngResolution
        ''' <summary>Saves the bitmap as PNG, adding a pHYs chunk with its resolution when the encoder left it out.</summary>
        Friend Sub SavePng(bmp As Bitmap, target As Stream)
            Dim png As Byte()
            Using ms As New MemoryStream()
                bmp.Save(ms, ImageFormat.Png)
                png = ms.ToArray()
            End Using
            Const ihdrEnd As Integer = 8 + 4 + 4 + 13 + 4
            If png.Length < ihdrEnd OrElse HasChunk(png, "pHYs") Then
                target.Write(png, 0, png.Length)
                Return
            End If
            Dim data(8) As Byte
            PutUInt32(data, 0, CUInt(Math.Round(bmp.HorizontalResolution / 0.0254)))
            PutUInt32(data, 4, CUInt(Math.Round(bmp.VerticalResolution / 0.0254)))
            data(8) = 1 ' unit: metre
            Dim chunk(4 + 4 + 9 + 4 - 1) As Byte
            PutUInt32(chunk, 0, 9)
            chunk(4) = AscW("p"c) : chunk(5) = AscW("H"c) : chunk(6) = AscW("Y"c) : chunk(7) = AscW("s"c)
            Array.Copy(data, 0, chunk, 8, 9)
            PutUInt32(chunk, 17, Crc32(chunk, 4, 13))
            target.Write(png, 0, ihdrEnd)
            target.Write(chunk, 0, chunk.Length)
            target.Write(png, ihdrEnd, png.Length - ihdrEnd)
        End Sub

        Private Function HasChunk(png As Byte(), type As String) As Boolean
            Dim i As Integer = 8
            While i + 8 <= png.Length
                Dim length = (CInt(png(i)) << 24) Or (CInt(png(i + 1)) << 16) Or (CInt(png(i + 2)) << 8) Or png(i + 3)
                Dim name = System.Text.Encoding.ASCII.GetString(png, i + 4, 4)
                If name = type Then Return True
                If name = "IDAT" OrElse length < 0 Then Return False
                i += 12 + length
            End While
            Return False
        End Function

        Private Sub PutUInt32(buffer As Byte(), offset As Integer, value As UInteger)
            buffer(offset) = CByte((value >> 24) And &HFFUI)
            buffer(offset + 1) = CByte((value >> 16) And &HFFUI)
            buffer(offset + 2) = CByte((value >> 8) And &HFFUI)
            buffer(offset + 3) = CByte(value And &HFFUI)
        End Sub

        Private Function Crc32(buffer As Byte(), offset As Integer, count As Integer) As UInteger
            Dim crc As UInteger = &HFFFFFFFFUI
            For i = offset To offset + count - 1
                crc = crc Xor buffer(i)
                For k = 0 To 7
                    crc = If((crc And 1UI) <> 0, (crc >> 1) Xor &HEDB88320UI, crc >> 1)
                Next
            Next
            Return crc Xor &HFFFFFFFFUI
        End Function
    End Module

End Namespace
