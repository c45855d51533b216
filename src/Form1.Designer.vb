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
        Me.lsbDados = New System.Windows.Forms.ListBox()
        Me.btnCriarDados = New System.Windows.Forms.Button()
        Me.txtLocalizacao = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnLocalizar = New System.Windows.Forms.Button()
        Me.lblResposta = New System.Windows.Forms.Label()
        Me.btnSair = New System.Windows.Forms.Button()
        Me.btnExibirDados = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lsbDados
        '
        Me.lsbDados.ForeColor = System.Drawing.Color.Blue
        Me.lsbDados.FormattingEnabled = True
        Me.lsbDados.HorizontalScrollbar = True
        Me.lsbDados.Location = New System.Drawing.Point(23, 41)
        Me.lsbDados.Name = "lsbDados"
        Me.lsbDados.ScrollAlwaysVisible = True
        Me.lsbDados.Size = New System.Drawing.Size(388, 160)
        Me.lsbDados.TabIndex = 0
        '
        'btnCriarDados
        '
        Me.btnCriarDados.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCriarDados.Location = New System.Drawing.Point(23, 207)
        Me.btnCriarDados.Name = "btnCriarDados"
        Me.btnCriarDados.Size = New System.Drawing.Size(206, 36)
        Me.btnCriarDados.TabIndex = 1
        Me.btnCriarDados.Text = "Criar Dados com EF5"
        Me.btnCriarDados.UseVisualStyleBackColor = True
        '
        'txtLocalizacao
        '
        Me.txtLocalizacao.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtLocalizacao.Location = New System.Drawing.Point(420, 44)
        Me.txtLocalizacao.Name = "txtLocalizacao"
        Me.txtLocalizacao.Size = New System.Drawing.Size(213, 20)
        Me.txtLocalizacao.TabIndex = 2
        Me.txtLocalizacao.Text = "15.762519  -47.881279"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(417, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(216, 15)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Coordenadas da sua localização"
        '
        'btnLocalizar
        '
        Me.btnLocalizar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLocalizar.Location = New System.Drawing.Point(420, 70)
        Me.btnLocalizar.Name = "btnLocalizar"
        Me.btnLocalizar.Size = New System.Drawing.Size(213, 30)
        Me.btnLocalizar.TabIndex = 4
        Me.btnLocalizar.Text = "Encontrar Hotel mais perto"
        Me.btnLocalizar.UseVisualStyleBackColor = True
        '
        'lblResposta
        '
        Me.lblResposta.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResposta.ForeColor = System.Drawing.Color.Blue
        Me.lblResposta.Location = New System.Drawing.Point(422, 103)
        Me.lblResposta.Name = "lblResposta"
        Me.lblResposta.Size = New System.Drawing.Size(211, 98)
        Me.lblResposta.TabIndex = 5
        '
        'btnSair
        '
        Me.btnSair.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSair.Location = New System.Drawing.Point(558, 207)
        Me.btnSair.Name = "btnSair"
        Me.btnSair.Size = New System.Drawing.Size(75, 36)
        Me.btnSair.TabIndex = 6
        Me.btnSair.Text = "Sair"
        Me.btnSair.UseVisualStyleBackColor = True
        '
        'btnExibirDados
        '
        Me.btnExibirDados.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExibirDados.Location = New System.Drawing.Point(235, 207)
        Me.btnExibirDados.Name = "btnExibirDados"
        Me.btnExibirDados.Size = New System.Drawing.Size(176, 36)
        Me.btnExibirDados.TabIndex = 7
        Me.btnExibirDados.Text = "Exibir Dados Criados"
        Me.btnExibirDados.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(23, 26)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(77, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Lista de Hotéis"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.ClientSize = New System.Drawing.Size(645, 255)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnExibirDados)
        Me.Controls.Add(Me.btnSair)
        Me.Controls.Add(Me.lblResposta)
        Me.Controls.Add(Me.btnLocalizar)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtLocalizacao)
        Me.Controls.Add(Me.btnCriarDados)
        Me.Controls.Add(Me.lsbDados)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Usando Spatial Data no EF 5"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lsbDados As System.Windows.Forms.ListBox
    Friend WithEvents btnCriarDados As System.Windows.Forms.Button
    Friend WithEvents txtLocalizacao As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnLocalizar As System.Windows.Forms.Button
    Friend WithEvents lblResposta As System.Windows.Forms.Label
    Friend WithEvents btnSair As System.Windows.Forms.Button
    Friend WithEvents btnExibirDados As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class
