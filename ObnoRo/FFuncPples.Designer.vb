<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FFuncPples
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FFuncPples))
        UltraFormattedTextEditor1 = New Infragistics.Win.FormattedLinkLabel.UltraFormattedTextEditor()
        SuspendLayout()
        ' 
        ' UltraFormattedTextEditor1
        ' 
        Appearance1.FontData.BoldAsString = "False"
        Appearance1.FontData.ItalicAsString = "False"
        Appearance1.FontData.Name = "Microsoft Sans Serif"
        Appearance1.FontData.SizeInPoints = 8.25F
        Appearance1.FontData.StrikeoutAsString = "False"
        Appearance1.FontData.UnderlineAsString = "False"
        Appearance1.TextVAlignAsString = "Top"
        UltraFormattedTextEditor1.Appearance = Appearance1
        UltraFormattedTextEditor1.Dock = DockStyle.Fill
        UltraFormattedTextEditor1.Location = New Point(0, 0)
        UltraFormattedTextEditor1.Name = "UltraFormattedTextEditor1"
        UltraFormattedTextEditor1.Size = New Size(660, 273)
        UltraFormattedTextEditor1.TabIndex = 1
        UltraFormattedTextEditor1.UseAppStyling = False
        UltraFormattedTextEditor1.Value = resources.GetString("UltraFormattedTextEditor1.Value")
        ' 
        ' FFuncPples
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.FromArgb(CByte(216), CByte(232), CByte(255))
        ClientSize = New Size(660, 273)
        Controls.Add(UltraFormattedTextEditor1)
        FormBorderStyle = FormBorderStyle.SizableToolWindow
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        MaximizeBox = False
        MinimizeBox = False
        Name = "FFuncPples"
        StartPosition = FormStartPosition.CenterParent
        Text = "Functioning Principles"
        ResumeLayout(False)
    End Sub

    Friend WithEvents UltraFormattedTextEditor1 As Infragistics.Win.FormattedLinkLabel.UltraFormattedTextEditor
End Class
