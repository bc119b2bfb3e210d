<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmREB
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblDatenArt = New System.Windows.Forms.Label()
        Me.txtDatenArt = New System.Windows.Forms.TextBox()
        Me.lblKWX = New System.Windows.Forms.Label()
        Me.txtKWXWert = New System.Windows.Forms.TextBox()
        Me.lblKWY = New System.Windows.Forms.Label()
        Me.txtKWYWert = New System.Windows.Forms.TextBox()
        Me.lblKWZ = New System.Windows.Forms.Label()
        Me.txtKWZWert = New System.Windows.Forms.TextBox()
        Me.lblKWF = New System.Windows.Forms.Label()
        Me.txtKWFWert = New System.Windows.Forms.TextBox()
        Me.lblKOAY = New System.Windows.Forms.Label()
        Me.txtKOAYWert = New System.Windows.Forms.TextBox()
        Me.lblKWRW = New System.Windows.Forms.Label()
        Me.txtKWRWWert = New System.Windows.Forms.TextBox()
        Me.lblD = New System.Windows.Forms.Label()
        Me.txtDWert = New System.Windows.Forms.TextBox()
        Me.btnDatenbank = New System.Windows.Forms.Button()
        Me.btnVB21003 = New System.Windows.Forms.Button()
        Me.btnVB21033 = New System.Windows.Forms.Button()
        Me.lblDatenbank = New System.Windows.Forms.Label()
        Me.lblPos = New System.Windows.Forms.Label()
        Me.pbPos = New System.Windows.Forms.ProgressBar()
        Me.lblStation = New System.Windows.Forms.Label()
        Me.pbStat = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'lblDatenArt
        '
        Me.lblDatenArt.AutoSize = True
        Me.lblDatenArt.Location = New System.Drawing.Point(12, 15)
        Me.lblDatenArt.Name = "lblDatenArt"
        Me.lblDatenArt.TabIndex = 0
        Me.lblDatenArt.Text = "Datenart:"
        '
        'txtDatenArt
        '
        Me.txtDatenArt.Location = New System.Drawing.Point(130, 12)
        Me.txtDatenArt.Name = "txtDatenArt"
        Me.txtDatenArt.Size = New System.Drawing.Size(100, 20)
        Me.txtDatenArt.TabIndex = 1
        '
        'lblKWX
        '
        Me.lblKWX.AutoSize = True
        Me.lblKWX.Location = New System.Drawing.Point(12, 41)
        Me.lblKWX.Name = "lblKWX"
        Me.lblKWX.TabIndex = 2
        Me.lblKWX.Text = "Kontrollwert X:"
        '
        'txtKWXWert
        '
        Me.txtKWXWert.Location = New System.Drawing.Point(130, 38)
        Me.txtKWXWert.Name = "txtKWXWert"
        Me.txtKWXWert.Size = New System.Drawing.Size(100, 20)
        Me.txtKWXWert.TabIndex = 3
        Me.txtKWXWert.Text = "0"
        '
        'lblKWY
        '
        Me.lblKWY.AutoSize = True
        Me.lblKWY.Location = New System.Drawing.Point(12, 67)
        Me.lblKWY.Name = "lblKWY"
        Me.lblKWY.TabIndex = 4
        Me.lblKWY.Text = "Kontrollwert Y:"
        '
        'txtKWYWert
        '
        Me.txtKWYWert.Location = New System.Drawing.Point(130, 64)
        Me.txtKWYWert.Name = "txtKWYWert"
        Me.txtKWYWert.Size = New System.Drawing.Size(100, 20)
        Me.txtKWYWert.TabIndex = 5
        Me.txtKWYWert.Text = "0"
        '
        'lblKWZ
        '
        Me.lblKWZ.AutoSize = True
        Me.lblKWZ.Location = New System.Drawing.Point(12, 93)
        Me.lblKWZ.Name = "lblKWZ"
        Me.lblKWZ.TabIndex = 6
        Me.lblKWZ.Text = "Kontrollwert Z:"
        '
        'txtKWZWert
        '
        Me.txtKWZWert.Location = New System.Drawing.Point(130, 90)
        Me.txtKWZWert.Name = "txtKWZWert"
        Me.txtKWZWert.Size = New System.Drawing.Size(100, 20)
        Me.txtKWZWert.TabIndex = 7
        Me.txtKWZWert.Text = "0"
        '
        'lblKWF
        '
        Me.lblKWF.AutoSize = True
        Me.lblKWF.Location = New System.Drawing.Point(12, 119)
        Me.lblKWF.Name = "lblKWF"
        Me.lblKWF.TabIndex = 8
        Me.lblKWF.Text = "Kontrollwert F:"
        '
        'txtKWFWert
        '
        Me.txtKWFWert.Location = New System.Drawing.Point(130, 116)
        Me.txtKWFWert.Name = "txtKWFWert"
        Me.txtKWFWert.Size = New System.Drawing.Size(100, 20)
        Me.txtKWFWert.TabIndex = 9
        Me.txtKWFWert.Text = "0"
        '
        'lblKOAY
        '
        Me.lblKOAY.AutoSize = True
        Me.lblKOAY.Location = New System.Drawing.Point(12, 145)
        Me.lblKOAY.Name = "lblKOAY"
        Me.lblKOAY.TabIndex = 10
        Me.lblKOAY.Text = "KOA Y-Wert:"
        '
        'txtKOAYWert
        '
        Me.txtKOAYWert.Location = New System.Drawing.Point(130, 142)
        Me.txtKOAYWert.Name = "txtKOAYWert"
        Me.txtKOAYWert.Size = New System.Drawing.Size(100, 20)
        Me.txtKOAYWert.TabIndex = 11
        Me.txtKOAYWert.Text = "0"
        '
        'lblKWRW
        '
        Me.lblKWRW.AutoSize = True
        Me.lblKWRW.Location = New System.Drawing.Point(12, 171)
        Me.lblKWRW.Name = "lblKWRW"
        Me.lblKWRW.TabIndex = 12
        Me.lblKWRW.Text = "Kontrollwert RW:"
        '
        'txtKWRWWert
        '
        Me.txtKWRWWert.Location = New System.Drawing.Point(130, 168)
        Me.txtKWRWWert.Name = "txtKWRWWert"
        Me.txtKWRWWert.Size = New System.Drawing.Size(100, 20)
        Me.txtKWRWWert.TabIndex = 13
        Me.txtKWRWWert.Text = "0"
        '
        'lblD
        '
        Me.lblD.AutoSize = True
        Me.lblD.Location = New System.Drawing.Point(12, 197)
        Me.lblD.Name = "lblD"
        Me.lblD.TabIndex = 14
        Me.lblD.Text = "D-Wert:"
        '
        'txtDWert
        '
        Me.txtDWert.Location = New System.Drawing.Point(130, 194)
        Me.txtDWert.Name = "txtDWert"
        Me.txtDWert.Size = New System.Drawing.Size(100, 20)
        Me.txtDWert.TabIndex = 15
        Me.txtDWert.Text = "0"
        '
        'btnDatenbank
        '
        Me.btnDatenbank.Location = New System.Drawing.Point(260, 10)
        Me.btnDatenbank.Name = "btnDatenbank"
        Me.btnDatenbank.Size = New System.Drawing.Size(160, 24)
        Me.btnDatenbank.TabIndex = 16
        Me.btnDatenbank.Text = "Datenbank öffnen..."
        Me.btnDatenbank.UseVisualStyleBackColor = True
        '
        'btnVB21003
        '
        Me.btnVB21003.Enabled = False
        Me.btnVB21003.Location = New System.Drawing.Point(260, 40)
        Me.btnVB21003.Name = "btnVB21003"
        Me.btnVB21003.Size = New System.Drawing.Size(160, 24)
        Me.btnVB21003.TabIndex = 17
        Me.btnVB21003.Text = "VB 21.003 schreiben..."
        Me.btnVB21003.UseVisualStyleBackColor = True
        '
        'btnVB21033
        '
        Me.btnVB21033.Enabled = False
        Me.btnVB21033.Location = New System.Drawing.Point(260, 70)
        Me.btnVB21033.Name = "btnVB21033"
        Me.btnVB21033.Size = New System.Drawing.Size(160, 24)
        Me.btnVB21033.TabIndex = 18
        Me.btnVB21033.Text = "VB 21.033 schreiben..."
        Me.btnVB21033.UseVisualStyleBackColor = True
        '
        'lblDatenbank
        '
        Me.lblDatenbank.AutoSize = True
        Me.lblDatenbank.Location = New System.Drawing.Point(12, 222)
        Me.lblDatenbank.Name = "lblDatenbank"
        Me.lblDatenbank.TabIndex = 19
        Me.lblDatenbank.Text = "Keine Datenbank geöffnet"
        '
        'lblPos
        '
        Me.lblPos.AutoSize = True
        Me.lblPos.Location = New System.Drawing.Point(12, 248)
        Me.lblPos.Name = "lblPos"
        Me.lblPos.TabIndex = 20
        Me.lblPos.Visible = False
        '
        'pbPos
        '
        Me.pbPos.Location = New System.Drawing.Point(12, 266)
        Me.pbPos.Name = "pbPos"
        Me.pbPos.Size = New System.Drawing.Size(410, 18)
        Me.pbPos.TabIndex = 21
        Me.pbPos.Visible = False
        '
        'lblStation
        '
        Me.lblStation.AutoSize = True
        Me.lblStation.Location = New System.Drawing.Point(12, 292)
        Me.lblStation.Name = "lblStation"
        Me.lblStation.TabIndex = 22
        Me.lblStation.Visible = False
        '
        'pbStat
        '
        Me.pbStat.Location = New System.Drawing.Point(12, 310)
        Me.pbStat.Name = "pbStat"
        Me.pbStat.Size = New System.Drawing.Size(410, 18)
        Me.pbStat.TabIndex = 23
        Me.pbStat.Visible = False
        '
        'frmREB
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(434, 344)
        Me.Controls.Add(Me.lblDatenArt)
        Me.Controls.Add(Me.txtDatenArt)
        Me.Controls.Add(Me.lblKWX)
        Me.Controls.Add(Me.txtKWXWert)
        Me.Controls.Add(Me.lblKWY)
        Me.Controls.Add(Me.txtKWYWert)
        Me.Controls.Add(Me.lblKWZ)
        Me.Controls.Add(Me.txtKWZWert)
        Me.Controls.Add(Me.lblKWF)
        Me.Controls.Add(Me.txtKWFWert)
        Me.Controls.Add(Me.lblKOAY)
        Me.Controls.Add(Me.txtKOAYWert)
        Me.Controls.Add(Me.lblKWRW)
        Me.Controls.Add(Me.txtKWRWWert)
        Me.Controls.Add(Me.lblD)
        Me.Controls.Add(Me.txtDWert)
        Me.Controls.Add(Me.btnDatenbank)
        Me.Controls.Add(Me.btnVB21003)
        Me.Controls.Add(Me.btnVB21033)
        Me.Controls.Add(Me.lblDatenbank)
        Me.Controls.Add(Me.lblPos)
        Me.Controls.Add(Me.pbPos)
        Me.Controls.Add(Me.lblStation)
        Me.Controls.Add(Me.pbStat)
        Me.Name = "frmREB"
        Me.Text = "REB VB 21.003 / VB 21.033"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDatenArt As System.Windows.Forms.Label
    Friend WithEvents txtDatenArt As System.Windows.Forms.TextBox
    Friend WithEvents lblKWX As System.Windows.Forms.Label
    Friend WithEvents txtKWXWert As System.Windows.Forms.TextBox
    Friend WithEvents lblKWY As System.Windows.Forms.Label
    Friend WithEvents txtKWYWert As System.Windows.Forms.TextBox
    Friend WithEvents lblKWZ As System.Windows.Forms.Label
    Friend WithEvents txtKWZWert As System.Windows.Forms.TextBox
    Friend WithEvents lblKWF As System.Windows.Forms.Label
    Friend WithEvents txtKWFWert As System.Windows.Forms.TextBox
    Friend WithEvents lblKOAY As System.Windows.Forms.Label
    Friend WithEvents txtKOAYWert As System.Windows.Forms.TextBox
    Friend WithEvents lblKWRW As System.Windows.Forms.Label
    Friend WithEvents txtKWRWWert As System.Windows.Forms.TextBox
    Friend WithEvents lblD As System.Windows.Forms.Label
    Friend WithEvents txtDWert As System.Windows.Forms.TextBox
    Friend WithEvents btnDatenbank As System.Windows.Forms.Button
    Friend WithEvents btnVB21003 As System.Windows.Forms.Button
    Friend WithEvents btnVB21033 As System.Windows.Forms.Button
    Friend WithEvents lblDatenbank As System.Windows.Forms.Label
    Friend WithEvents lblPos As System.Windows.Forms.Label
    Friend WithEvents pbPos As System.Windows.Forms.ProgressBar
    Friend WithEvents lblStation As System.Windows.Forms.Label
    Friend WithEvents pbStat As System.Windows.Forms.ProgressBar
End Class
