' Shows one picture at a time, either a single image file or the images pulled out of an archive,
' which can be paged with buttons, arrow keys or the mouse wheel. A one-shot timer opens the path
' in Open_ImgView_and_FileName after load, and dropping a .zip does the same through
' Zip_File_Open. Paging shares copy_fileObject and temp_imgfile_Page_No with Now_Temp_Image_Get
' and Now_Temp_Image_Delete. Every layout change goes through Control_Visible_Set, which records
' the client size so a second timer can detect resizes.
Imports System.IO

Public Class frmImgView
    ''' <summary>
    ''' True only while Load restores saved settings, so the option and checkbox handlers ignore the
    ''' changes Load makes to those controls.
    ''' </summary>
    Private form_Open_Flg As Boolean = False

    Private Sub frmImgView_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Keeps focus on the picture so arrow keys reach its PreviewKeyDown handler.
        PictureBox1.Select()
    End Sub
    Private Sub frmImgView_DragDrop(sender As Object, e As DragEventArgs) Handles Me.DragDrop
        ' Only the first dropped path is used; any others are ignored.
        Dim zipFilePath As String = e.Data.GetData(DataFormats.FileDrop)(0)
        ' Drops of plain image files are ignored here, though Zip_File_Open could show them.
        If Path.GetExtension(zipFilePath).ToLower = ".zip" Then
            Try
                Zip_File_Open(zipFilePath)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub frmImgView_DragEnter(sender As Object, e As DragEventArgs) Handles Me.DragEnter
        ' Any error while inspecting the drag data falls through to refusing the drop.
        On Error GoTo Refuse_Drop

        ' While the form is disabled, during an open or a page turn, drops are refused.
        If (e.Data.GetDataPresent(DataFormats.FileDrop) AndAlso Me.Enabled = True) Then
            e.Effect = DragDropEffects.Copy
            Return
        End If
