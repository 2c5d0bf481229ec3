<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.btnSelectPdf = New System.Windows.Forms.Button()
        Me.btnSelectOutputFolder = New System.Windows.Forms.Button()
        Me.btnConvert = New System.Windows.Forms.Button()
        Me.cmbDpi = New System.Windows.Forms.ComboBox()
        Me.TextBoxINPUTPATH = New System.Windows.Forms.TextBox()
        Me.TextBoxout = New System.Windows.Forms.TextBox()
        Me.CheckBoxSameIni = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Labelprogress = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Buttonabout = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnSelectPdf
        '
        Me.btnSelectPdf.Location = New System.Drawing.Point(25, 186)
        Me.btnSelectPdf.Name = "btnSelectPdf"
        Me.btnSelectPdf.Size = New System.Drawing.Size(157, 51)
        Me.btnSelectPdf.TabIndex = 1
        Me.btnSelectPdf.Text = "选择PDF文件"
        Me.btnSelectPdf.UseVisualStyleBackColor = True
        '
        'btnSelectOutputFolder
        '
        Me.btnSelectOutputFolder.Location = New System.Drawing.Point(25, 262)
        Me.btnSelectOutputFolder.Name = "btnSelectOutputFolder"
        Me.btnSelectOutputFolder.Size = New System.Drawing.Size(157, 48)
        Me.btnSelectOutputFolder.TabIndex = 2
        Me.btnSelectOutputFolder.Text = "选择输出文件夹"
        Me.btnSelectOutputFolder.UseVisualStyleBackColor = True
        '
        'btnConvert
        '
        Me.btnConvert.Font = New System.Drawing.Font("Microsoft YaHei UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        Me.btnConvert.ForeColor = System.Drawing.Color.Red
        Me.btnConvert.Location = New System.Drawing.Point(25, 487)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Size = New System.Drawing.Size(851, 92)
        Me.btnConvert.TabIndex = 4
        Me.btnConvert.Text = "一键转换"
        Me.btnConvert.UseVisualStyleBackColor = True
        '
        'cmbDpi
        '
        Me.cmbDpi.FormattingEnabled = True
        Me.cmbDpi.Items.AddRange(New Object() {"72", "96", "150", "200", "240", "300", "600", "1200"})
        Me.cmbDpi.Location = New System.Drawing.Point(188, 345)
        Me.cmbDpi.Name = "cmbDpi"
        Me.cmbDpi.Size = New System.Drawing.Size(123, 32)
        Me.cmbDpi.TabIndex = 5
        '
        'TextBoxINPUTPATH
        '
        Me.TextBoxINPUTPATH.AllowDrop = True
        Me.TextBoxINPUTPATH.Location = New System.Drawing.Point(188, 196)
        Me.TextBoxINPUTPATH.Name = "TextBoxINPUTPATH"
        Me.TextBoxINPUTPATH.Size = New System.Drawing.Size(688, 30)
        Me.TextBoxINPUTPATH.TabIndex = 6
        '
        'TextBoxout
        '
        Me.TextBoxout.AllowDrop = True
        Me.TextBoxout.Location = New System.Drawing.Point(188, 271)
        Me.TextBoxout.Name = "TextBoxout"
        Me.TextBoxout.Size = New System.Drawing.Size(565, 30)
        Me.TextBoxout.TabIndex = 7
        '
        'CheckBoxSameIni
        '
        Me.CheckBoxSameIni.AutoSize = True
        Me.CheckBoxSameIni.Location = New System.Drawing.Point(765, 273)
        Me.CheckBoxSameIni.Name = "CheckBoxSameIni"
        Me.CheckBoxSameIni.Size = New System.Drawing.Size(126, 28)
        Me.CheckBoxSameIni.TabIndex = 8
        Me.CheckBoxSameIni.Text = "同源文件夹"
        Me.CheckBoxSameIni.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(82, 348)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 24)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "图片分辨率"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(100, 427)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 24)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "进度显示"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(188, 427)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(565, 35)
        Me.ProgressBar1.TabIndex = 11
        '
        'Labelprogress
        '
        Me.Labelprogress.AutoSize = True
        Me.Labelprogress.Location = New System.Drawing.Point(765, 432)
        Me.Labelprogress.Name = "Labelprogress"
        Me.Labelprogress.Size = New System.Drawing.Size(69, 24)
        Me.Labelprogress.TabIndex = 12
        Me.Labelprogress.Text = "(◕‿◕✿)"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(403, 21)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(89, 91)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 13
        Me.PictureBox1.TabStop = False
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Font = New System.Drawing.Font("微软雅黑 Light", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        Me.LinkLabel1.Location = New System.Drawing.Point(506, 596)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(370, 24)
        Me.LinkLabel1.TabIndex = 14
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "查看我的公众号主页，发现更多优秀好用软件"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft YaHei UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.Label3.Location = New System.Drawing.Point(245, 126)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(438, 31)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "更便捷的 [文字PDF] 转 [图片PDF] 工具"
        '
        'Label4
        '
        Me.Label4.AutoEllipsis = True
        Me.Label4.Location = New System.Drawing.Point(25, 596)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(339, 24)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "开发By@gartatix，20240825"
        '
        'Buttonabout
        '
        Me.Buttonabout.Location = New System.Drawing.Point(735, 21)
        Me.Buttonabout.Name = "Buttonabout"
        Me.Buttonabout.Size = New System.Drawing.Size(141, 50)
        Me.Buttonabout.TabIndex = 17
        Me.Buttonabout.Text = "关于"
        Me.Buttonabout.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(11.0!, 24.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(903, 629)
        Me.Controls.Add(Me.Buttonabout)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Labelprogress)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CheckBoxSameIni)
        Me.Controls.Add(Me.TextBoxout)
        Me.Controls.Add(Me.TextBoxINPUTPATH)
        Me.Controls.Add(Me.cmbDpi)
        Me.Controls.Add(Me.btnConvert)
        Me.Controls.Add(Me.btnSelectOutputFolder)
        Me.Controls.Add(Me.btnSelectPdf)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TextPDF2ImagePDFV1.0-文字pdf转图片pdf-公众号@gartatix"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnSelectPdf As Button
    Friend WithEvents btnSelectOutputFolder As Button
    Friend WithEvents btnConvert As Button
    Friend WithEvents cmbDpi As ComboBox
    Friend WithEvents TextBoxINPUTPATH As TextBox
    Friend WithEvents TextBoxout As TextBox
    Friend WithEvents CheckBoxSameIni As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents Labelprogress As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents LinkLabel1 As LinkLabel
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Buttonabout As Button
End Class
