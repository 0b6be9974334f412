<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_Start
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(F_Start))
        Me.btnSchliessen = New System.Windows.Forms.Button()
        Me.btnSpeichern = New System.Windows.Forms.Button()
        Me.flbVorlagen = New System.Windows.Forms.OpenFileDialog()
        Me.btnParamInfo = New System.Windows.Forms.Button()
        Me.grpBoxBeleg = New System.Windows.Forms.GroupBox()
        Me.lnkb2brouter = New System.Windows.Forms.LinkLabel()
        Me.lnkPDF24 = New System.Windows.Forms.LinkLabel()
        Me.txtInfo = New System.Windows.Forms.TextBox()
        Me.lbStatus = New System.Windows.Forms.Label()
        Me.grpBoxBeleg.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnSchliessen
        '
        Me.btnSchliessen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSchliessen.Location = New System.Drawing.Point(416, 232)
        Me.btnSchliessen.Name = "btnSchliessen"
        Me.btnSchliessen.Size = New System.Drawing.Size(111, 23)
        Me.btnSchliessen.TabIndex = 7
        Me.btnSchliessen.Text = "Schließen"
        Me.btnSchliessen.UseVisualStyleBackColor = True
        '
        'btnSpeichern
        '
        Me.btnSpeichern.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSpeichern.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSpeichern.Location = New System.Drawing.Point(299, 232)
        Me.btnSpeichern.Name = "btnSpeichern"
        Me.btnSpeichern.Size = New System.Drawing.Size(111, 23)
        Me.btnSpeichern.TabIndex = 6
        Me.btnSpeichern.Text = "Speichern..."
        Me.btnSpeichern.UseVisualStyleBackColor = True
        '
        'flbVorlagen
        '
        Me.flbVorlagen.FileName = "Vorlagen"
        '
        'btnParamInfo
        '
        Me.btnParamInfo.Location = New System.Drawing.Point(12, 232)
        Me.btnParamInfo.Name = "btnParamInfo"
        Me.btnParamInfo.Size = New System.Drawing.Size(15, 22)
        Me.btnParamInfo.TabIndex = 29
        Me.btnParamInfo.Text = "?"
        Me.btnParamInfo.UseVisualStyleBackColor = True
        '
        'grpBoxBeleg
        '
        Me.grpBoxBeleg.Controls.Add(Me.lnkb2brouter)
        Me.grpBoxBeleg.Controls.Add(Me.lnkPDF24)
        Me.grpBoxBeleg.Controls.Add(Me.txtInfo)
        Me.grpBoxBeleg.Controls.Add(Me.lbStatus)
        Me.grpBoxBeleg.Location = New System.Drawing.Point(6, 12)
        Me.grpBoxBeleg.Name = "grpBoxBeleg"
        Me.grpBoxBeleg.Size = New System.Drawing.Size(521, 217)
        Me.grpBoxBeleg.TabIndex = 30
        Me.grpBoxBeleg.TabStop = False
        Me.grpBoxBeleg.Text = "Export Staus"
        '
        'lnkb2brouter
        '
        Me.lnkb2brouter.AutoSize = True
        Me.lnkb2brouter.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.lnkb2brouter.Location = New System.Drawing.Point(6, 133)
        Me.lnkb2brouter.Name = "lnkb2brouter"
        Me.lnkb2brouter.Size = New System.Drawing.Size(253, 13)
        Me.lnkb2brouter.TabIndex = 9
        Me.lnkb2brouter.TabStop = True
        Me.lnkb2brouter.Text = "https://www.b2brouter.net/de/xrechnung-validator/"
        '
        'lnkPDF24
        '
        Me.lnkPDF24.AutoSize = True
        Me.lnkPDF24.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.lnkPDF24.Location = New System.Drawing.Point(6, 110)
        Me.lnkPDF24.Name = "lnkPDF24"
        Me.lnkPDF24.Size = New System.Drawing.Size(288, 13)
        Me.lnkPDF24.TabIndex = 8
        Me.lnkPDF24.TabStop = True
        Me.lnkPDF24.Text = "https://tools.pdf24.org/de/elektronische-rechnung-erstellen"
        '
        'txtInfo
        '
        Me.txtInfo.Enabled = False
        Me.txtInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInfo.Location = New System.Drawing.Point(6, 19)
        Me.txtInfo.Multiline = True
        Me.txtInfo.Name = "txtInfo"
        Me.txtInfo.Size = New System.Drawing.Size(509, 88)
        Me.txtInfo.TabIndex = 7
        Me.txtInfo.Text = "Achtung!" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "WinforstPro32 ist " &
    "in den MWST und Artikel Einstellungen sehr flexibel." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Um die Plausibilität der generie" &
    "rten X-Rechnung zu prüfen, verwenden Sie bitte einen der unten angeführten Links."
        '
        'lbStatus
        '
        Me.lbStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbStatus.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lbStatus.Location = New System.Drawing.Point(3, 157)
        Me.lbStatus.Name = "lbStatus"
        Me.lbStatus.Size = New System.Drawing.Size(512, 57)
        Me.lbStatus.TabIndex = 6
        Me.lbStatus.Text = "Info..."
        '
        'F_Start
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(539, 260)
        Me.Controls.Add(Me.grpBoxBeleg)
        Me.Controls.Add(Me.btnParamInfo)
        Me.Controls.Add(Me.btnSpeichern)
        Me.Controls.Add(Me.btnSchliessen)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "F_Start"
        Me.Text = "WFP32 X-Rechnung Export"
        Me.grpBoxBeleg.ResumeLayout(False)
        Me.grpBoxBeleg.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnSchliessen As Button
    Friend WithEvents btnSpeichern As Button
    Friend WithEvents flbVorlagen As OpenFileDialog
    Friend WithEvents btnParamInfo As System.Windows.Forms.Button
    Friend WithEvents grpBoxBeleg As GroupBox
    Friend WithEvents lbStatus As Label
    Friend WithEvents txtInfo As TextBox
    Friend WithEvents lnkb2brouter As LinkLabel
    Friend WithEvents lnkPDF24 As LinkLabel
End Class
