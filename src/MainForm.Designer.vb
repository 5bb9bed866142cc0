<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MainForm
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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ZipCodesLabel = New System.Windows.Forms.Label()
        Me.ZipCodes = New System.Windows.Forms.TextBox()
        Me.StateLabel = New System.Windows.Forms.Label()
        Me.State = New System.Windows.Forms.TextBox()
        Me.HiyaTokenLabel = New System.Windows.Forms.Label()
        Me.HiyaToken = New System.Windows.Forms.TextBox()
        Me.InstallationIdLabel = New System.Windows.Forms.Label()
        Me.InstallationId = New System.Windows.Forms.TextBox()
        Me.FindOwners = New System.Windows.Forms.Button()
        Me.FindPeople = New System.Windows.Forms.Button()
        Me.Results = New System.Windows.Forms.DataGridView()
        CType(Me.Results, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ZipCodesLabel
        '
        Me.ZipCodesLabel.Location = New System.Drawing.Point(12, 15)
        Me.ZipCodesLabel.Size = New System.Drawing.Size(100, 20)
        Me.ZipCodesLabel.Text = "Zip codes"
        '
        'ZipCodes
        '
        Me.ZipCodes.Location = New System.Drawing.Point(120, 12)
        Me.ZipCodes.Name = "ZipCodes"
        Me.ZipCodes.Size = New System.Drawing.Size(360, 20)
        '
        'StateLabel
        '
        Me.StateLabel.Location = New System.Drawing.Point(12, 41)
        Me.StateLabel.Size = New System.Drawing.Size(100, 20)
        Me.StateLabel.Text = "State"
        '
        'State
        '
        Me.State.Location = New System.Drawing.Point(120, 38)
        Me.State.Name = "State"
        Me.State.Size = New System.Drawing.Size(40, 20)
        '
        'HiyaTokenLabel
        '
        Me.HiyaTokenLabel.Location = New System.Drawing.Point(12, 67)
        Me.HiyaTokenLabel.Size = New System.Drawing.Size(100, 20)
        Me.HiyaTokenLabel.Text = "Hiya token"
        '
        'HiyaToken
        '
        Me.HiyaToken.Location = New System.Drawing.Point(120, 64)
        Me.HiyaToken.Name = "HiyaToken"
        Me.HiyaToken.Size = New System.Drawing.Size(360, 20)
        '
        'InstallationIdLabel
        '
        Me.InstallationIdLabel.Location = New System.Drawing.Point(12, 93)
        Me.InstallationIdLabel.Size = New System.Drawing.Size(100, 20)
        Me.InstallationIdLabel.Text = "Installation id"
        '
        'InstallationId
        '
        Me.InstallationId.Location = New System.Drawing.Point(120, 90)
        Me.InstallationId.Name = "InstallationId"
        Me.InstallationId.Size = New System.Drawing.Size(360, 20)
        '
        'FindOwners
        '
        Me.FindOwners.Location = New System.Drawing.Point(120, 118)
        Me.FindOwners.Size = New System.Drawing.Size(110, 25)
        Me.FindOwners.Text = "Find owners"
        '
        'FindPeople
        '
        Me.FindPeople.Location = New System.Drawing.Point(240, 118)
        Me.FindPeople.Size = New System.Drawing.Size(110, 25)
        Me.FindPeople.Text = "Find people"
        '
        'Results
        '
        Me.Results.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Results.Location = New System.Drawing.Point(12, 152)
        Me.Results.Size = New System.Drawing.Size(760, 300)
        '
        'MainForm
        '
        Me.ClientSize = New System.Drawing.Size(784, 464)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.ZipCodesLabel, Me.ZipCodes, Me.StateLabel, Me.State, Me.HiyaTokenLabel, Me.HiyaToken, Me.InstallationIdLabel, Me.InstallationId, Me.FindOwners, Me.FindPeople, Me.Results})
        Me.Text = "FinderBot"
        CType(Me.Results, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ZipCodesLabel As System.Windows.Forms.Label
    Friend WithEvents ZipCodes As System.Windows.Forms.TextBox
    Friend WithEvents StateLabel As System.Windows.Forms.Label
    Friend WithEvents State As System.Windows.Forms.TextBox
    Friend WithEvents HiyaTokenLabel As System.Windows.Forms.Label
    Friend WithEvents HiyaToken As System.Windows.Forms.TextBox
    Friend WithEvents InstallationIdLabel As System.Windows.Forms.Label
    Friend WithEvents InstallationId As System.Windows.Forms.TextBox
    Friend WithEvents FindOwners As System.Windows.Forms.Button
    Friend WithEvents FindPeople As System.Windows.Forms.Button
    Friend WithEvents Results As System.Windows.Forms.DataGridView
End Class
