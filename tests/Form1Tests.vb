Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

' Each test drives a shown Form1 on a UI thread, as the program runs it, and answers the dialogs
' that it opens from a timer.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own random folder for its
    ''' inputs, outputs, recorder scripts and log, and Dispose removes it with all its contents.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    ' One UI thread serves every test: Mono's Windows Forms hands the worker's events to the thread
    ' that made the first form.
    Private Shared ReadOnly work As New Concurrent.BlockingCollection(Of Action)

    ''' <summary>
    ''' Every queued job runs on this single background thread, which never ends on its own; STA is
    ''' the apartment Windows Forms dialogs expect, and IsBackground lets the test process exit
    ''' while the thread still waits.
    ''' </summary>
    Shared Sub New()
        Dim ui As New Thread(Sub()
                                 ' GetConsumingEnumerable blocks until a job arrives, so jobs run
                                 ' one at a time in the order tests add them; an exception
                                 ' escaping a job would end the loop, which is why WithForm
                                 ' catches everything inside its job.
                                 For Each job In work.GetConsumingEnumerable()
                                     job()
                                 Next
                             End Sub) With {.IsBackground = True}
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
    End Sub

    ''' <summary>
    ''' The calling test thread only queues the job and waits; all form work happens on the UI
    ''' thread, and a failure there is rethrown here with its original stack so xUnit reports it
    ''' against the test.
    ''' </summary>
    Private Shared Sub WithForm(test As Action(Of Form1))
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim()
            work.Add(Sub()
                         Try
                             Using form As New Form1()
                                 form.Show()
                                 ' Lets the messages queued by Show, such as load and layout, run
                                 ' before the test touches any control.
                                 Application.DoEvents()
                                 test(form)
                             End Using
                         Catch ex As Exception
                             failure = ex
                         End Try
                         ' Set on every path, because the catch takes any Exception, including one
                         ' from disposing the form, so done.Wait cannot hang on a failing test.
                         done.Set()
                     End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ' Clicks the button named `button` (or closes the window when it is Nothing) on every dialog
    ' that opens over the form, after `fill` has acted on it, and gives back what each said.
    Private Shared Function Answer(form As Form1, button As String, Optional fill As Action(Of Form) = Nothing) As List(Of String)
        ' The list goes back empty at once and fills later from timer ticks on the UI thread, so
        ' callers only read it after pumping messages, either through WaitUntil or while a modal
        ' dialog blocks a PerformClick.
        Dim said As New List(Of String)
        Dim timer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   ' ToList copies the open forms first because closing a dialog
                                   ' or clicking its button changes Application.OpenForms during
                                   ' the loop; forms that need Invoke belong to another thread and
                                   ' are skipped.
                                   For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form AndAlso f.Visible AndAlso Not f.InvokeRequired).ToList()
                                       ' A dialog with a private instance field msgbox_text is
                                       ' recorded by that field's value, any other by its title,
                                       ' which is how the About window shows up as 关于软件.
                                       Dim text = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       said.Add(If(text Is Nothing, dialog.Text, text.GetValue(dialog)))
                                       fill?.Invoke(dialog)
                                       ' Buttons are matched by exact text such as Open, OK, Yes
                                       ' or No, and First throws when none matches.
                                       If button Is Nothing Then dialog.Close() Else dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = button).PerformClick()
                                   Next
                               End Sub
        ' The timer keeps answering every dialog until the form is disposed at the end of
        ' WithForm, not only the first one.
        AddHandler form.Disposed, Sub() timer.Dispose()
        timer.Start()
        Return said
    End Function

    ''' <summary>
    ''' Pumps messages on the calling UI thread so the timer and the form's own events can run, and
    ''' simply returns at the deadline without failing; the assertions that follow decide the
    ''' outcome.
    ''' </summary>
    Private Shared Sub WaitUntil(done As Func(Of Boolean), Optional seconds As Integer = 60)
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        Do Until done() OrElse DateTime.Now > deadline
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    ' Raises a drag event on the control as Windows Forms does, with a dragged path.
    Private Shared Function Drag(target As Control, eventName As String, path As String) As DragEventArgs
        ' The data holds a single path in the FileDrop format; the effect starts as None, so any
        ' effect read back afterwards was set by the form's handler.
        Dim args As New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {path}), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
        ' Calls the protected OnDragEnter or OnDragDrop through reflection, which raises the event
        ' to the form's handlers as a real drag would; eventName must complete the name of such a
        ' method.
        GetType(Control).GetMethod("On" & eventName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {args})
        Return args
    End Function

    ' A program on PATH under the given name that writes its name and arguments into the log.
    Private Function Recorder(name As String) As String
        ' The name may contain slashes, so the script can sit several folders below bin; the link
        ' test relies on this.
        Dim bin = Path.Combine(folder, "bin")
        Dim program = Path.Combine(bin, name)
        Directory.CreateDirectory(Path.GetDirectoryName(program))
        ' Each run appends one line: $0, the path the script was started by, then its arguments,
        ' so a call with no arguments leaves a trailing space before the newline; the log exists
        ' only once the script has run at least once.
        File.WriteAllText(program, "#!/bin/sh" & vbLf & "echo ""$0 $*"" >> """ & folder & "/log""" & vbLf)
        ' WriteAllText gives the script no execute permission, and waiting for chmod to exit makes
        ' sure it can run before the form starts it.
        Process.Start("chmod", "+x """ & program & """").WaitForExit()
        ' Putting bin first makes this script win over any real program of the same name for the
        ' rest of the process.
        Environment.SetEnvironmentVariable("PATH", bin & ":" & Environment.GetEnvironmentVariable("PATH"))
        Return Path.Combine(folder, "log")
    End Function

    ' Two pages, 2 by 3 inches and 4 by 1 inch, each with its left half painted black.
    Private Shared ReadOnly pages As XSize() = {New XSize(144, 216), New XSize(288, 72)}
    ''' <summary>
    ''' The base name 两页 is what the tests expect in the result's name, 两页_图片版本.pdf, and both pages
    ''' are written in points, so 144 by 216 is 2 by 3 inches.
    ''' </summary>
    Private Function TwoPagePdf() As String
        Dim input = Path.Combine(folder, "两页.pdf")
        Using document As New PdfDocument()
            For Each size In pages
                Dim page = document.AddPage()
                page.Width = size.Width
                page.Height = size.Height
                Using gfx = XGraphics.FromPdfPage(page)
                    gfx.DrawRectangle(XBrushes.Black, 0, 0, size.Width / 2, size.Height)
                End Using
            Next
            document.Save(input)
        End Using
        Return input
    End Function

    ' Types the paths, picks 300 dpi, clicks 一键转换 and answers the box that ends the run.
    Private Shared Function RunConversion(form As Form1, input As String, output As String, answer As String) As List(Of String)
        ' Answering starts before the click, since the box may open at any moment during the run;
        ' only the first box is waited for, with WaitUntil's 60-second default, though later ones
        ' still land in the list.
        Dim said = Form1Tests.Answer(form, answer)
        form.TextBoxINPUTPATH.Text = input
        form.TextBoxout.Text = output
        form.cmbDpi.SelectedIndex = 5
        form.btnConvert.PerformClick()
        WaitUntil(Function() said.Count > 0)
        Return said
    End Function

    <Fact>
    Public Sub StartShowsTheFormWith150AndItsResources()
        WithForm(Sub(form)
            Assert.True(form.Visible)
            Assert.Equal("150", form.cmbDpi.Text)
            Assert.Equal(New Size(16, 16), form.Icon.Size)
            Assert.Equal(New Size(16, 16), form.PictureBox1.Image.Size)
        End Sub)
    End Sub

    <Fact>
    Public Sub PickingThePdfFillsTheInputAndTheSameFolder()
        Dim input = TwoPagePdf()
        WithForm(Sub(form)
            form.CheckBoxSameIni.Checked = True
            ' The fill writes the input path into the first empty ComboBox of the file dialog
            ' before clicking Open; PerformClick blocks in the modal dialog while the timer
            ' answers it.
            Answer(form, "Open", Sub(dialog) dialog.Controls.OfType(Of ComboBox)().First(Function(box) box.Text = "").Text = input)
            form.btnSelectPdf.PerformClick()
            Assert.Equal(input, form.TextBoxINPUTPATH.Text)
            ' The expected output is the test folder because TwoPagePdf writes the input there.
            Assert.Equal(folder, form.TextBoxout.Text)
            Assert.False(form.TextBoxout.Enabled)
        End Sub)
    End Sub

    <Fact>
    Public Sub DroppingOnTheInputTakesOnlyPdfPaths()
        WithForm(Sub(form)
            Dim said = Answer(form, "OK")
            form.CheckBoxSameIni.Checked = True
            ' The upper-case .PDF extension is still accepted, and with same-folder on the output
            ' follows the dropped file's folder.
            Drag(form.TextBoxINPUTPATH, "DragDrop", "/data/a.PDF")
            Assert.Equal("/data", form.TextBoxout.Text)
            ' A .txt drop is refused with a box and leaves the earlier input in place.
            Drag(form.TextBoxINPUTPATH, "DragDrop", "/data/a.txt")
            WaitUntil(Function() said.Count > 0)
            Assert.Equal("/data/a.PDF", form.TextBoxINPUTPATH.Text)
            Assert.Equal({"确保拖入的是PDF文件路径."}, said)
        End Sub)
    End Sub

    <Fact>
    Public Sub PickingTheOutputFolderOpensTheDialogOnlyOutsideSameFolderMode()
        WithForm(Sub(form)
            ' The dialog's first folder under Desktop is the home folder.
            Dim said = Answer(form, "OK", Sub(dialog)
                                              Dim tree = dialog.Controls.OfType(Of TreeView)().Single()
                                              tree.SelectedNode = tree.Nodes(0).Nodes(0)
                                          End Sub)
            form.CheckBoxSameIni.Checked = True
            form.btnSelectOutputFolder.PerformClick()
            ' With same-folder on, the click opens no dialog, so nothing is said and the output
            ' stays empty because no input was ever set.
            Assert.Empty(said)
            Assert.Equal("", form.TextBoxout.Text)
            form.CheckBoxSameIni.Checked = False
            form.btnSelectOutputFolder.PerformClick()
            Assert.Single(said)
            ' On Unix, SpecialFolder.Personal is the home folder.
            Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Personal), form.TextBoxout.Text)
        End Sub)
    End Sub

    <Fact>
    Public Sub TheOutputBoxAcceptsOnlyFolders()
        Dim notFolder = Path.Combine(folder, "a.pdf")
        File.WriteAllText(notFolder, "")
        WithForm(Sub(form)
            Dim said = Answer(form, "OK")
            ' DragEnter allows Copy only for an existing folder; the path of an existing file gets
            ' None.
            Assert.Equal(DragDropEffects.Copy, Drag(form.TextBoxout, "DragEnter", folder).Effect)
            Assert.Equal(DragDropEffects.None, Drag(form.TextBoxout, "DragEnter", notFolder).Effect)
            Drag(form.TextBoxout, "DragDrop", folder)
            ' Dropping a file path shows the box and keeps the folder dropped just before.
            Drag(form.TextBoxout, "DragDrop", notFolder)
            WaitUntil(Function() said.Count > 0)
            Assert.Equal(folder, form.TextBoxout.Text)
            Assert.Equal({"请选择有效的文件夹."}, said)
        End Sub)
    End Sub

    <Fact>
    Public Sub SameFolderFollowsTheInputAndLocksTheOutput()
        WithForm(Sub(form)
            form.TextBoxINPUTPATH.Text = "/data/in/a.pdf"
            form.CheckBoxSameIni.Checked = True
            Assert.Equal("/data/in", form.TextBoxout.Text)
            Assert.False(form.TextBoxout.Enabled)
            form.CheckBoxSameIni.Checked = False
            Assert.True(form.TextBoxout.Enabled)
        End Sub)
    End Sub

    <Fact>
    Public Sub ConvertRefusesAMissingInputOutputOrDpi()
        WithForm(Sub(form)
            Dim said = Answer(form, "OK")
            ' Each click fails a different check in turn: no input, then no output, then
            ' SelectedIndex -1 clears the DPI; every box is modal and answered with OK, so the
            ' three messages arrive in this order.
            form.btnConvert.PerformClick()
            form.TextBoxINPUTPATH.Text = "/data/a.pdf"
            form.btnConvert.PerformClick()
            form.TextBoxout.Text = "/data"
            form.cmbDpi.SelectedIndex = -1
            form.btnConvert.PerformClick()
            Assert.Equal({"请选择输入PDF文件。", "请选择输出文件夹。", "请选择有效的DPI值。"}, said)
        End Sub)
    End Sub

    <Fact>
    Public Sub ConvertWritesEveryPageAsAnImageOfItsSize()
        Dim input = TwoPagePdf()
        Dim output = Path.Combine(folder, "out")
        Directory.CreateDirectory(output)
        ' Any temporary folder created during the run that still holds Page_*.png files after the
        ' form is gone fails the final check.
        Dim tempBefore = Directory.GetDirectories(Path.GetTempPath())
        WithForm(Sub(form)
            Dim said = RunConversion(form, input, output, "No")
            Dim result = Path.Combine(output, "两页_图片版本.pdf")
            ' Single demands exactly one box; answering No declines opening the result.
            Assert.Equal("转换完成! 输出路径: " & result & vbCrLf & "您要打开文件吗？", said.Single())
            Assert.Equal(100, form.ProgressBar1.Value)
            Assert.Equal("100%", form.Labelprogress.Text)
            ' 300 dpi gives 300 pixels an inch.
            Dim pixels = {New Size(600, 900), New Size(1200, 300)}
            Using document = PdfReader.Open(result, PdfDocumentOpenMode.Import)
                Assert.Equal(2, document.PageCount)
                For index = 0 To 1
                    Dim page = document.Pages(index)
                    Dim images = page.Resources.Elements.GetDictionary("/XObject").Elements.Values.Select(Function(item) CType(item, PdfSharp.Pdf.Advanced.PdfReference).Value).Cast(Of PdfDictionary)().ToList()
                    ' Page 0 is 2 by 3 inches, so 600 by 900 pixels; page 1 is 4 by 1 inch, so
                    ' 1200 by 300.
                    Assert.Equal(pixels(index), New Size(images.Single().Elements.GetInteger("/Width"), images.Single().Elements.GetInteger("/Height")))
                    ' Each page keeps its source size in points, and the single XObject on it is
                    ' the page's only image.
                    Assert.Equal(pages(index), New XSize(page.Width.Point, page.Height.Point))
                Next
            End Using
            ' The image's left half is black and its right half white, as on the source.
            Using rendered = PdfiumViewer.PdfDocument.Load(result), picture As Bitmap = rendered.Render(1, 180, 45, PdfiumViewer.PdfRenderFlags.CorrectFromDpi)
                Assert.True(picture.GetPixel(40, 22).GetBrightness() < 0.2)
                Assert.True(picture.GetPixel(140, 22).GetBrightness() > 0.8)
            End Using
        End Sub)
        Assert.Empty(Directory.GetDirectories(Path.GetTempPath()).Except(tempBefore).Where(Function(d) Directory.GetFiles(d, "Page_*.png").Any()))
    End Sub

    <Fact>
    Public Sub ClicksAndPicksDuringARunLeaveItAlone()
        ' Thirty pages make the run last long enough for the clicks below to land while it is
        ' still going.
        Dim input = Path.Combine(folder, "长.pdf")
        Using document As New PdfDocument()
            For index = 1 To 30
                document.AddPage()
            Next
            document.Save(input)
        End Using
        Dim other = Directory.CreateDirectory(Path.Combine(folder, "other")).FullName
        WithForm(Sub(form)
            Dim said = Answer(form, "No")
            form.TextBoxINPUTPATH.Text = input
            form.TextBoxout.Text = folder
            form.btnConvert.PerformClick()
            ' Once the progress bar moves the run has begun; the new input, the second click and
            ' the same-folder tick must neither start another run nor write into the other folder.
            WaitUntil(Function() form.ProgressBar1.Value > 0)
            form.TextBoxINPUTPATH.Text = Path.Combine(other, "b.pdf")
            form.btnConvert.PerformClick()
            form.CheckBoxSameIni.Checked = True
            WaitUntil(Function() said.Count > 0)
            ' StartsWith because the message goes on with the open question; the result is named
            ' after the first input, 长.
            Assert.StartsWith("转换完成! 输出路径: " & Path.Combine(folder, "长_图片版本.pdf"), said.Single())
            Assert.Empty(Directory.GetFiles(other))
        End Sub)
    End Sub

    <Fact>
    Public Sub ConvertingWhatIsNotAPdfEndsInTheErrorAndWritesNothing()
        Dim input = Path.Combine(folder, "bad.pdf")
        File.WriteAllText(input, "not a pdf")
        WithForm(Sub(form)
            Dim said = RunConversion(form, input, folder, "OK")
            ' No box of success may follow the error.
            WaitUntil(Function() False, 1)
            Assert.StartsWith("转换过程中出现错误: ", said.Single())
            Assert.False(File.Exists(Path.Combine(folder, "bad_图片版本.pdf")))
        End Sub)
    End Sub

    <Fact>
    Public Sub YesOpensTheResultWithExplorer()
        ' The form's launch of explorer.exe finds this script first on PATH, so the log records
        ' the path it was given.
        Dim log = Recorder("explorer.exe")
        WithForm(Sub(form)
            RunConversion(form, TwoPagePdf(), folder, "Yes")
            WaitUntil(Function() File.Exists(log), 10)
            Assert.EndsWith("explorer.exe " & Path.Combine(folder, "两页_图片版本.pdf") & vbLf, File.ReadAllText(log))
        End Sub)
    End Sub

    <Fact>
    Public Sub TheLinkOpensTheAuthorsPageThroughTheShell()
        ' Mono runs a URL as a program on PATH, so the recorder stands at the URL's path.
        Dim log = Recorder("https:/articles.example/s/home")
        WithForm(Sub(form)
            GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.LinkLabel1, {New LinkLabelLinkClickedEventArgs(form.LinkLabel1.Links(0))})
            WaitUntil(Function() File.Exists(log), 10)
            ' The URL is run with no arguments, hence the space before the newline.
            Assert.EndsWith("https://articles.example/s/home " & vbLf, File.ReadAllText(log))
        End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsAQrCodeAndTheText()
        ' The fill stores the image size and text on the UI thread, and they are checked only
        ' after WithForm has returned; Nothing as the button makes Answer close the About window.
        ' The 740 follows from (29 + 2 × 4) × 20.
        Dim size As Size
        Dim text As String = Nothing
        WithForm(Sub(form)
            Dim said = Answer(form, Nothing, Sub(dialog)
                                                 size = dialog.Controls.OfType(Of PictureBox)().Single().Image.Size
                                                 text = dialog.Controls.OfType(Of TextBox)().Single().Text
                                             End Sub)
            form.Buttonabout.PerformClick()
            Assert.Equal({"关于软件"}, said)
        End Sub)
        ' Version 3 at level Q is 29 modules with a 4-module border, 20 pixels each.
        Assert.Equal(New Size(740, 740), size)
        Assert.Contains("文字pdf转图片pdf", text)
    End Sub
End Class
