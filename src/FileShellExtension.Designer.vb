<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileShellExtension
    Inherits System.Windows.Forms.Form

    'Form은 Dispose를 재정의하여 구성 요소 목록을 정리합니다.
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

    'Windows Form 디자이너에 필요합니다.
    Private components As System.ComponentModel.IContainer

    '참고: 다음 프로시저는 Windows Form 디자이너에 필요합니다.
    '수정하려면 Windows Form 디자이너를 사용하십시오.  
    '코드 편집기를 사용하여 수정하지 마십시오.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GV = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ExitBtn = New System.Windows.Forms.Button()
        Me.TotalDelBtn = New System.Windows.Forms.Button()
        Me.SucessDelBtn = New System.Windows.Forms.Button()
        Me.txtID = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtURL = New System.Windows.Forms.TextBox()
        Me.RegistBtn = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ReTransBtn = New System.Windows.Forms.Button()
        Me.UnRegistBtn = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        CType(Me.GV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GV
        '
        Me.GV.AllowUserToAddRows = False
        Me.GV.AllowUserToDeleteRows = False
        Me.GV.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3, Me.Column4})
        Me.GV.Location = New System.Drawing.Point(12, 46)
        Me.GV.Name = "GV"
        Me.GV.ReadOnly = True
        Me.GV.RowTemplate.Height = 23
        Me.GV.Size = New System.Drawing.Size(668, 195)
        Me.GV.TabIndex = 1
        '
        'Column1
        '
        Me.Column1.HeaderText = "No"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.Width = 50
        '
        'Column2
        '
        Me.Column2.HeaderText = "File"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        Me.Column2.Width = 358
        '
        'Column3
        '
        Me.Column3.HeaderText = "전송일"
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        '
        'Column4
        '
        Me.Column4.HeaderText = "전송상태"
        Me.Column4.Name = "Column4"
        Me.Column4.ReadOnly = True
        '
        'ExitBtn
        '
        Me.ExitBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExitBtn.Location = New System.Drawing.Point(689, 272)
        Me.ExitBtn.Name = "ExitBtn"
        Me.ExitBtn.Size = New System.Drawing.Size(104, 38)
        Me.ExitBtn.TabIndex = 7
        Me.ExitBtn.Text = "종료"
        Me.ExitBtn.UseVisualStyleBackColor = True
        '
        'TotalDelBtn
        '
        Me.TotalDelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TotalDelBtn.Location = New System.Drawing.Point(691, 89)
        Me.TotalDelBtn.Name = "TotalDelBtn"
        Me.TotalDelBtn.Size = New System.Drawing.Size(104, 38)
        Me.TotalDelBtn.TabIndex = 6
        Me.TotalDelBtn.Text = "전체목록삭제"
        Me.TotalDelBtn.UseVisualStyleBackColor = True
        '
        'SucessDelBtn
        '
        Me.SucessDelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SucessDelBtn.Location = New System.Drawing.Point(691, 45)
        Me.SucessDelBtn.Name = "SucessDelBtn"
        Me.SucessDelBtn.Size = New System.Drawing.Size(104, 38)
        Me.SucessDelBtn.TabIndex = 5
        Me.SucessDelBtn.Text = "성공목록삭제"
        Me.SucessDelBtn.UseVisualStyleBackColor = True
        '
        'txtID
        '
        Me.txtID.Location = New System.Drawing.Point(36, 16)
        Me.txtID.Name = "txtID"
        Me.txtID.Size = New System.Drawing.Size(106, 21)
        Me.txtID.TabIndex = 8
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(16, 12)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "ID"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(161, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 12)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Server URL"
        '
        'txtURL
        '
        Me.txtURL.Location = New System.Drawing.Point(235, 16)
        Me.txtURL.Name = "txtURL"
        Me.txtURL.Size = New System.Drawing.Size(379, 21)
        Me.txtURL.TabIndex = 10
        '
        'RegistBtn
        '
        Me.RegistBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RegistBtn.Location = New System.Drawing.Point(620, 13)
        Me.RegistBtn.Name = "RegistBtn"
        Me.RegistBtn.Size = New System.Drawing.Size(60, 24)
        Me.RegistBtn.TabIndex = 12
        Me.RegistBtn.Text = "등록"
        Me.RegistBtn.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 253)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(171, 12)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "- 파일은 하나씩만 전송됩니다."
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 275)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(235, 12)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "- 프로그램 기동중에는 전송되지 않습니다."
        '
        'ReTransBtn
        '
        Me.ReTransBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReTransBtn.Location = New System.Drawing.Point(691, 133)
        Me.ReTransBtn.Name = "ReTransBtn"
        Me.ReTransBtn.Size = New System.Drawing.Size(104, 38)
        Me.ReTransBtn.TabIndex = 15
        Me.ReTransBtn.Text = "재전송"
        Me.ReTransBtn.UseVisualStyleBackColor = True
        '
        'UnRegistBtn
        '
        Me.UnRegistBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UnRegistBtn.Location = New System.Drawing.Point(689, 226)
        Me.UnRegistBtn.Name = "UnRegistBtn"
        Me.UnRegistBtn.Size = New System.Drawing.Size(104, 38)
        Me.UnRegistBtn.TabIndex = 16
        Me.UnRegistBtn.Text = "레지스트리 제거"
        Me.UnRegistBtn.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 297)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(355, 12)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "- 프로그램 제거를 원할경우 레지스트리 제거를 먼저 해주십시요."
        '
        'FileShellExtension
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(805, 319)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.UnRegistBtn)
        Me.Controls.Add(Me.ReTransBtn)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.RegistBtn)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtURL)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtID)
        Me.Controls.Add(Me.ExitBtn)
        Me.Controls.Add(Me.TotalDelBtn)
        Me.Controls.Add(Me.SucessDelBtn)
        Me.Controls.Add(Me.GV)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "FileShellExtension"
        Me.Text = "Alrano전송"
        CType(Me.GV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GV As System.Windows.Forms.DataGridView
    Friend WithEvents ExitBtn As System.Windows.Forms.Button
    Friend WithEvents TotalDelBtn As System.Windows.Forms.Button
    Friend WithEvents SucessDelBtn As System.Windows.Forms.Button
    Friend WithEvents txtID As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtURL As System.Windows.Forms.TextBox
    Friend WithEvents RegistBtn As System.Windows.Forms.Button
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ReTransBtn As System.Windows.Forms.Button
    Friend WithEvents UnRegistBtn As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
End Class
