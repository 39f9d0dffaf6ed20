' STAND-IN for the WSQ image library's .NET wrapper (WSQImageLibraryNativeMethods over the native
' WSQ_libraryCE.dll), which can't be had here. Managed code on System.Drawing with just the members
' that Form1 calls. It does no wavelet compression: its WSQ layout is plain and uncompressed, the
' WSQ start-of-image marker bytes FF A0, then width, height and ppi (32-bit integers), the comment
' (a length-prefixed UTF-8 string) and width*height gray bytes, row by row from the top. The
' bitrate is taken and not used. Bytes in any other layout give no picture. File types: 1 WSQ,
' 2 BMP, 5 JPG. The licence check always refuses. The properties dialog is not shown.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text

Public Class WSQImageLibraryNativeMethods

    Public Function pCreateBMPFromFile(ByVal file_name As String) As IntPtr
        Dim data As Byte() = File.ReadAllBytes(file_name)
        Dim picture As Bitmap = Decode(data, data.Length)
        If picture Is Nothing Then picture = New Bitmap(New MemoryStream(data))
        Return picture.GetHbitmap()
    End Function

    Public Sub pSetShowFilePropertiesDialog(ByVal show_dialog As Integer)
    End Sub

    Public Function pSaveBMPToFile(ByVal hbitmap As IntPtr, ByVal file_name As String, ByVal file_type As Integer) As Integer
        Return Save(Image.FromHbitmap(hbitmap), file_name, file_type)
    End Function

    Public Sub pWSQ_decode_stream(ByVal data As Byte(), ByVal size As Integer, ByRef pixels As Byte(), ByRef width As Integer, ByRef height As Integer, ByRef ppi As Integer, ByRef comment As String)
        If size < 2 OrElse data(0) <> &HFF OrElse data(1) <> &HA0 Then Return
        Dim reader As New BinaryReader(New MemoryStream(data, 2, size - 2))
        width = reader.ReadInt32()
        height = reader.ReadInt32()
        ppi = reader.ReadInt32()
        comment = reader.ReadString()
        pixels = reader.ReadBytes(width * height)
    End Sub

    Public Function pCreateBMPFromWSQByteArray(ByVal data As Byte(), ByVal size As Integer) As IntPtr
        Dim picture As Bitmap = Decode(data, size)
        If picture Is Nothing Then Return IntPtr.Zero
        Return picture.GetHbitmap()
    End Function

    Public Function pSaveWSQByteArrayToImageFile(ByVal data As Byte(), ByVal size As Integer, ByVal file_name As String, ByVal file_type As Integer) As Integer
        Dim picture As Bitmap = Decode(data, size)
        If picture Is Nothing Then Return 0
        Return Save(picture, file_name, file_type)
    End Function

    Public Sub pWSQ_encode_stream(ByVal pixels As Byte(), ByVal width As Integer, ByVal height As Integer, ByVal bitrate As Double, ByVal ppi As Integer, ByVal comment As String, ByRef data As Byte(), ByRef size As Integer)
        Dim stream As New MemoryStream()
        Dim writer As New BinaryWriter(stream)
        writer.Write(New Byte() {&HFF, &HA0})
        writer.Write(width)
        writer.Write(height)
        writer.Write(ppi)
        writer.Write(comment)
        writer.Write(pixels, 0, width * height)
        data = stream.ToArray()
        size = data.Length
    End Sub

    Public Sub pGenerateWSQLibrarySerialNumber()
        Dim machine As String = Environment.MachineName & "/" & Environment.OSVersion.ToString() & "/" & Environment.ProcessorCount
        Dim hash As Byte() = MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(machine))
        File.WriteAllText("wsq_ce_serial_number.txt", BitConverter.ToString(hash, 0, 8))
    End Sub

    ' The licence check: refuses every code.
    Public Function pUnlockWSQLibrary(ByVal authorization_code As String) As Integer
        Return 0
    End Function

    ' A gray bitmap from bytes in the stand-in WSQ layout, or Nothing for any other bytes.
    Private Function Decode(ByVal data As Byte(), ByVal size As Integer) As Bitmap
        Dim pixels As Byte() = Nothing
        Dim width, height, ppi As Integer
        Dim comment As String = Nothing
        pWSQ_decode_stream(data, size, pixels, width, height, ppi, comment)
        If pixels Is Nothing Then Return Nothing
        Dim argb(width * height - 1) As Integer
        For i As Integer = 0 To argb.Length - 1
            argb(i) = &HFF000000 Or (pixels(i) * &H10101)
        Next
        Dim picture As New Bitmap(width, height, PixelFormat.Format32bppArgb)
        If ppi > 0 Then picture.SetResolution(ppi, ppi)
        Dim bits As BitmapData = picture.LockBits(New Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
        Marshal.Copy(argb, 0, bits.Scan0, argb.Length)
        picture.UnlockBits(bits)
        Return picture
    End Function

    ' Writes the picture as the file type through a FileStream; 1 when the file was written, else 0.
    Private Function Save(ByVal picture As Image, ByVal file_name As String, ByVal file_type As Integer) As Integer
        If file_type <> 1 AndAlso file_type <> 2 AndAlso file_type <> 5 Then Return 0
        Try
            Using stream As New FileStream(file_name, FileMode.Create)
                If file_type <> 1 Then
                    picture.Save(stream, If(file_type = 2, ImageFormat.Bmp, ImageFormat.Jpeg))
                    Return 1
                End If
                Dim source As New Bitmap(picture)
                Dim bits As BitmapData = source.LockBits(New Rectangle(0, 0, source.Width, source.Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
                Dim argb(source.Width * source.Height - 1) As Integer
                Marshal.Copy(bits.Scan0, argb, 0, argb.Length)
                source.UnlockBits(bits)
                Dim gray(argb.Length - 1) As Byte
                For i As Integer = 0 To argb.Length - 1
                    gray(i) = CByte((((argb(i) >> 16) And &HFF) * 299 + ((argb(i) >> 8) And &HFF) * 587 + (argb(i) And &HFF) * 114 + 500) \ 1000)
                Next
                Dim data As Byte() = Nothing
                Dim size As Integer
                pWSQ_encode_stream(gray, source.Width, source.Height, 0, CInt(picture.HorizontalResolution), "", data, size)
                stream.Write(data, 0, size)
            End Using
            Return 1
        Catch ex As IOException
            Return 0
        End Try
    End Function

End Class
