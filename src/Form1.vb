Imports System.Runtime.InteropServices
Imports WSQImageLibraryNativeMethods


''' <summary>
''' Demo application to show developer the
''' methods to compress and decompress images
''' using the WSQ library.
''' It works with bitmaps that are gray-scale 
''' with 256 gray-levels and have only one 
''' color plane (1 bpp)
''' and memory streams that contain such pictures.
''' </summary>
Public Class Form1
    ' the handle of the bitmap to be used to display
    ' the loaded or processed image

    Private hbitmap_ As IntPtr

    ' the .NET wrapper for WSQ library
    ' written in C++ and available in compiled form
    ' in the DLL.
    Private WSQ_library_native_methods As WSQImageLibraryNativeMethods

    ' initial compressed data

    Private input_data_stream As Byte()

    ' compressed data flipped horizontally
    ' left <-> right

    Private input_data_stream2 As Byte()

    ' decompressed data

    Private output_data_stream As Byte()

    ' flipped data, ready for compression
    Private output_data_stream2 As Byte()

    ' used when reading back WSQ
    Private pwidth As Integer
    Private pheight As Integer
    Private ppi As Integer
    Private comment_text As String
    Private bitrate As Double

    ' native entry points of the WSQ library

    <DllImport("WSQ_libraryCE.dll", EntryPoint:="CreateBMPFromFile", CharSet:=CharSet.Unicode)> _
    Public Shared Function CreateBMPFromFile(ByVal lpszFileName As String) As IntPtr
    End Function

    <DllImport("WSQ_libraryCE.dll", EntryPoint:="SaveBMPToFile", CharSet:=CharSet.Unicode)> _
    Public Shared Function SaveBMPToFile(ByVal hBitmap As IntPtr, ByVal lpszFileName As String, ByVal ifiletype As Short) As Integer
    End Function

    <DllImport("WSQ_libraryCE.dll", EntryPoint:="RegisterWSQ", CharSet:=CharSet.Unicode)> _
    Public Shared Sub RegisterWSQ()
    End Sub

    <DllImport("WSQ_libraryCE.dll", EntryPoint:="SetShowFilePropertiesDialog", CharSet:=CharSet.Unicode)> _
    Public Shared Sub SetShowFilePropertiesDialog(ByVal file_properties_dialog As Integer)
    End Sub

    <DllImport("WSQ_libraryCE.dll", EntryPoint:="ShowFileConverter", CharSet:=CharSet.Unicode)> _
    Public Shared Sub ShowFileConverter()
    End Sub

    <DllImport("WSQ_libraryCE.dll", EntryPoint:="ConvertHBITMAPtoGrayScale256", CharSet:=CharSet.Unicode)> _
    Public Shared Function ConvertHBITMAPtoGrayScale256(ByVal hBitmap As IntPtr) As IntPtr
    End Function

    <DllImport("WSQ_libraryCE.dll", EntryPoint:="SaveHBITMAPtoFileAsGrayScale256BMP", CharSet:=CharSet.Unicode)> _
    Public Shared Function SaveHBITMAPtoFileAsGrayScale256BMP(ByVal hBitmap As IntPtr, ByVal lpszFileName As String) As Integer
    End Function

    <DllImport("WSQ_libraryCE.dll", EntryPoint:="GenerateWSQLibrarySerialNumber", CharSet:=CharSet.Unicode)> _
    Public Shared Function GenerateWSQLibrarySerialNumber() As String
    End Function

    <DllImport("WSQ_libraryCE.dll", EntryPoint:="UnlockWSQLibrary", CharSet:=CharSet.Unicode)> _
    Public Shared Function UnlockWSQLibrary(ByVal authorizationcode As String) As Integer
    End Function

    Public Shared Sub Main()
        Application.Run(My.Forms.Form1)
    End Sub

#Region "Class Member Declarations"

    ''' <summary>
    ''' Every button handler calls through WSQ_library_native_methods, so it must be created here
    ''' before any click.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' initialization of form
        ' and setting initial values of variables

        comment_text = String.Empty

        ' instantiate WSQ libraray
        ' with native methods

        WSQ_library_native_methods = New WSQImageLibraryNativeMethods

    End Sub

    ' load an image file now
    ' no memory stream

    Private Sub buttonOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonOpen.Click

        ' set filter for file dialog
        ' to show all types of images
        ' that can be loaded into this software
        ' 
        ' this includes the WSQ, BMP, JPG, GIF
        ' formats used by this WSQ library
        OpenFileDialog1.Filter = "All images|*.wsq;*.bmp;*.jpg;*.png;*.gif;|WSQ Files (*.wsq)|*.wsq|BMP Files (*.bmp)|*.bmp|JPG Files (*.jpg)|*.jpg|PNG Files (*.png)|*.png|GIF Files (*.gif)|*.gif"
        ' Index 1 selects the combined "All images" entry.
        OpenFileDialog1.FilterIndex = 1
        ' show open file dialog
        If (OpenFileDialog1.ShowDialog() <> DialogResult.OK) Then Exit Sub


        ' this works
        hbitmap_ = WSQ_library_native_methods.pCreateBMPFromFile(OpenFileDialog1.FileName)
        OutputPicture.Image = Image.FromHbitmap(hbitmap_)

        ' buttonSave_Click builds a Bitmap from OutputPicture.Image, so saving needs an image to
        ' be shown first.
        buttonSave.Enabled = True

    End Sub

    ' save currently displayed image
    ' as file

    ' save only BMP or WSQ encoded image now
    ' no memory stream


    Private Sub buttonSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonSave.Click

        ' set filter for file dialog
        ' to show only WSQ and BMP files
        SaveFileDialog1.Filter = "WSQ Files (*.wsq)|*.wsq|BMP Files (*.bmp)|*.bmp"
        ' FilterIndex is 1-based and is passed unchanged to pSaveBMPToFile as the file type, so
        ' reordering the filter string changes the type that is saved.
        SaveFileDialog1.FilterIndex = 1
        ' Cleared so that a name from an earlier save is not offered again.
        SaveFileDialog1.FileName = ""
        ' show save file dialog
        If (SaveFileDialog1.ShowDialog() <> DialogResult.OK) Then
            Exit Sub
        End If

        ' show file properties dialog
        WSQ_library_native_methods.pSetShowFilePropertiesDialog(1)
        ' save currently displayed image with selected file name and type
        Using temp_bitmap As New Bitmap(OutputPicture.Image)
            WSQ_library_native_methods.pSaveBMPToFile(temp_bitmap.GetHbitmap(), SaveFileDialog1.FileName, SaveFileDialog1.FilterIndex)
        End Using
    End Sub

    ''' <summary>
    ''' Reads the whole WSQ file into input_data_stream and decodes it into output_data_stream. The
    ''' picture is shown from the compressed bytes, and a copy is written to a fixed path on the
    ''' storage card.
    ''' </summary>
    Private Sub buttonWSQtoStream_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonWSQtoStream.Click

        Dim WSQ_file_open As New OpenFileDialog()

        WSQ_file_open.Filter = "FBI Wavelet Scalar Quantization (*.wsq)|*.wsq"
        WSQ_file_open.FilterIndex = 1

        If (WSQ_file_open.ShowDialog() <> DialogResult.OK) Then
            Exit Sub
        End If

        ' convert WSQ image into uncompressed bitmap

        Dim fi As New System.IO.FileInfo(WSQ_file_open.FileName)

        ' retrieve file size for binary reader
        Dim file_size As Long = fi.Length

        ' open file stream for binary reader
        Dim fstream As New System.IO.FileStream(WSQ_file_open.FileName, IO.FileMode.Open, IO.FileAccess.Read)
        Dim binary_reader As New System.IO.BinaryReader(fstream)

        ' read bytes from WSQ file to byte array
        input_data_stream = binary_reader.ReadBytes(CInt(file_size))

        ' close all streams
        binary_reader.Close()
        fstream.Close()

        ' The mirror loop in buttonStreamToWSQ_Click reads output_data_stream, pwidth and pheight,
        ' so it depends on this handler having run first. CInt overflows for files larger than
        ' Integer.MaxValue bytes.
        WSQ_library_native_methods.pWSQ_decode_stream(input_data_stream, CInt(file_size), output_data_stream, pwidth, pheight, ppi, comment_text)

        'storing in a bitmap

        ' displays input_data_stream
        hbitmap_ = WSQ_library_native_methods.pCreateBMPFromWSQByteArray(input_data_stream, CInt(file_size))
        OutputPicture.Image = Image.FromHbitmap(hbitmap_)

        ' save WSQ file to disk to have a look at it
        WSQ_library_native_methods.pSaveWSQByteArrayToImageFile(input_data_stream, CInt(file_size), "\Storage Card\output.jpg", 5)

        MsgBox("WSQ file was loaded into memory stream and decompressed into another memory stream." + vbCrLf _
               + "Now please press button ""stream -> WSQ"" to compress memory stream and save it to file." + vbCrLf _
               + "WSQ compressed byte array was converted to HBITMAP for showing on screen.")

        ' Update state of form by enabling
        ' button to store current image
        ' as WSQ image
        buttonStreamToWSQ.Enabled = True
    End Sub

    ' stores WSQ byte  array in output_data_stream2
    Private Sub buttonStreamToWSQ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonStreamToWSQ.Click


        ' set filter for file save dialog
        ' to show only WSQ files

        Dim WSQ_file_save As New SaveFileDialog()

        WSQ_file_save.Filter = "WSQ Files (*.wsq)|*.wsq"
        WSQ_file_save.FilterIndex = 1
        ' show save file dialog
        If (WSQ_file_save.ShowDialog() <> DialogResult.OK) Then
            Exit Sub
        End If

        ' These overwrite the ppi and comment read back by the decode, so the written file always
        ' carries 500 ppi and this text, whatever the input file held.
        bitrate = 0.75
        ppi = 500
        comment_text = "Ixvifen"
        'encoding

        Dim output_data_size As Integer
        Dim source_row_start As Integer
        Dim target_row_start As Integer

        ' input_data_stream2 will be the input to the WSQ encoder


        input_data_stream2 = New Byte(pwidth * pheight) {}

        Dim source_index As Integer = 0

        ' Mirrors both axes, which turns the image by 180 degrees: source pixel (row, col) goes to
        ' (pheight - row - 1, pwidth - col - 1). With pwidth 4 and pheight 3, index 0 goes to 2*4
        ' + 3 = 11, and index 5 (row 1, col 1) goes to 1*4 + 2 = 6.
        For row As Integer = 0 To pheight - 1

            source_row_start = pwidth * row
            target_row_start = pwidth * (pheight - row - 1)

            For col As Integer = 0 To pwidth - 1


                source_index = source_row_start + col
                Dim target_index As Integer = target_row_start + (pwidth - col - 1)

                ' One byte per pixel is copied, so output_data_stream must hold at least pwidth *
                ' pheight bytes, or an IndexOutOfRangeException is thrown.
                input_data_stream2(target_index) = output_data_stream(source_index)
            Next

        Next


        WSQ_library_native_methods.pWSQ_encode_stream(input_data_stream2, pwidth, pheight, bitrate, ppi, comment_text, output_data_stream2, output_data_size)

        ' Open file stream
        Dim fstream As New System.IO.FileStream(WSQ_file_save.FileName, IO.FileMode.Create)
        ' Open binary writer with file stream
        Dim binary_writer As New System.IO.BinaryWriter(fstream)
        ' Write blocks of bytes aka WSQ stream to file
        binary_writer.Write(output_data_stream2)
        ' close binary writer
        binary_writer.Close()
        ' close file stream
        fstream.Close()

        MsgBox("Memory stream was compressed into another memory stream and saved to WSQ file." + vbCrLf _
               + "Now please press button ""Open"", select the saved file, open it and have a look at the" + vbCrLf _
               + "results of memory stream processing. The processed image is mirrored/flipped" + vbCrLf _
               + "(UP<->DOWN and LEFT<->RIGHT).")
    End Sub

    Private Sub buttonRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonRegister.Click

        WSQ_library_native_methods.pGenerateWSQLibrarySerialNumber()

        MsgBox("Serial number was saved to file wsq_ce_serial_number.txt.")
    End Sub

    Private Sub buttonUnlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonUnlock.Click

        Dim return_code As Integer = WSQ_library_native_methods.pUnlockWSQLibrary("")
        ' Only a return code of 1 counts as success. Every other value is reported as failure.
        If (return_code = 1) Then
            MsgBox("WSQ image library" + vbCrLf + "registration succeeded.")
        Else
            MsgBox("WSQ image library" + vbCrLf + "registration failed.")
        End If

    End Sub

#End Region

End Class
