Imports System.Drawing.Imaging

''' <summary>
''' One test a job of the demo window, each on a new Form1 shown as Main shows it, its buttons
''' pressed as a user does. The input is a 5 x 3 picture whose pixels all have other gray levels.
''' </summary>
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' Five by three gives 15 pixels whose levels run from 7 to 16 * 14 + 7 = 231 in steps of 16,
    ''' all distinct and within a byte, so a mirrored or turned picture never matches the input by
    ''' chance.
    ''' </summary>
    Private Const Width As Integer = 5
    Private Const Height As Integer = 3
    ''' <summary>
    ''' A fresh random folder per test instance; Dispose removes it with everything the test saved
    ''' there.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly input As String = Path.Combine(folder, "input.png")
    ''' <summary>
    ''' Created with the test object; New saves the input picture before showing it.
    ''' </summary>
    Private ReadOnly window As New Form1()

    Public Sub New()
        Directory.CreateDirectory(folder)
        Dim picture As New Bitmap(Width, Height)
        For y As Integer = 0 To Height - 1
            For x As Integer = 0 To Width - 1
                ' Red, green and blue are equal, so the pixel is gray and the tests read back only
                ' the red channel.
                picture.SetPixel(x, y, Color.FromArgb(Level(x, y), Level(x, y), Level(x, y)))
            Next
        Next
        ' PNG is lossless, so the levels read back after opening are exactly those from Level.
        picture.Save(input, ImageFormat.Png)
        window.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        window.Dispose()
        Directory.Delete(folder, True)
    End Sub

    Private Shared Function Level(ByVal x As Integer, ByVal y As Integer) As Integer
        ' Row-major index times 16 plus 7; for x = 2, y = 1 this is 16 * (5 + 2) + 7 = 119.
        Return 16 * (Width * y + x) + 7
    End Function

    Private Shared Function Shown(ByVal in_window As Form) As Image
        ' Nothing until a picture has been opened, which the cancelled-dialog test relies on.
        Return CType(in_window.Controls("OutputPicture"), PictureBox).Image
    End Function

    ' The gray levels of the picture shown, row by row from the top.
    Private Shared Function ShownLevels(ByVal in_window As Form) As Integer()
        ' Copying into a Bitmap allows GetPixel on any Image; a wrong size fails the test before
        ' the levels are read.
        Dim picture As New Bitmap(Shown(in_window))
        Assert.Equal(New Size(Width, Height), picture.Size)
        ' Index i maps to x = i Mod 5 and y = i \ 5, so i = 7 reads pixel (2, 1), the same order
        ' InputLevels uses.
        Return Enumerable.Range(0, Width * Height).Select(Function(i) CInt(picture.GetPixel(i Mod Width, i \ Width).R)).ToArray()
    End Function

    Private Shared Function InputLevels() As Integer()
        Return Enumerable.Range(0, Width * Height).Select(Function(i) Level(i Mod Width, i \ Width)).ToArray()
    End Function

    ' Opens the file in a new window and returns the gray levels shown. Form1's Open dialog, shown
    ' again, would start in the folder of the picture opened before, where Mono's thumbnail thread
    ' can deadlock with the dialog's closing.
    Private Shared Function ReopenedLevels(ByVal file As String) As Integer()
        Using reopened As New Form1()
            reopened.Show()
            ' A window created here never opened a picture before, so its Open dialog does not
            ' start in that picture's folder.
            Press(reopened, "buttonOpen", file)
            Return ShownLevels(reopened)
        End Using
    End Function

    ' Opens the input and saves it as WSQ.
    Private Function SavedInput() As String
        Press(window, "buttonOpen", input)
        ' Ui picks the Save dialog's type-list entry that fits the .wsq extension, so the file is
        ' written as WSQ.
        Press(window, "buttonSave", Path.Combine(folder, "input.wsq"))
        Return Path.Combine(folder, "input.wsq")
    End Function

    <Fact>
    Public Sub Start_shows_six_buttons_and_greys_out_those_without_input()
        Assert.Equal("WSQ library demo", window.Text)
        Dim names As String() = {"buttonOpen", "buttonSave", "buttonWSQtoStream", "buttonStreamToWSQ", "buttonRegister", "buttonUnlock"}
        Assert.Equal({"Open", "Save", "WSQ -> Stream", "Stream -> WSQ", "Generate Serial", "Unlock DLL"}, names.Select(Function(n) window.Controls(n).Text))
        Assert.Equal({True, False, True, False, True, True}, names.Select(Function(n) window.Controls(n).Enabled))
        ' The empty list shows that no dialog or message box opened, because a disabled button
        ' does not react to PerformClick.
        Assert.Empty(Press(window, "buttonSave", Path.Combine(folder, "early.wsq")))
        Assert.Empty(Press(window, "buttonStreamToWSQ", Path.Combine(folder, "early.wsq")))
    End Sub

    <Fact>
    Public Sub Open_shows_the_picture_and_enables_save()
        Press(window, "buttonOpen", input)
        Assert.Equal(InputLevels(), ShownLevels(window))
        Assert.True(window.Controls("buttonSave").Enabled)
    End Sub

    <Fact>
    Public Sub Save_writes_the_type_picked_in_the_dialog_with_the_same_gray_levels()
        Press(window, "buttonOpen", input)
        ' WSQ files start with FF A0 and BMP files with "BM"; reopening each file then checks that
        ' the gray levels survive the round trip.
        For Each type In {New With {.Name = "saved.wsq", .Start = New Byte() {&HFF, &HA0}}, New With {.Name = "saved.bmp", .Start = New Byte() {AscW("B"c), AscW("M"c)}}}
            Dim saved As String = Path.Combine(folder, type.Name)
            Press(window, "buttonSave", saved)
            Assert.Equal(type.Start, File.ReadAllBytes(saved).Take(2))
            Assert.Equal(InputLevels(), ReopenedLevels(saved))
        Next
    End Sub

    <Fact>
    Public Sub WSQ_to_stream_shows_the_file_writes_a_jpg_copy_and_enables_stream_to_WSQ()
        Dim wsq As String = SavedInput()
        Dim copy As String = "/Storage Card/output.jpg"
        ' Deleted first, so the file read below can only come from this press.
        File.Delete(copy)
        Dim opened As Image = Shown(window)
        ' The message box text comes after the Open dialog's title in what Press met, hence Last.
        Assert.StartsWith("WSQ file was loaded into memory stream", Press(window, "buttonWSQtoStream", wsq).Last())
        ' A new image replaced the one shown after opening.
        Assert.NotSame(opened, Shown(window))
        Assert.Equal(InputLevels(), ShownLevels(window))
        Using jpg As Image = Image.FromStream(New MemoryStream(File.ReadAllBytes(copy)))
            Assert.Equal(ImageFormat.Jpeg, jpg.RawFormat)
            Assert.Equal(New Size(Width, Height), jpg.Size)
        End Using
        Assert.True(window.Controls("buttonStreamToWSQ").Enabled)
    End Sub

    <Fact>
    Public Sub Stream_to_WSQ_writes_the_decoded_picture_turned_by_180_degrees()
        ' Stream -> WSQ only works after WSQ -> Stream has filled the memory stream.
        Press(window, "buttonWSQtoStream", SavedInput())
        ' The second name is taken by an older file, which the dialog asks to replace.
        Dim replaced As String = Path.Combine(folder, "replaced.wsq")
        ' The existing file makes the Save dialog ask to replace it, and Ui answers Yes with the
        ' box's first button.
        File.WriteAllText(replaced, "older file")
        For Each turned As String In {Path.Combine(folder, "turned.wsq"), replaced}
            Assert.StartsWith("Memory stream was compressed", Press(window, "buttonStreamToWSQ", turned).Last())
            ' Reversing the row-major levels is a 180-degree turn: level 7 at (0, 0) must end up
            ' at (4, 2).
            Assert.Equal(InputLevels().Reverse(), ReopenedLevels(turned))
        Next
    End Sub

    <Fact>
    Public Sub Generate_serial_writes_the_serial_number_file()
        ' The file is relative to the working directory; deleting it first proves that this press
        ' wrote it.
        File.Delete("wsq_ce_serial_number.txt")
        Assert.Equal({"Serial number was saved to file wsq_ce_serial_number.txt."}, Press(window, "buttonRegister"))
        Assert.NotEmpty(File.ReadAllText("wsq_ce_serial_number.txt").Trim())
    End Sub

    <Fact>
    Public Sub Unlock_is_refused_and_says_that_registration_failed()
        Assert.Equal({"WSQ image library" & vbCrLf & "registration failed."}, Press(window, "buttonUnlock"))
    End Sub

    <Fact>
    Public Sub Cancelled_dialogs_leave_everything_as_it_was()
        ' Without file names Ui cancels the dialog, so only its title is met.
        Assert.Equal({"Open"}, Press(window, "buttonOpen"))
        Assert.Null(Shown(window))
        Assert.False(window.Controls("buttonSave").Enabled)
        Press(window, "buttonOpen", input)
        Dim before As Image = Shown(window)
        Assert.Equal({"Save As"}, Press(window, "buttonSave"))
        Assert.Equal({"Open"}, Press(window, "buttonWSQtoStream"))
        Assert.Same(before, Shown(window))
        Assert.False(window.Controls("buttonStreamToWSQ").Enabled)
        ' Only the input remains, so the cancelled Save wrote nothing.
        Assert.Equal({"input.png"}, Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)))
    End Sub

End Class
