Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.InteropServices

Public Module modImgView
    '   表示するファイル(起動時のコマンドライン引数、またはドロップされた zip)
    Public Open_ImgView_and_FileName As String = ""
    '   書庫内の画像。1 項目が 1 ページで、Output_Sort_Flg の順に並ぶ。
    Public copy_fileObject As New List(Of ZipArchiveEntry)
    ''' <summary>
    ''' Zero-based index into copy_fileObject; Now_Temp_Image_Get reads it directly, so it must
    ''' already be a valid index when that function is called.
    ''' </summary>
    Public temp_imgfile_Page_No As Integer
    '   表示中のページの書庫内のファイル名と、その解凍先の一時ファイル
    Public temp_imgFileName As String = ""
    Public temp_imgfile_path As String = ""
    '   0:書庫の順 1:名前の昇順 2:名前の降順 5:更新日時順
    Public Output_Sort_Flg As Integer
    '   1:ウィンドウに合わせる 0:スライダーで拡大縮小
    Public Picture_SizeMode_Flg As Integer
    Public Webp_dll_x64_flg As Boolean

    '   書庫の元の順(並べ替え「なし」で戻す)
    Private zip_Entries As New List(Of ZipArchiveEntry)
    ''' <summary>
    ''' Kept open while its pages are in use, because ZipArchiveEntry extracts from its archive;
    ''' ExtractZip_Image disposes it only when a new archive has opened.
    ''' </summary>
    Private zip_Archive As ZipArchive

    <STAThread>
    Public Sub Main(args As String())
        ' Settings are read before the form is created, so the form starts with the saved sort
        ' order and size mode.
        INI_Save_Load(False)
        Try
            ' Any exception from this first call, such as the library failing to load, leaves WebP
            ' decoding off instead of ending the program.
            Webp_dll_x64_flg = WebPGetDecoderVersion() > 0
        Catch ex As Exception
            Webp_dll_x64_flg = False
        End Try
        ' Only the first argument is used.
        If args.Length > 0 Then
            Open_ImgView_and_FileName = args(0)
        End If
        Application.Run(New frmImgView)
    End Sub

    Public Function ExtractZip_Image() As Boolean
        Dim archive As ZipArchive
        Try
            ' The new archive opens before the old one is touched, so a missing or non-zip file
            ' returns False and the previous pages stay usable.
            archive = ZipFile.OpenRead(Open_ImgView_and_FileName)
        Catch ex As Exception
            Return False
        End Try
        If zip_Archive IsNot Nothing Then
            zip_Archive.Dispose()
        End If
        zip_Archive = archive
        ' The extension check is lower-cased, so ".PNG" matches too; folder entries have an empty
        ' Name and drop out; an archive with no images still returns True, with zero pages.
        zip_Entries = archive.Entries.Where(Function(entry) {".jpg", ".jpeg", ".png", ".bmp", ".gif", ".webp"}.Contains(Path.GetExtension(entry.Name).ToLower)).ToList
        copy_fileObject_Sort_Sub()
        Return True
    End Function

    Public Sub copy_fileObject_Sort_Sub()
        ' Each case builds a new list, so zip_Entries keeps the archive order for Case Else (0 or
        ' any unknown value); with case 5, entries b oldest, c, a newest come out b, c, a.
        Select Case Output_Sort_Flg
            Case 1
                copy_fileObject = zip_Entries.OrderBy(Function(entry) entry.FullName).ToList
            Case 2
                copy_fileObject = zip_Entries.OrderByDescending(Function(entry) entry.FullName).ToList
            Case 5
                copy_fileObject = zip_Entries.OrderBy(Function(entry) entry.LastWriteTime).ToList
            Case Else
                copy_fileObject = zip_Entries.ToList
        End Select
    End Sub

    Public Function Now_Temp_Image_Get() As Image
        Dim entry As ZipArchiveEntry = copy_fileObject(temp_imgfile_Page_No)
        temp_imgFileName = entry.Name
        ' A random name avoids clashes between pages, and keeping the entry's extension lets the
        ' .webp check below work on the temporary path.
        temp_imgfile_path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & Path.GetExtension(entry.Name))
        entry.ExtractToFile(temp_imgfile_path, True)
        If Webp_dll_x64_flg AndAlso temp_imgfile_path.ToLower.EndsWith(".webp") Then
            Return Webp_Convert_Decode(temp_imgfile_path, Nothing)
        End If
        '   画像がファイルを開いたままにしないよう、メモリに読み込んでから作る。
        Return Image.FromStream(New MemoryStream(File.ReadAllBytes(temp_imgfile_path)))
    End Function

    ''' <summary>
    ''' Only the file named in temp_imgfile_path is deleted, so this must run before
    ''' Now_Temp_Image_Get replaces that path.
    ''' </summary>
    Public Sub Now_Temp_Image_Delete()
        If File.Exists(temp_imgfile_path) Then
            File.Delete(temp_imgfile_path)
        End If
    End Sub

    Public Sub INI_Save_Load(save As Boolean)
        ' The settings file sits beside the assembly, with the assembly's file name and an .ini
        ' extension.
        Dim iniPath As String = Path.ChangeExtension(GetType(modImgView).Assembly.Location, ".ini")
        If save Then
            File.WriteAllLines(iniPath, {"[Setting]", "Output_Sort_Flg=" & Output_Sort_Flg, "Picture_SizeMode_Flg=" & Picture_SizeMode_Flg})
        ElseIf File.Exists(iniPath) Then
            For Each line As String In File.ReadAllLines(iniPath)
                ' "[Setting]" splits into one element that matches no case, so pair(1) is never
                ' read for it; unknown keys are skipped, and Val turns unreadable text into 0.
                Dim pair As String() = line.Split("="c)
                Select Case pair(0).Trim
                    Case "Output_Sort_Flg"
                        Output_Sort_Flg = Val(pair(1))
                    Case "Picture_SizeMode_Flg"
                        Picture_SizeMode_Flg = Val(pair(1))
                End Select
            Next
        End If
    End Sub

    <DllImport("libwebp")>
    Private Function WebPGetDecoderVersion() As Integer
    End Function

    <DllImport("libwebp")>
    Private Function WebPGetInfo(data As Byte(), dataSize As UIntPtr, ByRef width As Integer, ByRef height As Integer) As Integer
    End Function

    <DllImport("libwebp")>
    Private Function WebPDecodeBGRAInto(data As Byte(), dataSize As UIntPtr, output As IntPtr, outputSize As UIntPtr, outputStride As Integer) As IntPtr
    End Function

    Public Function Webp_Convert_Decode(filePath As String, data As Byte()) As Bitmap
        If data Is Nothing Then
            data = File.ReadAllBytes(filePath)
        End If
        Dim width, height As Integer
        ' A zero result means the data is not WebP; otherwise width and height hold the picture's
        ' size.
        If WebPGetInfo(data, New UIntPtr(CUInt(data.Length)), width, height) = 0 Then
            Throw New InvalidDataException("WebP ではありません。")
        End If
        '   Format32bppArgb の画素はメモリ上で B,G,R,A の順に並ぶ。
        Dim bmp As New Bitmap(width, height, Imaging.PixelFormat.Format32bppArgb)
        Dim bmpData As Imaging.BitmapData = bmp.LockBits(New Rectangle(0, 0, width, height), Imaging.ImageLockMode.WriteOnly, bmp.PixelFormat)
        Try
            ' The output buffer is Stride times height, e.g. 64x48 gives a stride of 256 and 12288
            ' bytes; a zero pointer means decoding failed.
            If WebPDecodeBGRAInto(data, New UIntPtr(CUInt(data.Length)), bmpData.Scan0, New UIntPtr(CUInt(bmpData.Stride * height)), bmpData.Stride) = IntPtr.Zero Then
                Throw New InvalidDataException("WebP の解凍に失敗しました。")
            End If
        Finally
            ' Unlocking in Finally keeps the bitmap from being left locked when decoding throws.
            bmp.UnlockBits(bmpData)
        End Try
        Return bmp
    End Function
End Module
