<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.PictureFrame = New System.Windows.Forms.PictureBox()
        Me.ChangeTimer = New System.Windows.Forms.Timer(Me.components)
        Me.FileName = New System.Windows.Forms.Label()
        Me.AutoOnOffTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ExifInfo = New System.Windows.Forms.Label()
        Me.BackgroundLoadFile = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundPrepareMovie = New System.ComponentModel.BackgroundWorker()
        Me.AxWindowsMediaPlayer1 = New AxWMPLib.AxWindowsMediaPlayer()
        Me.AxAcroPDF = New AxAcroPDFLib.AxAcroPDF()
        Me.BackgroundPreparePdf = New System.ComponentModel.BackgroundWorker()
        CType(Me.PictureFrame, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AxWindowsMediaPlayer1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AxAcroPDF, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureFrame
        '
        Me.PictureFrame.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureFrame.BackColor = System.Drawing.Color.Black
        Me.PictureFrame.Location = New System.Drawing.Point(0, 0)
        Me.PictureFrame.Margin = New System.Windows.Forms.Padding(0)
        Me.PictureFrame.Name = "PictureFrame"
        Me.PictureFrame.Size = New System.Drawing.Size(709, 401)
        Me.PictureFrame.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureFrame.TabIndex = 0
        Me.PictureFrame.TabStop = False
        '
        'FileName
        '
        Me.FileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FileName.AutoSize = True
        Me.FileName.BackColor = System.Drawing.Color.Transparent
        Me.FileName.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FileName.ForeColor = System.Drawing.SystemColors.Info
        Me.FileName.Location = New System.Drawing.Point(-2, 2)
        Me.FileName.Name = "FileName"
        Me.FileName.Size = New System.Drawing.Size(68, 20)
        Me.FileName.TabIndex = 1
        Me.FileName.Text = "FileName"
        '
        'AutoOnOffTimer
        '
        Me.AutoOnOffTimer.Interval = 10000
        '
        'ExifInfo
        '
        Me.ExifInfo.BackColor = System.Drawing.Color.Transparent
        Me.ExifInfo.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ExifInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.ExifInfo.Location = New System.Drawing.Point(-1, 22)
        Me.ExifInfo.Name = "ExifInfo"
        Me.ExifInfo.Size = New System.Drawing.Size(300, 400)
        Me.ExifInfo.TabIndex = 4
        Me.ExifInfo.Text = "Exif"
        '
        'AxWindowsMediaPlayer1
        '
        Me.AxWindowsMediaPlayer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AxWindowsMediaPlayer1.Enabled = True
        Me.AxWindowsMediaPlayer1.Location = New System.Drawing.Point(0, 0)
        Me.AxWindowsMediaPlayer1.Margin = New System.Windows.Forms.Padding(0)
        Me.AxWindowsMediaPlayer1.Name = "AxWindowsMediaPlayer1"
        Me.AxWindowsMediaPlayer1.OcxState = CType(resources.GetObject("AxWindowsMediaPlayer1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxWindowsMediaPlayer1.Size = New System.Drawing.Size(709, 401)
        Me.AxWindowsMediaPlayer1.TabIndex = 2
        '
        'AxAcroPDF
        '
        Me.AxAcroPDF.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AxAcroPDF.Enabled = True
        Me.AxAcroPDF.Location = New System.Drawing.Point(54, 13)
        Me.AxAcroPDF.Name = "AxAcroPDF"
        Me.AxAcroPDF.OcxState = CType(resources.GetObject("AxAcroPDF.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxAcroPDF.Size = New System.Drawing.Size(600, 376)
        Me.AxAcroPDF.TabIndex = 6
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DimGray
        Me.ClientSize = New System.Drawing.Size(709, 402)
        Me.Controls.Add(Me.FileName)
        Me.Controls.Add(Me.ExifInfo)
        Me.Controls.Add(Me.PictureFrame)
        Me.Controls.Add(Me.AxWindowsMediaPlayer1)
        Me.Controls.Add(Me.AxAcroPDF)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MainForm"
        Me.Text = "PhotoFrame"
        CType(Me.PictureFrame, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AxWindowsMediaPlayer1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AxAcroPDF, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureFrame As System.Windows.Forms.PictureBox
    Friend WithEvents ChangeTimer As System.Windows.Forms.Timer
    Friend WithEvents FileName As System.Windows.Forms.Label
    Friend WithEvents AutoOnOffTimer As System.Windows.Forms.Timer
    Friend WithEvents AxWindowsMediaPlayer1 As AxWMPLib.AxWindowsMediaPlayer
    Friend WithEvents ExifInfo As System.Windows.Forms.Label
    Friend WithEvents BackgroundLoadFile As System.ComponentModel.BackgroundWorker
    Friend WithEvents AxAcroPDF As AxAcroPDFLib.AxAcroPDF
    Friend WithEvents BackgroundPrepareMovie As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundPreparePdf As System.ComponentModel.BackgroundWorker

End Class
