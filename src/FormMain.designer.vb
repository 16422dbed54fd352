<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    '注意: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim ItemTemplate1 As GrapeCity.Win.Editors.ItemTemplate = New GrapeCity.Win.Editors.ItemTemplate()
        Dim ItemTemplate2 As GrapeCity.Win.Editors.ItemTemplate = New GrapeCity.Win.Editors.ItemTemplate()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.GcListB = New GrapeCity.Win.Editors.GcListBox()
        Me.LblListInput = New System.Windows.Forms.Label()
        Me.BtnCls = New System.Windows.Forms.Button()
        Me.LblModelFolder = New System.Windows.Forms.Label()
        Me.LblFolderName = New System.Windows.Forms.Label()
        Me.TxtBFolderName = New System.Windows.Forms.TextBox()
        Me.BtnFolderRef = New System.Windows.Forms.Button()
        Me.BtnConvert = New System.Windows.Forms.Button()
        Me.ProgressBarConvert = New System.Windows.Forms.ProgressBar()
        CType(Me.GcListB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GcListB
        '
        Me.GcListB.AllowDrop = True
        Me.GcListB.BackColor = System.Drawing.Color.Ivory
        Me.GcListB.Font = New System.Drawing.Font("メイリオ", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        ItemTemplate1.BackColor = System.Drawing.Color.White
        ItemTemplate2.BackColor = System.Drawing.Color.Azure
        Me.GcListB.ItemTemplates.Add(ItemTemplate1)
        Me.GcListB.ItemTemplates.Add(ItemTemplate2)
        Me.GcListB.ListHeaderPane.Height = 30
        Me.GcListB.ListHeaderPane.Visible = False
        Me.GcListB.Location = New System.Drawing.Point(12, 48)
        Me.GcListB.Name = "GcListB"
        Me.GcListB.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.GcListB.Size = New System.Drawing.Size(649, 271)
        Me.GcListB.TabIndex = 5
        '
        'LblListInput
        '
        Me.LblListInput.AutoSize = True
        Me.LblListInput.BackColor = System.Drawing.Color.Transparent
        Me.LblListInput.Font = New System.Drawing.Font("メイリオ", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LblListInput.Location = New System.Drawing.Point(12, 18)
        Me.LblListInput.Name = "LblListInput"
        Me.LblListInput.Size = New System.Drawing.Size(496, 23)
        Me.LblListInput.TabIndex = 6
        Me.LblListInput.Text = "再生できないmp3/wma/wavファイルをここにドロップしてください。"
        '
        'BtnCls
        '
        Me.BtnCls.BackColor = System.Drawing.Color.Honeydew
        Me.BtnCls.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.BtnCls.Location = New System.Drawing.Point(603, 14)
        Me.BtnCls.Name = "BtnCls"
        Me.BtnCls.Size = New System.Drawing.Size(58, 23)
        Me.BtnCls.TabIndex = 12
        Me.BtnCls.Text = "クリア"
        Me.BtnCls.UseVisualStyleBackColor = False
        '
        'LblModelFolder
        '
        Me.LblModelFolder.AutoSize = True
        Me.LblModelFolder.BackColor = System.Drawing.Color.Transparent
        Me.LblModelFolder.Font = New System.Drawing.Font("メイリオ", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LblModelFolder.Location = New System.Drawing.Point(13, 334)
        Me.LblModelFolder.Name = "LblModelFolder"
        Me.LblModelFolder.Size = New System.Drawing.Size(502, 23)
        Me.LblModelFolder.TabIndex = 13
        Me.LblModelFolder.Text = "保存先を設定してください。(再生可能なWAVファイルに変換します。）"
        '
        'LblFolderName
        '
        Me.LblFolderName.AutoSize = True
        Me.LblFolderName.BackColor = System.Drawing.Color.Transparent
        Me.LblFolderName.Font = New System.Drawing.Font("メイリオ", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LblFolderName.Location = New System.Drawing.Point(12, 362)
        Me.LblFolderName.Name = "LblFolderName"
        Me.LblFolderName.Size = New System.Drawing.Size(85, 23)
        Me.LblFolderName.TabIndex = 14
        Me.LblFolderName.Text = "フォルダ："
        Me.LblFolderName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtBFolderName
        '
        Me.TxtBFolderName.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TxtBFolderName.Location = New System.Drawing.Point(103, 361)
        Me.TxtBFolderName.Name = "TxtBFolderName"
        Me.TxtBFolderName.Size = New System.Drawing.Size(485, 27)
        Me.TxtBFolderName.TabIndex = 15
        '
        'BtnFolderRef
        '
        Me.BtnFolderRef.BackColor = System.Drawing.Color.Honeydew
        Me.BtnFolderRef.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.BtnFolderRef.Location = New System.Drawing.Point(603, 364)
        Me.BtnFolderRef.Name = "BtnFolderRef"
        Me.BtnFolderRef.Size = New System.Drawing.Size(58, 23)
        Me.BtnFolderRef.TabIndex = 16
        Me.BtnFolderRef.Text = "参照"
        Me.BtnFolderRef.UseVisualStyleBackColor = False
        '
        'BtnConvert
        '
        Me.BtnConvert.BackColor = System.Drawing.Color.Lavender
        Me.BtnConvert.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.BtnConvert.Location = New System.Drawing.Point(301, 398)
        Me.BtnConvert.Name = "BtnConvert"
        Me.BtnConvert.Size = New System.Drawing.Size(75, 36)
        Me.BtnConvert.TabIndex = 17
        Me.BtnConvert.Text = "変換"
        Me.BtnConvert.UseVisualStyleBackColor = False
        '
        'ProgressBarConvert
        '
        Me.ProgressBarConvert.Location = New System.Drawing.Point(12, 448)
        Me.ProgressBarConvert.Name = "ProgressBarConvert"
        Me.ProgressBarConvert.Size = New System.Drawing.Size(649, 10)
        Me.ProgressBarConvert.TabIndex = 18
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(677, 477)
        Me.Controls.Add(Me.ProgressBarConvert)
        Me.Controls.Add(Me.BtnConvert)
        Me.Controls.Add(Me.BtnFolderRef)
        Me.Controls.Add(Me.TxtBFolderName)
        Me.Controls.Add(Me.LblFolderName)
        Me.Controls.Add(Me.LblModelFolder)
        Me.Controls.Add(Me.BtnCls)
        Me.Controls.Add(Me.LblListInput)
        Me.Controls.Add(Me.GcListB)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMain"
        Me.Text = "WAVコンバータ ---norrirex"
        CType(Me.GcListB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GcListB As GrapeCity.Win.Editors.GcListBox
    Friend WithEvents LblListInput As System.Windows.Forms.Label
    Friend WithEvents BtnCls As System.Windows.Forms.Button
    Friend WithEvents LblModelFolder As System.Windows.Forms.Label
    Friend WithEvents LblFolderName As System.Windows.Forms.Label
    Friend WithEvents TxtBFolderName As System.Windows.Forms.TextBox
    Friend WithEvents BtnFolderRef As System.Windows.Forms.Button
    Friend WithEvents BtnConvert As System.Windows.Forms.Button
    Friend WithEvents ProgressBarConvert As System.Windows.Forms.ProgressBar

End Class
