Imports System.Reflection

' Each test drives frmImgView and modImgView as Sub Main joins them, on files that the test makes.
Public Class frmImgViewTests
    Implements IDisposable

    ''' <summary>
    ''' Every test gets its own random folder, which Dispose deletes with all its contents.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly iniPath As String = Path.ChangeExtension(GetType(modImgView).Assembly.Location, ".ini")

    ''' <summary>
    ''' The module's fields are shared by all tests, so any saved settings file and both flags are
    ''' reset before each test.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(dir)
        If File.Exists(iniPath) Then File.Delete(iniPath)
        Output_Sort_Flg = 0
        Picture_SizeMode_Flg = 0
    End Sub

    ''' <summary>
    ''' Forms that a test leaves open are closed first, so that their temporary pictures and the
    ''' folder can be removed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            f.Close()
        Next
        Directory.Delete(dir, True)
    End Sub

    Private Function Picture(name As String, width As Integer, height As Integer, color As Color) As String
        Dim filePath As String = Path.Combine(dir, name)
        Using bmp As New Bitmap(width, height), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(color)
            ' The red corner pixel lets the rotation test follow where the top-left corner ends
            ' up.
            bmp.SetPixel(0, 0, Color.Red)
            bmp.Save(filePath, If(name.EndsWith(".bmp"), Imaging.ImageFormat.Bmp, Imaging.ImageFormat.Png))
        End Using
        Return filePath
    End Function

    ' Entries are written in the given order under a folder pages/
    Private Function Zip(name As String, ParamArray files As String()) As String
        Dim zipPath As String = Path.Combine(dir, name)
        ' The entry names are written in the order of the arguments, and that order is the archive
        ' order the module reads back.
        Using archive As ZipArchive = ZipFile.Open(zipPath, ZipArchiveMode.Create)
            For Each f As String In files
                archive.CreateEntryFromFile(f, "pages/" & Path.GetFileName(f))
            Next
        End Using
        Return zipPath
    End Function

    ''' <summary>
    ''' Runs the message loop until the condition holds or ten seconds pass, then fails if it still
    ''' does not hold.
    ''' </summary>
    Private Shared Sub Pump(done As Func(Of Boolean))
        Dim deadline As Date = Now.AddSeconds(10)
        Do Until done() OrElse Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Assert.True(done(), "timed out")
    End Sub

    ''' <summary>
    ''' The form's Timer1 stopping is taken as the sign that the form has finished opening the file.
    ''' </summary>
    Private Shared Function OpenForm(file As String) As frmImgView
        Open_ImgView_and_FileName = file
        Dim form As New frmImgView
        form.Show()
        Pump(Function() Not form.Timer1.Enabled)
        Return form
    End Function

    ''' <summary>
    ''' The form's event handlers are private instance methods, so they are found and called by name
    ''' through reflection.
    ''' </summary>
    Private Shared Sub Handler(form As frmImgView, name As String, ParamArray args As Object())
        GetType(frmImgView).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, args)
    End Sub

    ' Runs the program's Sub Main on file; check sees the window once it has opened the file, then closes it.
    Private Shared Sub RunMain(file As String, check As Action(Of frmImgView))
        Dim failure As Exception = Nothing
        ' Main blocks inside Application.Run, so this timer is started first and ticks on the
        ' message loop that Main runs.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                Dim form As frmImgView = Application.OpenForms.OfType(Of frmImgView).FirstOrDefault
                ' Ticks are skipped until the form exists and its Timer1 has stopped, which means
                ' the file is open.
                If form Is Nothing OrElse form.Timer1.Enabled Then Return
                timer.Stop()
                Try
                    check(form)
                Catch ex As Exception
                    ' An exception thrown inside the tick would go to the form's message loop, so
                    ' it is kept here and rethrown after Main returns.
                    failure = ex
                End Try
                ' Closing the only form ends Application.Run, which lets Main return.
                form.Close()
            End Sub
        timer.Start()
        modImgView.Main({file})
        timer.Dispose()
        If failure IsNot Nothing Then Throw failure
    End Sub

    ' Answers OK to each message box while the returned timer runs, and notes its caption.
    Private Shared Function AnswerMessages(captions As List(Of String)) As Timer
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim box As Form = Application.OpenForms.Cast(Of Form).LastOrDefault
                ' Message boxes are recognized by the type name of the last open form; setting
                ' DialogResult closes the box as if OK were pressed.
                If box IsNot Nothing AndAlso box.GetType.Name = "MessageBoxForm" Then
                    captions.Add(box.Text)
                    box.DialogResult = DialogResult.OK
                End If
            End Sub
        timer.Start()
        Return timer
    End Function

    Private Shared Function PageNames() As String()
        ' Page names are listed in the current order of copy_fileObject.
        Return copy_fileObject.Select(Function(entry) entry.Name).ToArray
    End Function

    <Fact>
    Public Sub Start_ReadsSettingsThenOpensTheWindowWithItsIconOnTheFile()
        ' With sort flag 2, pages come in descending name order, so 2.png is shown first at 20x30;
        ' flag 1 turns on fit mode, which checks the box.
        File.WriteAllLines(iniPath, {"[Setting]", "Output_Sort_Flg=2", "Picture_SizeMode_Flg=1"})
        Dim zipPath As String = Zip("a.zip", Picture("1.png", 32, 24, Color.Blue), Picture("2.png", 20, 30, Color.Green))
        RunMain(zipPath,
            Sub(form)
                Assert.Equal("簡易画像ビューア", form.Text)
                Assert.NotNull(form.Icon)
                Assert.True(form.optOutput_Sort_Flg2.Checked)
                Assert.True(form.chkPicture_SizeMode_Flg.Checked)
                Assert.Equal({"2.png", "1.png"}, PageNames())
                Assert.Equal(New Size(20, 30), form.PictureBox1.Image.Size)
            End Sub)
    End Sub

    <Fact>
    Public Sub OpenZip_ShowsItsFirstPicture_EmptyZipLeavesTheView_NonZipFails()
        Dim text As String = Path.Combine(dir, "note.txt")
        File.WriteAllText(text, "not a picture")
        ' The text file is dropped by the extension filter, leaving three pages, and the first
        ' page in archive order is 1.png.
        Dim zipPath As String = Zip("a.zip", Picture("1.png", 32, 24, Color.Blue), Picture("2.png", 20, 30, Color.Green), Picture("3.bmp", 40, 20, Color.Yellow), text)
        Dim form As frmImgView = OpenForm(zipPath)
        Assert.Equal(3, copy_fileObject.Count)
        Assert.Equal(New Size(32, 24), form.PictureBox1.Image.Size)
        Assert.True(form.Button1.Enabled AndAlso form.Button2.Enabled)

        Dim shown As Image = form.PictureBox1.Image
        ' An archive holding only the text file opens with zero pages, and the picture already
        ' shown stays in place.
        Handler(form, "Zip_File_Open", Zip("empty.zip", text))
        Assert.Same(shown, form.PictureBox1.Image)
        Assert.Equal(0, copy_fileObject.Count)

        ' A file that is not a zip and a file that does not exist both make ExtractZip_Image
        ' return False.
        Open_ImgView_and_FileName = text
        Assert.False(ExtractZip_Image())
        Open_ImgView_and_FileName = Path.Combine(dir, "missing.zip")
        Assert.False(ExtractZip_Image())
    End Sub

    <Fact>
    Public Sub OpenPicture_ShowsItWithPagingOff()
        Dim form As frmImgView = OpenForm(Picture("1.png", 32, 24, Color.Blue))
        Assert.Equal(New Size(32, 24), form.PictureBox1.Image.Size)
        ' A single picture has no other pages, so both paging buttons are off.
        Assert.False(form.Button1.Enabled OrElse form.Button2.Enabled)

        ' A picture that cannot be read shows the error, and the window stays usable.
        Dim bad As String = Path.Combine(dir, "bad.png")
        File.WriteAllText(bad, "not a picture")
        Dim captions As New List(Of String)
        ' The error box comes up while the form is loading, so answering it has to happen inside
        ' OpenForm.
        Using AnswerMessages(captions)
            form = OpenForm(bad)
        End Using
        Assert.Equal({"Error"}, captions)
        Assert.True(form.Enabled)
    End Sub

    <Fact>
    Public Sub OpenWebp_DecodedByLibwebp_AsFileAndAsPage()
        ' The WebP sample is read from a data folder beside the test assembly; the pixel check
        ' shows it was decoded in full color.
        Dim webp As String = Path.Combine(Path.GetDirectoryName(GetType(frmImgViewTests).Assembly.Location), "data", "orange.webp")
        RunMain(webp,
            Sub(form)
                Dim bmp As Bitmap = form.PictureBox1.Image
                Assert.Equal(New Size(64, 48), bmp.Size)
                Assert.Equal(Color.FromArgb(255, 255, 128, 0), bmp.GetPixel(10, 10))
            End Sub)
        ' The same file inside a zip is decoded through the temporary file that Now_Temp_Image_Get
        ' writes.
        Dim form2 As frmImgView = OpenForm(Zip("w.zip", webp))
        Assert.Equal(New Size(64, 48), form2.PictureBox1.Image.Size)
    End Sub

    <Fact>
    Public Sub Drop_OpensAZip_IgnoresOtherFiles_RefusedWhileBusy()
        Dim form As frmImgView = OpenForm(Picture("1.png", 32, 24, Color.Blue))
        Dim zipPath As String = Zip("a.zip", Picture("2.png", 20, 30, Color.Green))
        Dim drop = Function(file As String) New DragEventArgs(New DataObject(DataFormats.FileDrop, {file}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)

        ' A dropped picture file is ignored, so the 32x24 picture stays.
        Handler(form, "frmImgView_DragDrop", form, drop(Picture("3.png", 40, 20, Color.Yellow)))
        Assert.Equal(New Size(32, 24), form.PictureBox1.Image.Size)
        Handler(form, "frmImgView_DragDrop", form, drop(zipPath))
        Assert.Equal(New Size(20, 30), form.PictureBox1.Image.Size)
        Assert.True(form.Button1.Enabled)
        Dim bad As String = Path.Combine(dir, "bad.png")
        File.WriteAllText(bad, "not a picture")
        Dim captions As New List(Of String)
        Using AnswerMessages(captions)
            ' A zip whose only page cannot be read shows an error box.
            Handler(form, "frmImgView_DragDrop", form, drop(Zip("bad.zip", bad)))
        End Using
        Assert.Equal({"Error"}, captions)

        Dim enter As DragEventArgs = drop(zipPath)
        Handler(form, "frmImgView_DragEnter", form, enter)
        Assert.Equal(DragDropEffects.Copy, enter.Effect)
        ' Once the form is disabled, a drag over it is refused.
        form.Enabled = False
        enter = drop(zipPath)
        Handler(form, "frmImgView_DragEnter", form, enter)
        Assert.Equal(DragDropEffects.None, enter.Effect)
    End Sub

    <Fact>
    Public Sub Paging_WrapsAtBothEnds_DeletesThePreviousTemporaryFile()
        Dim form As frmImgView = OpenForm(Zip("a.zip", Picture("1.png", 32, 24, Color.Blue), Picture("2.png", 20, 30, Color.Green), Picture("3.png", 40, 20, Color.Yellow)))
        Dim first As String = temp_imgfile_path
        ' Going to the next page deletes the previous temporary file and writes a new one.
        form.Button1.PerformClick()
        Assert.Equal(1, temp_imgfile_Page_No)
        Assert.False(File.Exists(first))
        Assert.True(File.Exists(temp_imgfile_path))
        ' In slider mode at 100, the picture box takes the picture's size.
        Assert.Equal(New Size(20, 30), form.PictureBox1.Size)
        ' The Right key moves from page 1 to page 2, and Button1 then wraps from the last page
        ' back to page 0.
        Handler(form, "PictureBox1_PreviewKeyDown", form.PictureBox1, New PreviewKeyDownEventArgs(Keys.Right))
        form.Button1.PerformClick()
        Assert.Equal(0, temp_imgfile_Page_No)
        ' Button2 wraps from page 0 to the last page, and the Left key then goes back to page 1,
        ' which is 2.png.
        form.Button2.PerformClick()
        Assert.Equal(2, temp_imgfile_Page_No)
        Handler(form, "PictureBox1_PreviewKeyDown", form.PictureBox1, New PreviewKeyDownEventArgs(Keys.Left))
        Assert.Equal("2.png", temp_imgFileName)

        ' The wheel pages only in fit mode.
        Dim wheelDown As New MouseEventArgs(MouseButtons.None, 0, 0, 0, -120)
        ' In slider mode the wheel does not change the page, so the page stays at 1.
        Handler(form, "PictureBox1_MouseWheel", form.PictureBox1, wheelDown)
        Assert.Equal(1, temp_imgfile_Page_No)
        form.chkPicture_SizeMode_Flg.Checked = True
        ' In fit mode, a negative delta moves to the next page and a positive one moves back.
        Handler(form, "PictureBox1_MouseWheel", form.PictureBox1, wheelDown)
        Assert.Equal(2, temp_imgfile_Page_No)
        Handler(form, "PictureBox1_MouseWheel", form.PictureBox1, New MouseEventArgs(MouseButtons.None, 0, 0, 0, 120))
        Assert.Equal(1, temp_imgfile_Page_No)
    End Sub

    <Fact>
    Public Sub Rotate_TurnsThePictureLeftOrRight()
        Dim form As frmImgView = OpenForm(Picture("1.png", 3, 2, Color.Blue))
        Dim bmp As Bitmap = form.PictureBox1.Image
        ' The shown Bitmap object itself is turned: a left turn makes 3x2 into 2x3 and moves the
        ' red corner to the bottom left.
        form.btnLeftTurn.PerformClick()
        Assert.Equal(New Size(2, 3), bmp.Size)
        Assert.Equal(Color.Red.ToArgb, bmp.GetPixel(0, 2).ToArgb)
        ' Two right turns after one left turn equal one right turn from the start, which puts the
        ' red corner at the top right.
        form.Button3.PerformClick()
        form.Button3.PerformClick()
        Assert.Equal(Color.Red.ToArgb, bmp.GetPixel(1, 0).ToArgb)
    End Sub

    <Fact>
    Public Sub Size_ZoomsBySliderOrFitsTheWindow_AndFollowsAResize()
        Dim form As frmImgView = OpenForm(Picture("1.png", 80, 60, Color.Blue))
        ' The slider value is a percentage of the picture's size: 80x60 at 150 gives 120x90, and
        ' at 25 gives 20x15.
        form.TrackBar1.Value = 150
        Assert.Equal(New Size(120, 90), form.PictureBox1.Size)
        form.TrackBar1.Value = 25
        Assert.Equal(New Size(20, 15), form.PictureBox1.Size)

        ' Fit mode docks the picture box, turns the slider off and resets it to 100.
        form.chkPicture_SizeMode_Flg.Checked = True
        Assert.Equal(1, Picture_SizeMode_Flg)
        Assert.Equal(DockStyle.Fill, form.PictureBox1.Dock)
        Assert.False(form.TrackBar1.Enabled)
        Assert.Equal(100, form.TrackBar1.Value)

        form.ClientSize = New Size(700, 500)
        ' The panel's new width only appears after the message loop has run.
        Pump(Function() form.Panel1.Width = 700)
    End Sub

    <Fact>
    Public Sub Order_ByNameUpAndDown_ByTime_AndBackToTheArchiveOrder()
        Dim zipPath As String = Zip("a.zip", Picture("c.png", 4, 4, Color.Blue), Picture("a.png", 4, 4, Color.Blue), Picture("b.png", 4, 4, Color.Blue))
        ' Archive order is c, a, b, while by time a is newest, b oldest and c in between, so every
        ' ordering gives a different result.
        Using archive As ZipArchive = ZipFile.Open(zipPath, ZipArchiveMode.Update)
            archive.GetEntry("pages/a.png").LastWriteTime = New Date(2020, 1, 3)
            archive.GetEntry("pages/b.png").LastWriteTime = New Date(2020, 1, 1)
            archive.GetEntry("pages/c.png").LastWriteTime = New Date(2020, 1, 2)
        End Using
        Dim form As frmImgView = OpenForm(zipPath)
        form.optOutput_Sort_Flg1.PerformClick()
        Assert.Equal({"a.png", "b.png", "c.png"}, PageNames())
        form.optOutput_Sort_Flg2.PerformClick()
        Assert.Equal({"c.png", "b.png", "a.png"}, PageNames())
        ' The third option maps to flag 5, and selecting it clears the other options.
        form.optOutput_Sort_Flg3.PerformClick()
        Assert.Equal(5, Output_Sort_Flg)
        Assert.Equal({"b.png", "c.png", "a.png"}, PageNames())
        Assert.False(form.optOutput_Sort_Flg2.Checked)
        ' The first option brings back the archive order.
        form.optOutput_Sort_Flg0.PerformClick()
        Assert.Equal({"c.png", "a.png", "b.png"}, PageNames())
    End Sub

    <Fact>
    Public Sub SaveAs_CopiesTheShownPageOverAnExistingFile()
        Dim page As String = Picture("2.png", 20, 30, Color.Green)
        Dim form As frmImgView = OpenForm(Zip("a.zip", Picture("1.png", 32, 24, Color.Blue), page))
        ' The second page is shown, and the target file already exists so that saving has to
        ' overwrite it.
        form.Button1.PerformClick()
        Dim target As String = Path.Combine(dir, "saved.png")
        File.WriteAllText(target, "old")

        ' Fills in the save dialog; AnswerMessages answers OK to the overwrite question and to the message.
        Dim captions As New List(Of String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim dialog As Form = Application.OpenForms.Cast(Of Form).LastOrDefault
                If dialog Is Nothing OrElse dialog Is form Then Return
                ' The save dialog is recognized by a combo box holding "2", the shown page's base
                ' name; the file name is then typed into it.
                Dim names As IEnumerable(Of Control) = Descendants(dialog).Where(Function(c) TypeOf c Is ComboBox AndAlso c.Text = "2")
                If names.Any Then
                    names.First.Text = target
                    ' Clicked after this tick returns, so that the timers tick again in the question's loop.
                    dialog.BeginInvoke(New MethodInvoker(AddressOf CType(dialog.AcceptButton, Button).PerformClick))
                End If
            End Sub
        timer.Start()
        Using AnswerMessages(captions)
            form.名前を付けて保存ToolStripMenuItem.PerformClick()
        End Using
        timer.Dispose()
        ' Equal bytes show that the saved file is a copy of the page's file, not a re-encoded
        ' picture.
        Assert.Equal(File.ReadAllBytes(page), File.ReadAllBytes(target))
        Assert.Equal("保存しました", captions.Last)
    End Sub

    Private Shared Function Descendants(parent As Control) As IEnumerable(Of Control)
        ' Walks all controls in the tree recursively, so controls nested inside panels are found
        ' too.
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    <Fact>
    Public Sub Settings_WrittenOnCloseAndReadBack()
        Dim form As frmImgView = OpenForm(Picture("1.png", 32, 24, Color.Blue))
        form.optOutput_Sort_Flg3.PerformClick()
        form.chkPicture_SizeMode_Flg.Checked = True
        ' Closing the form writes the settings file; the flags are then cleared so that reading
        ' the file back has to restore them.
        form.Close()
        Output_Sort_Flg = 0
        Picture_SizeMode_Flg = 0
        INI_Save_Load(False)
        Assert.Equal(5, Output_Sort_Flg)
        Assert.Equal(1, Picture_SizeMode_Flg)
    End Sub

    <Fact>
    Public Sub Close_ByEscOrMenu_DeletesTheTemporaryPicture()
        Dim zipPath As String = Zip("a.zip", Picture("1.png", 32, 24, Color.Blue))
        Dim form As frmImgView = OpenForm(zipPath)
        Dim temp As String = temp_imgfile_path
        Assert.True(File.Exists(temp))
        ' Esc closes the form and deletes the temporary picture of the shown page.
        Handler(form, "frmImgView_KeyDown", form, New KeyEventArgs(Keys.Escape))
        Assert.True(form.IsDisposed)
        Assert.False(File.Exists(temp))

        form = OpenForm(zipPath)
        temp = temp_imgfile_path
        ' The exit menu item does the same on a form opened again.
        form.終了ToolStripMenuItem.PerformClick()
        Assert.True(form.IsDisposed)
        Assert.False(File.Exists(temp))
    End Sub
End Class
