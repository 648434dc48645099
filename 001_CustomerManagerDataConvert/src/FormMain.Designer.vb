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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelOldDataBase = New System.Windows.Forms.Label()
        Me.TextBoxOldDataBase = New System.Windows.Forms.TextBox()
        Me.LabelNewDataBase = New System.Windows.Forms.Label()
        Me.TextBoxNewDataBase = New System.Windows.Forms.TextBox()
        Me.ButtonConvert = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabelOldDataBase
        '
        Me.LabelOldDataBase.AutoSize = True
        Me.LabelOldDataBase.Location = New System.Drawing.Point(12, 15)
        Me.LabelOldDataBase.Name = "LabelOldDataBase"
        Me.LabelOldDataBase.Text = "旧データベース"
        '
        'TextBoxOldDataBase
        '
        Me.TextBoxOldDataBase.Location = New System.Drawing.Point(130, 12)
        Me.TextBoxOldDataBase.Name = "TextBoxOldDataBase"
        Me.TextBoxOldDataBase.Size = New System.Drawing.Size(340, 19)
        Me.TextBoxOldDataBase.TabIndex = 0
        '
        'LabelNewDataBase
        '
        Me.LabelNewDataBase.AutoSize = True
        Me.LabelNewDataBase.Location = New System.Drawing.Point(12, 45)
        Me.LabelNewDataBase.Name = "LabelNewDataBase"
        Me.LabelNewDataBase.Text = "新データベース"
        '
        'TextBoxNewDataBase
        '
        Me.TextBoxNewDataBase.Location = New System.Drawing.Point(130, 42)
        Me.TextBoxNewDataBase.Name = "TextBoxNewDataBase"
        Me.TextBoxNewDataBase.Size = New System.Drawing.Size(340, 19)
        Me.TextBoxNewDataBase.TabIndex = 1
        '
        'ButtonConvert
        '
        Me.ButtonConvert.Location = New System.Drawing.Point(395, 75)
        Me.ButtonConvert.Name = "ButtonConvert"
        Me.ButtonConvert.Size = New System.Drawing.Size(75, 25)
        Me.ButtonConvert.TabIndex = 2
        Me.ButtonConvert.Text = "変換"
        Me.ButtonConvert.UseVisualStyleBackColor = True
        '
        'FormMain
        '
        Me.ClientSize = New System.Drawing.Size(484, 112)
        Me.Controls.Add(Me.LabelOldDataBase)
        Me.Controls.Add(Me.TextBoxOldDataBase)
        Me.Controls.Add(Me.LabelNewDataBase)
        Me.Controls.Add(Me.TextBoxNewDataBase)
        Me.Controls.Add(Me.ButtonConvert)
        Me.Name = "FormMain"
        Me.Text = "コンバーター"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelOldDataBase As System.Windows.Forms.Label
    Friend WithEvents TextBoxOldDataBase As System.Windows.Forms.TextBox
    Friend WithEvents LabelNewDataBase As System.Windows.Forms.Label
    Friend WithEvents TextBoxNewDataBase As System.Windows.Forms.TextBox
    Friend WithEvents ButtonConvert As System.Windows.Forms.Button

End Class
