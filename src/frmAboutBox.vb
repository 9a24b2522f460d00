''' <summary>
''' Help > About (modal; the menu disposes it after it closes): the program's name and version.
''' </summary>
Public Class frmAboutBox
    Inherits System.Windows.Forms.Form

    Private nameLabel As Label
    Private versionLabel As Label
    Private okButton As Button

    Public Sub New()

        ' The title and the large name label both use msgBoxTitle.
        Me.Text = "About " & frmGlobal.msgBoxTitle
        Me.Font = New Font("Arial", CSng(frmGlobal.fontSize9), FontStyle.Regular)
        ' A fixed border with no minimize, maximize or taskbar entry keeps it a plain modal
        ' dialog.
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        ' CenterParent places the dialog over its owner when it is shown with ShowDialog.
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(320, 130)

        nameLabel = New Label
        With nameLabel
            .AutoSize = True
            .Font = New Font("Arial", CSng(frmGlobal.fontSize12), FontStyle.Bold)
            .Text = frmGlobal.msgBoxTitle
            .Location = New Point(20, 20)
        End With
        Me.Controls.Add(nameLabel)

        versionLabel = New Label
        With versionLabel
            .AutoSize = True
            .Text = "Version " & frmGlobal.versionString
            .Location = New Point(20, 55)
        End With
        Me.Controls.Add(versionLabel)

        okButton = New Button
        With okButton
            .Text = "OK"
            ' Clicking a button with a DialogResult closes the modal form with that result.
            .DialogResult = DialogResult.OK
            ' Uses the button's default size and the ClientSize set above, so this must come after
            ' that assignment; the button sits 15 px in from the bottom-right corner.
            .Location = New Point(Me.ClientSize.Width - .Width - 15, Me.ClientSize.Height - .Height - 15)
        End With
        Me.Controls.Add(okButton)
        ' Enter and Escape both press OK, so either key closes the dialog with the OK result.
        Me.AcceptButton = okButton
        Me.CancelButton = okButton
    End Sub

End Class
