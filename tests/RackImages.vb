Imports System.Drawing.Imaging
Imports ZXing

''' <summary>
''' Makes scanner bed images: a white bed with DataMatrix codes laid out in a rack's cells.
''' </summary>
Public Module RackImages

    Public Const Dpi As Integer = 300

    ''' <summary>A rack of codes: the prefix, then the column and row digits.</summary>
    Public Function RackCodes(ByVal iCols As Integer, ByVal iRows As Integer, ByVal sPrefix As String) As String(,)
        Dim aCodes(iCols - 1, iRows - 1) As String
        For c As Integer = 0 To iCols - 1
            For r As Integer = 0 To iRows - 1
                aCodes(c, r) = sPrefix & c & r
            Next
        Next
        Return aCodes
    End Function

    ''' <summary>
    ''' A code image, 4 pixels a module; a damaged one has a white band across its middle.
    ''' </summary>
    Public Function CodeImage(ByVal sCode As String, Optional ByVal blDamaged As Boolean = False, Optional ByVal iModule As Integer = 4) As Bitmap
        Dim oMatrix As Common.BitMatrix = New Datamatrix.DataMatrixWriter().encode(sCode, BarcodeFormat.DATA_MATRIX, 0, 0)
        Dim oImage As New Bitmap(oMatrix.Width * iModule, oMatrix.Height * iModule)
        Using g As Graphics = Graphics.FromImage(oImage)
            g.Clear(Color.White)
            For y As Integer = 0 To oMatrix.Height - 1
                For x As Integer = 0 To oMatrix.Width - 1
                    If oMatrix(x, y) Then g.FillRectangle(Brushes.Black, x * iModule, y * iModule, iModule, iModule)
                Next
            Next
            If blDamaged Then g.FillRectangle(Brushes.White, 0, oImage.Height \ 3, oImage.Width, oImage.Height \ 3)
        End Using
        Return oImage
    End Function

    ''' <summary>
    ''' Writes a bed image with aCodes (column, row) centred in the cells of the rack area
    ''' rArea (inches); Nothing leaves a cell empty, a code starting with "!" is damaged, one with "~" has one pixel a module.
    ''' </summary>
    Public Function MakeBed(ByVal aCodes(,) As String, ByVal rArea As RectangleF, Optional ByVal sizeInches As SizeF = Nothing) As String
        If sizeInches.IsEmpty Then sizeInches = New SizeF(4.5, 6.5)
        Dim oBed As New Bitmap(CInt(sizeInches.Width * Dpi), CInt(sizeInches.Height * Dpi))
        oBed.SetResolution(Dpi, Dpi)
        Dim iCols As Integer = aCodes.GetLength(0), iRows As Integer = aCodes.GetLength(1)
        Dim fCellW As Single = rArea.Width * Dpi / iCols, fCellH As Single = rArea.Height * Dpi / iRows
        Using g As Graphics = Graphics.FromImage(oBed)
            g.Clear(Color.White)
            For c As Integer = 0 To iCols - 1
                For r As Integer = 0 To iRows - 1
                    If aCodes(c, r) Is Nothing Then Continue For
                    Using oCode As Bitmap = CodeImage(aCodes(c, r).TrimStart("!"c, "~"c), aCodes(c, r).StartsWith("!"), If(aCodes(c, r).StartsWith("~"), 1, 4))
                        g.DrawImageUnscaled(oCode, CInt(rArea.X * Dpi + (c + 0.5) * fCellW - oCode.Width / 2), CInt(rArea.Y * Dpi + (r + 0.5) * fCellH - oCode.Height / 2))
                    End Using
                Next
            Next
        End Using
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "bed" & Guid.NewGuid.ToString("N") & ".png")
        Using ms As New MemoryStream
            oBed.Save(ms, ImageFormat.Png)
            File.WriteAllBytes(sFile, WithDpi(ms.ToArray()))
        End Using
        oBed.Dispose()
        Return sFile
    End Function

    ''' <summary>
    ''' The PNG with a pHYs chunk giving Dpi, which System.Drawing here does not write.
    ''' </summary>
    Private Function WithDpi(ByVal aPng() As Byte) As Byte()
        Dim aPerMetre() As Byte = BitConverter.GetBytes(CInt(Math.Round(Dpi / 0.0254)))
        Array.Reverse(aPerMetre)
        Dim aChunk As New List(Of Byte)(New Byte() {&H70, &H48, &H59, &H73})
        aChunk.AddRange(aPerMetre)
        aChunk.AddRange(aPerMetre)
        aChunk.Add(1)
        Dim aLength() As Byte = BitConverter.GetBytes(9)
        Array.Reverse(aLength)
        Dim aCrc() As Byte = BitConverter.GetBytes(Crc32(aChunk.ToArray()))
        Array.Reverse(aCrc)
        Dim aResult As New List(Of Byte)(aPng.Take(33))
        aResult.AddRange(aLength)
        aResult.AddRange(aChunk)
        aResult.AddRange(aCrc)
        aResult.AddRange(aPng.Skip(33))
        Return aResult.ToArray()
    End Function

    Private Function Crc32(ByVal aData() As Byte) As UInteger
        Dim iCrc As UInteger = &HFFFFFFFFUI
        For Each b As Byte In aData
            iCrc = iCrc Xor b
            For k As Integer = 0 To 7
                iCrc = If((iCrc And 1UI) <> 0, (iCrc >> 1) Xor &HEDB88320UI, iCrc >> 1)
            Next
        Next
        Return Not iCrc
    End Function

End Module
