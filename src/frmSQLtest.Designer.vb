<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSQLtest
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
    Private mainMenu1 As System.Windows.Forms.MainMenu

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSQLtest))
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuUtil = New System.Windows.Forms.MenuItem
        Me.mnuActLec = New System.Windows.Forms.MenuItem
        Me.mnuServCh = New System.Windows.Forms.MenuItem
        Me.imagen1 = New System.Windows.Forms.PictureBox
        Me.lblBD = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblAutor = New System.Windows.Forms.Label
        Me.lblISBN = New System.Windows.Forms.Label
        Me.lblCodigo = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblTitulo = New System.Windows.Forms.Label
        Me.txtDesc = New System.Windows.Forms.TextBox
        Me.lblPrecio = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.lblCom = New System.Windows.Forms.Label
        Me.pctNoBD = New System.Windows.Forms.PictureBox
        Me.pctBd = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.mnuUtil)
        '
        'mnuUtil
        '
        Me.mnuUtil.MenuItems.Add(Me.mnuActLec)
        Me.mnuUtil.MenuItems.Add(Me.mnuServCh)
        Me.mnuUtil.Text = "Utilidades"
        '
        'mnuActLec
        '
        Me.mnuActLec.Text = "Activar Lector"
        '
        'mnuServCh
        '
        Me.mnuServCh.Text = "Cambiar Servidor"
        '
        'imagen1
        '
        Me.imagen1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.imagen1.Location = New System.Drawing.Point(35, 57)
        Me.imagen1.Name = "imagen1"
        Me.imagen1.Size = New System.Drawing.Size(200, 200)
        '
        'lblBD
        '
        Me.lblBD.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Italic)
        Me.lblBD.Location = New System.Drawing.Point(109, 268)
        Me.lblBD.Name = "lblBD"
        Me.lblBD.Size = New System.Drawing.Size(126, 17)
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(273, 270)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(99, 16)
        Me.Label1.Text = "Código interno:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(273, 123)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(81, 15)
        Me.Label2.Text = "Descripción:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(273, 97)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(49, 15)
        Me.Label3.Text = "ISBN:"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.Label4.Location = New System.Drawing.Point(273, 77)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(49, 15)
        Me.Label4.Text = "Autor:"
        '
        'lblAutor
        '
        Me.lblAutor.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblAutor.Location = New System.Drawing.Point(322, 77)
        Me.lblAutor.Name = "lblAutor"
        Me.lblAutor.Size = New System.Drawing.Size(160, 15)
        Me.lblAutor.Text = "-"
        '
        'lblISBN
        '
        Me.lblISBN.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblISBN.Location = New System.Drawing.Point(322, 97)
        Me.lblISBN.Name = "lblISBN"
        Me.lblISBN.Size = New System.Drawing.Size(160, 15)
        Me.lblISBN.Text = "-"
        '
        'lblCodigo
        '
        Me.lblCodigo.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblCodigo.Location = New System.Drawing.Point(371, 270)
        Me.lblCodigo.Name = "lblCodigo"
        Me.lblCodigo.Size = New System.Drawing.Size(111, 15)
        Me.lblCodigo.Text = "-"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(273, 57)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(49, 15)
        Me.Label5.Text = "Título:"
        '
        'lblTitulo
        '
        Me.lblTitulo.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblTitulo.Location = New System.Drawing.Point(322, 57)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(160, 15)
        Me.lblTitulo.Text = "-"
        '
        'txtDesc
        '
        Me.txtDesc.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtDesc.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDesc.Location = New System.Drawing.Point(273, 141)
        Me.txtDesc.Multiline = True
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDesc.Size = New System.Drawing.Size(209, 116)
        Me.txtDesc.TabIndex = 35
        Me.txtDesc.Text = "-"
        '
        'lblPrecio
        '
        Me.lblPrecio.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblPrecio.Location = New System.Drawing.Point(371, 295)
        Me.lblPrecio.Name = "lblPrecio"
        Me.lblPrecio.Size = New System.Drawing.Size(111, 15)
        Me.lblPrecio.Text = "-"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(273, 293)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(73, 17)
        Me.Label6.Text = "Precio:"
        '
        'lblCom
        '
        Me.lblCom.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Italic)
        Me.lblCom.Location = New System.Drawing.Point(109, 287)
        Me.lblCom.Name = "lblCom"
        Me.lblCom.Size = New System.Drawing.Size(126, 23)
        Me.lblCom.Text = "Lector desactivado"
        '
        'pctNoBD
        '
        Me.pctNoBD.Image = CType(resources.GetObject("pctNoBD.Image"), System.Drawing.Image)
        Me.pctNoBD.Location = New System.Drawing.Point(33, 268)
        Me.pctNoBD.Name = "pctNoBD"
        Me.pctNoBD.Size = New System.Drawing.Size(37, 37)
        Me.pctNoBD.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pctNoBD.Visible = False
        '
        'pctBd
        '
        Me.pctBd.Image = CType(resources.GetObject("pctBd.Image"), System.Drawing.Image)
        Me.pctBd.Location = New System.Drawing.Point(33, 268)
        Me.pctBd.Name = "pctBd"
        Me.pctBd.Size = New System.Drawing.Size(37, 37)
        Me.pctBd.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pctBd.Visible = False
        '
        'frmSQLtest
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(514, 330)
        Me.Controls.Add(Me.lblCom)
        Me.Controls.Add(Me.lblBD)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lblPrecio)
        Me.Controls.Add(Me.lblTitulo)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblCodigo)
        Me.Controls.Add(Me.lblISBN)
        Me.Controls.Add(Me.lblAutor)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.imagen1)
        Me.Controls.Add(Me.txtDesc)
        Me.Controls.Add(Me.pctBd)
        Me.Controls.Add(Me.pctNoBD)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.mainMenu1
        Me.Name = "frmSQLtest"
        Me.Text = "SQL test"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents imagen1 As System.Windows.Forms.PictureBox
    Friend WithEvents mnuUtil As System.Windows.Forms.MenuItem
    Friend WithEvents mnuActLec As System.Windows.Forms.MenuItem
    Friend WithEvents lblBD As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblAutor As System.Windows.Forms.Label
    Friend WithEvents lblISBN As System.Windows.Forms.Label
    Friend WithEvents lblCodigo As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblTitulo As System.Windows.Forms.Label
    Friend WithEvents txtDesc As System.Windows.Forms.TextBox
    Friend WithEvents lblPrecio As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblCom As System.Windows.Forms.Label
    Friend WithEvents mnuServCh As System.Windows.Forms.MenuItem
    Friend WithEvents pctNoBD As System.Windows.Forms.PictureBox
    Friend WithEvents pctBd As System.Windows.Forms.PictureBox

End Class
