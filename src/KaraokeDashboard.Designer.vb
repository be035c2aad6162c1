<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class KaraokeDashboard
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
        Me.SongList = New System.Windows.Forms.ListBox()
        Me.SetSongListDir = New System.Windows.Forms.Button()
        Me.CoverPicture = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.HighScoresList = New System.Windows.Forms.ListBox()
        Me.PlaySongButton = New System.Windows.Forms.Button()
        Me.SongsFilter = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.CoverPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SongList
        '
        Me.SongList.FormattingEnabled = True
        Me.SongList.IntegralHeight = False
        Me.SongList.Location = New System.Drawing.Point(7, 33)
        Me.SongList.Name = "SongList"
        Me.SongList.Size = New System.Drawing.Size(197, 199)
        Me.SongList.Sorted = True
        Me.SongList.TabIndex = 0
        '
        'SetSongListDir
        '
        Me.SetSongListDir.BackColor = System.Drawing.Color.LightSkyBlue
        Me.SetSongListDir.Location = New System.Drawing.Point(7, 236)
        Me.SetSongListDir.Name = "SetSongListDir"
        Me.SetSongListDir.Size = New System.Drawing.Size(197, 33)
        Me.SetSongListDir.TabIndex = 1
        Me.SetSongListDir.TabStop = False
        Me.SetSongListDir.Text = "Import Songs from Directory"
        Me.SetSongListDir.UseVisualStyleBackColor = False
        '
        'CoverPicture
        '
        Me.CoverPicture.BackColor = System.Drawing.Color.Black
        Me.CoverPicture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CoverPicture.Location = New System.Drawing.Point(210, 7)
        Me.CoverPicture.Name = "CoverPicture"
        Me.CoverPicture.Size = New System.Drawing.Size(106, 106)
        Me.CoverPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.CoverPicture.TabIndex = 2
        Me.CoverPicture.TabStop = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Navy
        Me.Label2.ForeColor = System.Drawing.Color.Aqua
        Me.Label2.Location = New System.Drawing.Point(210, 129)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(106, 18)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "High Scores:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'HighScoresList
        '
        Me.HighScoresList.FormattingEnabled = True
        Me.HighScoresList.IntegralHeight = False
        Me.HighScoresList.Location = New System.Drawing.Point(210, 150)
        Me.HighScoresList.Name = "HighScoresList"
        Me.HighScoresList.Size = New System.Drawing.Size(106, 82)
        Me.HighScoresList.TabIndex = 6
        Me.HighScoresList.TabStop = False
        '
        'PlaySongButton
        '
        Me.PlaySongButton.BackColor = System.Drawing.Color.LightSkyBlue
        Me.PlaySongButton.Location = New System.Drawing.Point(210, 236)
        Me.PlaySongButton.Name = "PlaySongButton"
        Me.PlaySongButton.Size = New System.Drawing.Size(106, 33)
        Me.PlaySongButton.TabIndex = 7
        Me.PlaySongButton.TabStop = False
        Me.PlaySongButton.Text = "SING"
        Me.PlaySongButton.UseVisualStyleBackColor = False
        '
        'SongsFilter
        '
        Me.SongsFilter.Location = New System.Drawing.Point(51, 7)
        Me.SongsFilter.Name = "SongsFilter"
        Me.SongsFilter.Size = New System.Drawing.Size(153, 20)
        Me.SongsFilter.TabIndex = 10
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Navy
        Me.Label1.ForeColor = System.Drawing.Color.Aqua
        Me.Label1.Location = New System.Drawing.Point(4, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 20)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Filter:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'KaraokeDashboard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Navy
        Me.ClientSize = New System.Drawing.Size(320, 276)
        Me.Controls.Add(Me.SetSongListDir)
        Me.Controls.Add(Me.SongsFilter)
        Me.Controls.Add(Me.SongList)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PlaySongButton)
        Me.Controls.Add(Me.HighScoresList)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CoverPicture)
        Me.Name = "KaraokeDashboard"
        Me.ShowInTaskbar = False
        Me.Text = "Karaoke Dashboard"
        CType(Me.CoverPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SongList As System.Windows.Forms.ListBox
    Friend WithEvents SetSongListDir As System.Windows.Forms.Button
    Friend WithEvents CoverPicture As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents HighScoresList As System.Windows.Forms.ListBox
    Friend WithEvents PlaySongButton As System.Windows.Forms.Button
    Friend WithEvents SongsFilter As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
