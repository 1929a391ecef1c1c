<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTemplate
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.txt年月日From = New System.Windows.Forms.TextBox
        Me.chk入金印字 = New System.Windows.Forms.CheckBox
        Me.btnPrint = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.Text = "請求年月日"
        '
        'txt年月日From
        '
        Me.txt年月日From.Location = New System.Drawing.Point(100, 16)
        Me.txt年月日From.MaxLength = 10
        Me.txt年月日From.Name = "txt年月日From"
        Me.txt年月日From.Size = New System.Drawing.Size(100, 19)
        Me.txt年月日From.TabIndex = 0
        '
        'chk入金印字
        '
        Me.chk入金印字.Location = New System.Drawing.Point(100, 44)
        Me.chk入金印字.Name = "chk入金印字"
        Me.chk入金印字.Size = New System.Drawing.Size(160, 20)
        Me.chk入金印字.TabIndex = 1
        Me.chk入金印字.Text = "入金を印字する"
        '
        'btnPrint
        '
        Me.btnPrint.Location = New System.Drawing.Point(100, 76)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(100, 28)
        Me.btnPrint.TabIndex = 2
        Me.btnPrint.Text = "印刷"
        '
        'frmTemplate
        '
        Me.ClientSize = New System.Drawing.Size(300, 120)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txt年月日From)
        Me.Controls.Add(Me.chk入金印字)
        Me.Controls.Add(Me.btnPrint)
        Me.Name = "frmTemplate"
        Me.Text = "請求書発行"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txt年月日From As System.Windows.Forms.TextBox
    Friend WithEvents chk入金印字 As System.Windows.Forms.CheckBox
    Friend WithEvents btnPrint As System.Windows.Forms.Button
End Class
