' Converts a PDF into an image-only PDF: each page is rendered to a bitmap at a chosen dpi with
' PdfiumViewer, saved as a PNG in a temporary folder, and drawn full-page onto a same-sized page
' of a new PdfSharp document. The UI handlers fill two text boxes, the input file and the output
' folder, by dialog or drag and drop, and a check box can tie the output folder to the input
' file's directory. The convert click reads both boxes into the shared path fields, maps the combo
' index to a dpi and starts the BackgroundWorker. The worker reports per-page percentages and
' passes the output path to the completion handler, which offers to open the file.
Imports System.ComponentModel
Imports System.IO
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfiumViewer
Imports QRCoder

Public Class Form1
    ''' <summary>
    ''' Shared by the UI handlers and the worker; btnConvert_Click reloads both from the text boxes
    ''' right before each run, so what the boxes show is what gets used.
    ''' </summary>
    Dim inputPdfPath As String
    Dim outputFolderPath As String

    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind DoWork, ProgressChanged and
    ''' RunWorkerCompleted; the instance is created in Form1_Load.
    ''' </summary>
    Private WithEvents worker As BackgroundWorker

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        worker = New BackgroundWorker
        ' Progress reporting must be enabled or the ReportProgress call in worker_DoWork throws.
        worker.WorkerReportsProgress = True
        worker.WorkerSupportsCancellation = True
        ' The index must stay in step with the Select Case in btnConvert_Click, where index 2 maps
        ' to 150.
        cmbDpi.SelectedIndex = 2  ' 默认选中150 dpi
    End Sub

    Private Sub btnSelectPdf_Click(sender As Object, e As EventArgs) Handles btnSelectPdf.Click
        Dim openFileDialog As New OpenFileDialog()
        openFileDialog.Filter = "PDF Files (*.pdf)|*.pdf"
        If openFileDialog.ShowDialog() = DialogResult.OK Then
            TextBoxINPUTPATH.Text = openFileDialog.FileName
            inputPdfPath = TextBoxINPUTPATH.Text
            ' With the same-folder option on, the output follows the newly picked file and the box
            ' is locked against editing.
            If CheckBoxSameIni.Checked Then
                TextBoxout.Text = ""
                outputFolderPath = Path.GetDirectoryName(inputPdfPath)
                TextBoxout.Text = outputFolderPath

                TextBoxout.Enabled = False
                TextBoxout.BackColor = SystemColors.Control
            End If

        End If
    End Sub
    Private Sub TextBoxout_DragEnter(sender As Object, e As DragEventArgs) Handles TextBoxout.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' 检查拖入的是否是文件夹
            Dim folderPath As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())
            ' Only the first dropped path is checked, and the copy cursor is shown only for an
            ' existing directory, so files are refused while still dragging.
            If folderPath.Length > 0 AndAlso Directory.Exists(folderPath(0)) Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub



    ' 拖放文件或文件夹到文本框
    Private Sub TextBoxout_DragDrop(sender As Object, e As DragEventArgs) Handles TextBoxout.DragDrop
        Dim filePaths As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())
        ' Only the first dropped item is used; any others are ignored.
        If filePaths.Length > 0 Then
            Dim filePath As String = filePaths(0)
            If Directory.Exists(filePath) Then
                TextBoxout.Text = filePath
            Else
                MessageBox.Show("请选择有效的文件夹.", "操作有误", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
    End Sub

    Private Sub TextBoxINPUTPATH_DragEnter(sender As Object, e As DragEventArgs) Handles TextBoxINPUTPATH.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Any file drop is accepted here; the .pdf test happens only on drop, so a wrong file
            ' gives an error message rather than a no-drop cursor.
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    Private Sub TextBoxINPUTPATH_DragDrop(sender As Object, e As DragEventArgs) Handles TextBoxINPUTPATH.DragDrop
        Dim filePaths As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())
        If filePaths.Length > 0 Then
            Dim filePath As String = filePaths(0) ' 取第一个文件路径
            ' The test looks only at the extension, case-insensitively, so "Report.PDF" passes and
            ' the content is not inspected.
            If filePath.EndsWith(".pdf", StringComparison.OrdinalIgnoreCase) Then
                TextBoxINPUTPATH.Text = filePath
                If CheckBoxSameIni.Checked Then TextBoxout.Text = Path.GetDirectoryName(filePath)
            Else
                MessageBox.Show("确保拖入的是PDF文件路径.", "Invalid File", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
    End Sub

    Private Sub btnSelectOutputFolder_Click(sender As Object, e As EventArgs) Handles btnSelectOutputFolder.Click
        ' With the same-folder option on, the click does nothing, which keeps the output tied to
        ' the input's directory.
        If Not CheckBoxSameIni.Checked Then
            Dim folderBrowserDialog As New FolderBrowserDialog()
            If folderBrowserDialog.ShowDialog() = DialogResult.OK Then
                outputFolderPath = folderBrowserDialog.SelectedPath
                TextBoxout.Text = outputFolderPath
            End If
        End If
    End Sub

    Private Sub CheckBoxSameIni_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxSameIni.CheckedChanged
        ' Re-reads the input box so a typed or dropped path counts; if it is empty, turning the
        ' option on leaves the output box empty, which btnConvert_Click then rejects.
        inputPdfPath = TextBoxINPUTPATH.Text
        If CheckBoxSameIni.Checked Then
            TextBoxout.Text = ""
            If Not String.IsNullOrEmpty(inputPdfPath) Then
                TextBoxout.Text = Path.GetDirectoryName(inputPdfPath)
                outputFolderPath = TextBoxout.Text
            End If
            TextBoxout.Enabled = False
            TextBoxout.BackColor = SystemColors.Control

        Else
            ' 取消勾选同源文件夹，启用输出文件夹选择
            TextBoxout.Enabled = True
            TextBoxout.BackColor = SystemColors.Window
        End If
    End Sub
    Private Sub btnConvert_Click(sender As Object, e As EventArgs) Handles btnConvert.Click
        ' While a run is busy, a second click is ignored and the running paths stay.
        If worker.IsBusy Then Return
        inputPdfPath = TextBoxINPUTPATH.Text
        If String.IsNullOrEmpty(inputPdfPath) Then
            MessageBox.Show("请选择输入PDF文件。")
            Return
        End If
        ' The folder is not checked for existence here; a failure when saving into it arrives as
        ' e.Error in worker_RunWorkerCompleted.
        outputFolderPath = TextBoxout.Text
        If String.IsNullOrEmpty(outputFolderPath) Then
            MessageBox.Show("请选择输出文件夹。")
            Return
        End If
        ' Get selected DPI
        Dim dpi As Integer
        ' The case order must match the item order in cmbDpi; with nothing selected the index is
        ' -1 and falls to Case Else.
        Select Case cmbDpi.SelectedIndex
            Case 0
                dpi = 72
            Case 1
                dpi = 96
            Case 2
                dpi = 150
            Case 3
                dpi = 200
            Case 4
                dpi = 240
            Case 5
                dpi = 300
            Case 6
                dpi = 600
            Case 7
                dpi = 1200
            Case Else
                MessageBox.Show("请选择有效的DPI值。")
                Return
        End Select
        ' 重置progressbar
        ProgressBar1.Value = 0
        Labelprogress.Text = "0%"
        ' Start the background worker
        worker.RunWorkerAsync(dpi)
    End Sub

    Private Sub worker_DoWork(sender As Object, e As DoWorkEventArgs) Handles worker.DoWork
        ' Pixels per inch is the chosen dpi.
        Dim dpi As Integer = CInt(e.Argument)
        ' The run keeps the paths it started with, even if others are picked while it runs.
        Dim inputPdfPath As String = Me.inputPdfPath, outputFolderPath As String = Me.outputFolderPath
        ' A fresh random folder for this run's PNGs; the Finally block removes it whether the run
        ' finishes, is cancelled or throws.
        Dim tempImageFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

        Try
            Directory.CreateDirectory(tempImageFolder)

            ' Load the original PDF
            Using pdfiumDocument = PdfiumViewer.PdfDocument.Load(inputPdfPath)
                Dim imagePdfDocument As New PdfSharp.Pdf.PdfDocument()

                For pageIndex As Integer = 0 To pdfiumDocument.PageCount - 1
                    ' Checked before each page; after a cancel the loop exits, but the pages done
                    ' so far are still saved below, and the completion handler reports the cancel
                    ' because e.Cancelled is checked first.
                    If worker.CancellationPending Then
                        e.Cancel = True
                        Exit For
                    End If

                    Dim pageSize As SizeF = pdfiumDocument.PageSizes(pageIndex)
                    ' Page sizes are in points, 1/72 inch. An A4 width of 595 points at 150 dpi
                    ' gives 595 * 150 / 72 = 1239.6, so 1240 pixels.
                    Dim width = CInt(pageSize.Width * dpi / 72.0)
                    ' CInt rounds to the nearest integer, so an A4 height of 842 points at 150 dpi
                    ' gives 1754.17, which becomes 1754 pixels.
                    Dim height = CInt(pageSize.Height * dpi / 72.0)

                    ' Render PDF page to image
                    Using pageImage As Image = pdfiumDocument.Render(pageIndex, width, height, PdfRenderFlags.CorrectFromDpi)
                        ' A failed render skips the page, so the output has fewer pages than the
                        ' source, and Continue For also skips the progress report for that page.
                        If pageImage Is Nothing Then
                            MessageBox.Show($"第{pageIndex + 1}页渲染失败。")
                            Continue For
                        End If

                        ' Save image to temp file
                        Dim imageFilePath As String = Path.Combine(tempImageFolder, $"Page_{pageIndex + 1}.png")
                        ' The bitmap goes through a file because XImage.FromFile below loads it by
                        ' path; PNG keeps the pixels lossless.
                        pageImage.Save(imageFilePath, System.Drawing.Imaging.ImageFormat.Png)

                        ' Create a new page in the image PDF document
                        Dim newPage As PdfPage = imagePdfDocument.AddPage()
                        ' Points divided by 72 give inches, so the new page has the source page's
                        ' physical size whatever the dpi; 595 points becomes about 8.26 inches.
                        ' The dpi only sets the image's pixel count.
                        newPage.Width = XUnit.FromInch(pageSize.Width / 72.0)
                        newPage.Height = XUnit.FromInch(pageSize.Height / 72.0)

                        ' Draw the image on the PDF page
                        Using ximg As XImage = XImage.FromFile(imageFilePath)
                            Using gfx As XGraphics = XGraphics.FromPdfPage(newPage)
                                ' The image is stretched from the top-left corner to exactly fill
                                ' the page.
                                gfx.DrawImage(ximg, 0, 0, newPage.Width, newPage.Height)
                            End Using
                        End Using
                    End Using

                    ' Report progress
                    Dim percentComplete = CInt(((pageIndex + 1) / pdfiumDocument.PageCount) * 100)
                    worker.ReportProgress(percentComplete)
                Next

                ' Save the new image PDF
                Dim outputFilePath As String = Path.Combine(outputFolderPath, Path.GetFileNameWithoutExtension(inputPdfPath) + "_图片版本.pdf")
                imagePdfDocument.Save(outputFilePath)
                e.Result = outputFilePath
            End Using
        Finally
            If Directory.Exists(tempImageFolder) Then
                ' Recursive delete removes the folder together with every page PNG.
                Directory.Delete(tempImageFolder, True)
            End If
        End Try
    End Sub
    Private Sub worker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles worker.ProgressChanged
        ' 更新进度条
        ProgressBar1.Value = e.ProgressPercentage
        Labelprogress.Text = e.ProgressPercentage.ToString() & "%"
    End Sub
    Private Sub worker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles worker.RunWorkerCompleted
        ' Cancelled and Error are tested before e.Result, because reading Result after a cancel or
        ' an exception throws.
        If e.Cancelled Then
            MessageBox.Show("转换已取消。")
        ElseIf e.Error IsNot Nothing Then
            MessageBox.Show("转换过程中出现错误: " & e.Error.Message)
        Else
            Dim outputFilePath As String = e.Result
            Dim result = MessageBox.Show("转换完成! 输出路径: " & outputFilePath & vbCrLf & "您要打开文件吗？", "转换成功", MessageBoxButtons.YesNo)
            If result = DialogResult.Yes Then
                ' Passing the file path to explorer.exe opens the PDF in its associated
                ' application.
                Process.Start("explorer.exe", outputFilePath)
            End If
        End If
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Open the first link in the default web browser
        Dim url As String = "https://articles.example/s/home"
        Dim startInfo As New ProcessStartInfo()
        startInfo.FileName = url
        ' Shell execute is what lets a URL open in the default browser instead of being run as a
        ' program.
        startInfo.UseShellExecute = True
        Process.Start(startInfo)
    End Sub
    Private Sub Buttonabout_Click(sender As Object, e As EventArgs) Handles Buttonabout.Click
        ' 创建一个新的子窗体
        Dim frm As New Form()
        frm.Text = "关于软件"
        frm.Size = New Size(600, 300)
        frm.StartPosition = FormStartPosition.CenterScreen

        ' 生成二维码
        Dim qrGenerator As New QRCodeGenerator()
        Dim qrCodeData As QRCodeData = qrGenerator.CreateQrCode("wxp://PAYMENT_CODE_PLACEHOLDER", QRCodeGenerator.ECCLevel.Q)
        Dim qrCode As New QRCode(qrCodeData)
        ' GetGraphic(20) draws 20 pixels per module, and the PictureBox below scales the bitmap
        ' down to 180 by 180.
        Dim qrCodeImage As System.Drawing.Bitmap = qrCode.GetGraphic(20)

        ' 创建一个 PictureBox 来显示二维码
        Dim picBox As New PictureBox()
        picBox.Size = New Size(180, 180) ' 设置二维码图像大小
        picBox.Location = New Point(20, 20) ' 设置 PictureBox 的位置
        picBox.Image = qrCodeImage
        picBox.SizeMode = PictureBoxSizeMode.StretchImage

        ' 创建一个文本框来显示文本信息
        Dim txtBox As New TextBox()
        txtBox.Multiline = True ' 允许多行输入
        txtBox.Size = New Size(330, 200) ' 设置文本框大小
        txtBox.Location = New Point(220, 20) ' 设置文本框的位置
        txtBox.Text = "这是一个文字pdf转图片pdf的小工具，由@gartatix 公众号开发，你可以免费使用。好用的话，可以使用【微信】扫一扫支持我开发更好用的软件！有问题可以点击主界面的链接关注我的公众号读研札记进行反馈！"
        txtBox.ReadOnly = True ' 设置为只读
        txtBox.ScrollBars = ScrollBars.Vertical

        ' 将二维码和文本框添加到窗体
        frm.Controls.Add(picBox)
        frm.Controls.Add(txtBox)

        ' 显示窗体
        frm.ShowDialog()
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here; the
        ' bitmap is released after the form, once the PictureBox no longer draws it.
        frm.Dispose()
        qrCodeImage.Dispose()
        qrCode.Dispose()
        qrCodeData.Dispose()
        qrGenerator.Dispose()
    End Sub

End Class
