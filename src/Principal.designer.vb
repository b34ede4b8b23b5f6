<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Principal
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Principal))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Barra = New System.Windows.Forms.ProgressBar()
        Me.Images = New System.Windows.Forms.ImageList(Me.components)
        Me.B_Analizar = New System.Windows.Forms.Button()
        Me.B_Bajar = New System.Windows.Forms.Button()
        Me.B_Subir = New System.Windows.Forms.Button()
        Me.B_Ejecutar_SQL = New System.Windows.Forms.Button()
        Me.Texto_Licenciado_a = New System.Windows.Forms.Label()
        Me.Texto_Numero_Licencia = New System.Windows.Forms.Label()
        Me.Texto_Version = New System.Windows.Forms.Label()
        Me.Texto_Barra = New System.Windows.Forms.Label()
        Me.B_Salir = New System.Windows.Forms.Button()
        Me.Mensaje = New System.Windows.Forms.Label()
        Me.Grid1 = New System.Windows.Forms.DataGridView()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.fondo_1_
        Me.PictureBox2.Location = New System.Drawing.Point(-32, 75)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(700, 5)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 6
        Me.PictureBox2.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Red
        Me.Panel1.Location = New System.Drawing.Point(-3, 343)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(674, 1)
        Me.Panel1.TabIndex = 4
        '
        'Barra
        '
        Me.Barra.Location = New System.Drawing.Point(5, 373)
        Me.Barra.Name = "Barra"
        Me.Barra.Size = New System.Drawing.Size(655, 17)
        Me.Barra.Step = 0
        Me.Barra.TabIndex = 10
        '
        'Images
        '
        Me.Images.ImageStream = CType(resources.GetObject("Images.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Images.TransparentColor = System.Drawing.Color.Transparent
        Me.Images.Images.SetKeyName(0, "warning.png")
        Me.Images.Images.SetKeyName(1, "ok.png")
        Me.Images.Images.SetKeyName(2, "NotEquals16.gif")
        '
        'B_Analizar
        '
        Me.B_Analizar.Location = New System.Drawing.Point(567, 83)
        Me.B_Analizar.Name = "B_Analizar"
        Me.B_Analizar.Size = New System.Drawing.Size(95, 46)
        Me.B_Analizar.TabIndex = 15
        Me.B_Analizar.Text = "Analizar Actualizacion"
        Me.B_Analizar.UseVisualStyleBackColor = True
        '
        'B_Bajar
        '
        Me.B_Bajar.Enabled = False
        Me.B_Bajar.Location = New System.Drawing.Point(567, 140)
        Me.B_Bajar.Name = "B_Bajar"
        Me.B_Bajar.Size = New System.Drawing.Size(95, 46)
        Me.B_Bajar.TabIndex = 16
        Me.B_Bajar.Text = "Descargar"
        Me.B_Bajar.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.B_Bajar.UseVisualStyleBackColor = True
        '
        'B_Subir
        '
        Me.B_Subir.Enabled = False
        Me.B_Subir.Location = New System.Drawing.Point(567, 187)
        Me.B_Subir.Name = "B_Subir"
        Me.B_Subir.Size = New System.Drawing.Size(95, 46)
        Me.B_Subir.TabIndex = 17
        Me.B_Subir.Text = "Subir al Servidor"
        Me.B_Subir.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.B_Subir.UseVisualStyleBackColor = True
        '
        'B_Ejecutar_SQL
        '
        Me.B_Ejecutar_SQL.Enabled = False
        Me.B_Ejecutar_SQL.Location = New System.Drawing.Point(567, 234)
        Me.B_Ejecutar_SQL.Name = "B_Ejecutar_SQL"
        Me.B_Ejecutar_SQL.Size = New System.Drawing.Size(95, 46)
        Me.B_Ejecutar_SQL.TabIndex = 18
        Me.B_Ejecutar_SQL.Text = "Ejecutar SQL"
        Me.B_Ejecutar_SQL.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.B_Ejecutar_SQL.UseVisualStyleBackColor = True
        '
        'Texto_Licenciado_a
        '
        Me.Texto_Licenciado_a.Font = New System.Drawing.Font("Tahoma", 22.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Texto_Licenciado_a.ForeColor = System.Drawing.Color.DarkGreen
        Me.Texto_Licenciado_a.Location = New System.Drawing.Point(5, 3)
        Me.Texto_Licenciado_a.Name = "Texto_Licenciado_a"
        Me.Texto_Licenciado_a.Size = New System.Drawing.Size(653, 38)
        Me.Texto_Licenciado_a.TabIndex = 2
        Me.Texto_Licenciado_a.Text = "..."
        Me.Texto_Licenciado_a.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Texto_Numero_Licencia
        '
        Me.Texto_Numero_Licencia.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Texto_Numero_Licencia.ForeColor = System.Drawing.Color.DarkGreen
        Me.Texto_Numero_Licencia.Location = New System.Drawing.Point(4, 43)
        Me.Texto_Numero_Licencia.Name = "Texto_Numero_Licencia"
        Me.Texto_Numero_Licencia.Size = New System.Drawing.Size(252, 27)
        Me.Texto_Numero_Licencia.TabIndex = 19
        Me.Texto_Numero_Licencia.Text = "..."
        Me.Texto_Numero_Licencia.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Texto_Version
        '
        Me.Texto_Version.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Texto_Version.ForeColor = System.Drawing.Color.DarkGreen
        Me.Texto_Version.Location = New System.Drawing.Point(408, 43)
        Me.Texto_Version.Name = "Texto_Version"
        Me.Texto_Version.Size = New System.Drawing.Size(252, 27)
        Me.Texto_Version.TabIndex = 20
        Me.Texto_Version.Text = "..."
        Me.Texto_Version.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Texto_Barra
        '
        Me.Texto_Barra.Location = New System.Drawing.Point(9, 350)
        Me.Texto_Barra.Name = "Texto_Barra"
        Me.Texto_Barra.Size = New System.Drawing.Size(648, 19)
        Me.Texto_Barra.TabIndex = 21
        Me.Texto_Barra.Text = "..."
        Me.Texto_Barra.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'B_Salir
        '
        Me.B_Salir.Location = New System.Drawing.Point(568, 295)
        Me.B_Salir.Name = "B_Salir"
        Me.B_Salir.Size = New System.Drawing.Size(95, 46)
        Me.B_Salir.TabIndex = 22
        Me.B_Salir.Text = "Salir"
        Me.B_Salir.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.B_Salir.UseVisualStyleBackColor = True
        '
        'Mensaje
        '
        Me.Mensaje.Font = New System.Drawing.Font("Tahoma", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Mensaje.Location = New System.Drawing.Point(58, 134)
        Me.Mensaje.Name = "Mensaje"
        Me.Mensaje.Size = New System.Drawing.Size(454, 130)
        Me.Mensaje.TabIndex = 23
        Me.Mensaje.Text = "Su Software se Encuentra Actualizado"
        Me.Mensaje.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Mensaje.Visible = False
        '
        'Grid1
        '
        Me.Grid1.AllowUserToAddRows = False
        Me.Grid1.AllowUserToDeleteRows = False
        Me.Grid1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Grid1.DefaultCellStyle = DataGridViewCellStyle1
        Me.Grid1.Location = New System.Drawing.Point(3, 83)
        Me.Grid1.MultiSelect = False
        Me.Grid1.Name = "Grid1"
        Me.Grid1.ReadOnly = True
        Me.Grid1.RowHeadersVisible = False
        Me.Grid1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Grid1.Size = New System.Drawing.Size(559, 254)
        Me.Grid1.TabIndex = 24
        '
        'Principal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(666, 395)
        Me.Controls.Add(Me.Mensaje)
        Me.Controls.Add(Me.Grid1)
        Me.Controls.Add(Me.B_Salir)
        Me.Controls.Add(Me.Texto_Barra)
        Me.Controls.Add(Me.Texto_Version)
        Me.Controls.Add(Me.Texto_Numero_Licencia)
        Me.Controls.Add(Me.B_Ejecutar_SQL)
        Me.Controls.Add(Me.B_Subir)
        Me.Controls.Add(Me.B_Bajar)
        Me.Controls.Add(Me.B_Analizar)
        Me.Controls.Add(Me.Barra)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Texto_Licenciado_a)
        Me.Controls.Add(Me.PictureBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Principal"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Fx Update Ver. 6.0 / 2017"
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Barra As System.Windows.Forms.ProgressBar
    Friend WithEvents Images As System.Windows.Forms.ImageList
    Friend WithEvents B_Analizar As System.Windows.Forms.Button
    Friend WithEvents B_Bajar As System.Windows.Forms.Button
    Friend WithEvents B_Subir As System.Windows.Forms.Button
    Friend WithEvents B_Ejecutar_SQL As System.Windows.Forms.Button
    Friend WithEvents Texto_Licenciado_a As System.Windows.Forms.Label
    Friend WithEvents Texto_Numero_Licencia As System.Windows.Forms.Label
    Friend WithEvents Texto_Version As System.Windows.Forms.Label
    Friend WithEvents Texto_Barra As System.Windows.Forms.Label
    Friend WithEvents B_Salir As System.Windows.Forms.Button
    Friend WithEvents Mensaje As System.Windows.Forms.Label
    Friend WithEvents Grid1 As System.Windows.Forms.DataGridView

End Class