Refuse_Drop:
        e.Effect = DragDropEffects.None
    End Sub

    Private Sub frmImgView_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        INI_Save_Load(True)

        If copy_fileObject IsNot Nothing Then
            copy_fileObject.Clear()
        End If
        copy_fileObject = Nothing
        ' Lets pending messages run before the current page's temporary image is deleted.
        Application.DoEvents()
        Now_Temp_Image_Delete()
        PictureBox1.Dispose()
        Timer1.Dispose()
        MenuStrip1.Dispose()
    End Sub
    Private Sub frmImgView_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub frmImgView_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Icon = My.Resources._2016_10_08_09_高岡02_119_convert

        Me.Text = "簡易画像ビューア"

        form_Open_Flg = True
        ' The fourth option stores 5, not 3; the click handler uses the same mapping.
        optOutput_Sort_Flg0.Checked = (Output_Sort_Flg = 0)
        optOutput_Sort_Flg1.Checked = (Output_Sort_Flg = 1)
        optOutput_Sort_Flg2.Checked = (Output_Sort_Flg = 2)
        optOutput_Sort_Flg3.Checked = (Output_Sort_Flg = 5)

        Panel1.Dock = DockStyle.None
        chkPicture_SizeMode_Flg.Checked = (Picture_SizeMode_Flg = 1)

        Panel2.Left = 0
        Panel2.Top = 0

        Panel1.Left = 0
        Panel1.Top = Panel2.Height

        Control_Visible_Set()
        form_Open_Flg = False
        ' Timer1 opens the file once the form is up, and Timer2 polls for size changes.
        Timer1.Enabled = True
        Timer2.Enabled = True
    End Sub
    ''' <summary>
    ''' Mode 0 shows the image at TrackBar1's percentage, centred, while any other mode stretches it
    ''' to fill with zoom. Setting TrackBar1.Value to 100 raises ValueChanged and re-enters this
    ''' method once; the value is already 100 on that pass.
    ''' </summary>
    Private Sub Control_Visible_Set()
        Me.SuspendLayout()

        Select Case Picture_SizeMode_Flg
            Case 0
                PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
                PictureBox1.Dock = DockStyle.None

                If PictureBox1.Image IsNot Nothing Then
                    ' Integer division: a 1600x1200 image at 50 becomes 800x600.
                    PictureBox1.Width = (PictureBox1.Image.Width * TrackBar1.Value) \ 100
                    PictureBox1.Height = (PictureBox1.Image.Height * TrackBar1.Value) \ 100

                    Panel1.Width = ToolStripContainer1.ContentPanel.ClientRectangle.Width
                    Panel1.Height = ToolStripContainer1.ContentPanel.ClientRectangle.Height - Panel1.Top
                    Panel2.Width = Panel1.Width

                    ' With a content width of 1000 and a picture width of 800, Left is
                    ' (1000-800)\2 = 100. A wider picture goes negative and is clamped to 0, so it
                    ' starts at the left edge.
                    PictureBox1.Left = (ToolStripContainer1.ContentPanel.ClientRectangle.Width - PictureBox1.Width) \ 2
                    If PictureBox1.Left < 0 Then
                        PictureBox1.Left = 0
                    End If

                    PictureBox1.Top = (ToolStripContainer1.ContentPanel.ClientRectangle.Height - PictureBox1.Height) \ 2
                    If PictureBox1.Top < 0 Then
                        PictureBox1.Top = 0
                    End If
                End If
                TrackBar1.Enabled = True
            Case Else
                PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
                PictureBox1.Dock = DockStyle.Fill

                Panel1.Width = ToolStripContainer1.ContentPanel.ClientRectangle.Width
                Panel1.Height = ToolStripContainer1.ContentPanel.ClientRectangle.Height - Panel1.Top
                Panel2.Width = Panel1.Width

                TrackBar1.Enabled = False
                TrackBar1.Value = 100
        End Select
        ' These values are compared by Timer2_Tick to spot a resize.
        bf_Width = Me.ClientRectangle.Width
        bf_Height = Me.ClientRectangle.Height
        Me.ResumeLayout()
        PictureBox1.Refresh()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click, Button2.Click
        ' Skips the call while busy, because key and wheel handlers call this directly. It also
        ' skips it when paging is off for a single image (Button1 disabled).
        If Me.Enabled = True Then
            If Button1.Enabled = True Then
                Try
                    '   操作を禁止する。
                    Me.Enabled = False
                    If sender.Equals(Button1) Then
                        '   綴られた画像の次へ
                        temp_imgfile_Page_No += 1
                    Else
                        '   綴られた画像の前へ
                        temp_imgfile_Page_No -= 1
                        If temp_imgfile_Page_No < 0 Then
                            ' Stepping back from page 0 wraps to the last entry.
                            temp_imgfile_Page_No = copy_fileObject.Count - 1
                        End If
                    End If

                    ' Wraps forward: with 5 entries, page 4 plus 1 gives 5 Mod 5 = 0.
                    temp_imgfile_Page_No = temp_imgfile_Page_No Mod copy_fileObject.Count
                    ' The old temp file is removed before the new page is fetched. The old image
                    ' is disposed only after the box holds its replacement, so the box never shows
                    ' a disposed image.
                    Now_Temp_Image_Delete()
                    Application.DoEvents()
                    Dim bf_Image As Image = PictureBox1.Image
                    PictureBox1.Image = Now_Temp_Image_Get()
                    If bf_Image IsNot Nothing Then bf_Image.Dispose()
                    Control_Visible_Set()
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
                Me.Enabled = True
            End If
        End If
    End Sub

    Private Sub PictureBox1_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles PictureBox1.PreviewKeyDown, Button1.PreviewKeyDown, Button2.PreviewKeyDown, Button3.PreviewKeyDown, btnLeftTurn.PreviewKeyDown
        ' Left goes to the previous page (Button2 as sender), Right to the next.
        If e.KeyCode = Keys.Left Then
            Button1_Click(Button2, Nothing)
            Exit Sub
        End If

        If e.KeyCode = Keys.Right Then
            Button1_Click(Button1, Nothing)
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Image extensions are loaded directly and disable paging. Any other extension is handed to
    ''' ExtractZip_Image, which fills copy_fileObject, and the first entry is shown. WebP is decoded
    ''' only when Webp_dll_x64_flg is set; otherwise the previous picture stays and only the layout
    ''' is refreshed.
    ''' </summary>
    Private Sub Zip_File_Open(zipFilePath As String)
        Open_ImgView_and_FileName = zipFilePath
        Dim bf_Image As Image = PictureBox1.Image
        Select Case Path.GetExtension(Open_ImgView_and_FileName).ToLower
            Case ".jpg", ".jpeg", ".png", ".bmp", ".gif", ".webp"
                '対象として扱っていい。
                If Open_ImgView_and_FileName.ToLower.EndsWith(".webp") Then
                    If Webp_dll_x64_flg Then
                        PictureBox1.Image = Webp_Convert_Decode(Open_ImgView_and_FileName, Nothing)
                    End If
                Else
                    ' Bitmap.FromFile keeps the file locked until the image is disposed.
                    PictureBox1.Image = Bitmap.FromFile(Open_ImgView_and_FileName)
                End If
                Control_Visible_Set()
                Button1.Enabled = False
                Button2.Enabled = False
            Case Else
                If ExtractZip_Image() Then
                    ' An archive with no entries shows nothing and gives no message.
                    If copy_fileObject.Count > 0 Then
                        temp_imgfile_Page_No = 0
                        PictureBox1.Image = Now_Temp_Image_Get()
                        Control_Visible_Set()
                        Button1.Enabled = True
                        Button2.Enabled = True
                    End If
                Else
                    MessageBox.Show("解凍・失敗", "zip取得失敗", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
        End Select
        ' The image that was shown is released once another has taken its place.
        If bf_Image IsNot Nothing AndAlso bf_Image IsNot PictureBox1.Image Then bf_Image.Dispose()
    End Sub

    Private Sub bf_ZipFile_Open()
        ' Disables the form for the whole open; the Catch keeps it from staying disabled after an
        ' error.
        Me.Enabled = False
        Try
            Zip_File_Open(Open_ImgView_and_FileName)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Me.Enabled = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabled first so the open runs only once.
        Timer1.Enabled = False
        bf_ZipFile_Open()
    End Sub

    Private Sub 終了ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 終了ToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub 開くToolStripMenuItem_Click(sender As Object, e As EventArgs)
        bf_ZipFile_Open()
    End Sub

    Private Sub PictureBox1_MouseWheel(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseWheel, Button2.MouseWheel, Button1.MouseWheel, btnLeftTurn.MouseWheel, Button3.MouseWheel
        ' Treated as a Boolean, so the wheel pages only in fill mode. Wheel up goes back and wheel
        ' down goes forward.
        If Picture_SizeMode_Flg Then
            If e.Delta > 0 Then
                Button1_Click(Button2, Nothing)
            Else
                Button1_Click(Button1, Nothing)
            End If
        End If
    End Sub

    Private Sub frmImgView_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
        Me.DestroyHandle()
    End Sub

    Private Sub chkPicture_SizeMode_Flg_CheckedChanged(sender As Object, e As EventArgs) Handles chkPicture_SizeMode_Flg.CheckedChanged
        ' Ignores the programmatic change made in Load and any change before the window handle
        ' exists.
        If form_Open_Flg = False Then
            If Me.IsHandleCreated Then
                Picture_SizeMode_Flg = If(chkPicture_SizeMode_Flg.Checked, 1, 0)
                Control_Visible_Set()
            End If
        End If
    End Sub

    Private Sub btnLeftTurn_Click(sender As Object, e As EventArgs) Handles btnLeftTurn.Click, Button3.Click
        ' RotateFlip turns the bitmap in place, with 270 meaning a quarter turn counter-clockwise.
        ' The layout is then recomputed because width and height swap.
        If PictureBox1.Image IsNot Nothing Then
            If sender.Equals(btnLeftTurn) Then
                PictureBox1.Image.RotateFlip(RotateFlipType.Rotate270FlipNone)
            Else
                PictureBox1.Image.RotateFlip(RotateFlipType.Rotate90FlipNone)
            End If
            Control_Visible_Set()
        End If
    End Sub

    Private Sub optOutput_Sort_Flg0_Click(sender As Object, e As EventArgs) Handles optOutput_Sort_Flg3.Click, optOutput_Sort_Flg2.Click, optOutput_Sort_Flg1.Click, optOutput_Sort_Flg0.Click
        ' The four options are made exclusive by hand; sender is late-bound, so its Checked is set
        ' through reflection.
        If form_Open_Flg = False Then
            optOutput_Sort_Flg0.Checked = False
            optOutput_Sort_Flg1.Checked = False
            optOutput_Sort_Flg2.Checked = False
            optOutput_Sort_Flg3.Checked = False
            sender.Checked = True
            Select Case True
                Case sender.Equals(optOutput_Sort_Flg0)
                    Output_Sort_Flg = 0
                Case sender.Equals(optOutput_Sort_Flg1)
                    Output_Sort_Flg = 1
                Case sender.Equals(optOutput_Sort_Flg2)
                    Output_Sort_Flg = 2
                Case sender.Equals(optOutput_Sort_Flg3)
                    Output_Sort_Flg = 5
            End Select
            ' The list is re-sorted but the shown picture is not reloaded. temp_imgfile_Page_No is
            ' kept, so the next page turn moves within the new order.
            copy_fileObject_Sort_Sub()
            Control_Visible_Set()
        End If
    End Sub

    Private Sub 名前を付けて保存ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 名前を付けて保存ToolStripMenuItem.Click
        'ダイアログを表示する
        Using datDialog As New SaveFileDialog()
            With datDialog
                '[ファイルの種類]に表示される選択肢を指定する
                Dim ext As String = Path.GetExtension(temp_imgFileName)
                .Filter = "埋め込んだ画像ファイル(*" & ext & ")|*" & ext
                .FilterIndex = 1
                '[ファイル名]に表示される初期値を指定する
                .FileName = Path.GetFileNameWithoutExtension(temp_imgFileName)
                '以前のディレクトリを復元するかどうか
                .RestoreDirectory = True
                'OKボタンがクリックされたとき、選択されたファイル名で保存する
                If .ShowDialog() = DialogResult.OK Then
                    Try
                        ' An existing target is deleted first because File.Copy without overwrite
                        ' throws when the target exists.
                        If System.IO.File.Exists(.FileName) = True Then
                            System.IO.File.Delete(.FileName)
                        End If
                        ' Copies the temporary file of the current page rather than saving the
                        ' possibly rotated bitmap.
                        System.IO.File.Copy(temp_imgfile_path, .FileName)
                        MessageBox.Show("画像を保存しました。", "保存しました", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
            End With
        End Using
    End Sub
    ''' <summary>
    ''' Prevents a tick from starting a relayout while another is still running.
    ''' </summary>
    Dim Resizing_Flg As Boolean
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        If Resizing_Flg = False Then
            ' A 800x600 client area recorded earlier that is now 900x600 triggers a relayout.
            If bf_Width <> Me.ClientRectangle.Width OrElse bf_Height <> Me.ClientRectangle.Height Then
                Resizing_Flg = True
                Control_Visible_Set()
                Resizing_Flg = False
            End If
        End If
    End Sub
    Dim bf_Width As Integer
    Dim bf_Height As Integer

    ''' <summary>
    ''' The slider is a percentage of the image size and only has an effect in mode 0.
    ''' </summary>
    Private Sub TrackBar1_ValueChanged(sender As Object, e As EventArgs) Handles TrackBar1.ValueChanged
        Control_Visible_Set()
    End Sub
End Class
