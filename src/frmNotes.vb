Public Class frmNotes
    Private windowNumber As Integer
    Private setupFlag As Boolean
    Private notesFont As Font
    ''' <summary>
    ''' Enter in this box commits the note as well as losing focus.
    ''' </summary>
    Private notesText As MyNotesBox = New MyNotesBox

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 45

        '-- Add a controls to the form.
        Me.Controls.Add(notesText)
        notesText.Visible = True

        AddHandler notesText.LostFocus, AddressOf notesTextLostFocus

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Matches windowNumber, the slot this form uses in saveWindow.
        windowWithFocus = 45
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        '----------------------------------------------------------
        'Note:  This routine is called before the frm_Resize event
        '----------------------------------------------------------
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        '-- Save new form size
        saveWindow(windowNumber).windowState = Me.WindowState

        '-- Check if we are just unloading the form or shutting down the program
        If overrideDisposeFlag = True Then
            ' Hidden rather than disposed so the same instance can be shown again by SetupWindow.
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()

        '--------------------------------------------------
        '-- Make this form visible without changing focus
        '--------------------------------------------------

        '-- Set saveWindow to open
        saveWindow(windowNumber).open = True

        '-- Set form size and show
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True
        ' While set, processEcuNotes does nothing, so filling the box cannot write to the unit.
        setupFlag = True
        SetupFrame()
        setupFlag = False
    End Sub

    Public Sub SaveFormPosition()
        'If minimized, don't save any value
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frmNotes_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        notesText.Width = Me.ClientSize.Width - 20
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        'save the window size if the form is re sized
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub SetupFrame()
        notesLabel.Text = "Enter ECU Notes (64 char max)"
        ' The stored note is padded with spaces to 64 characters, so it is trimmed for editing.
        notesText.Text = Trim(arrayData.infoString)
        If notesFont Is Nothing Then notesFont = New Font("Arial", fontSize8, FontStyle.Regular)
        notesLabel.Font = notesFont
        notesLabel.Location = New Point(10, 10)
        notesText.Font = notesFont
        notesText.Location = New Point(10, 30)
        notesText.Width = Me.ClientSize.Width - 20
    End Sub

    Public Sub processEcuNotes()
        Dim i As String
        Dim myTempString As String

        If Not setupFlag Then
            myTempString = ConvertToDisplayableString(Trim(notesText.Text))
            ' Always padded or cut to exactly 64 characters, matching the stored form, e.g. "ABC"
            ' plus 61 spaces.
            If myTempString.Length < 64 Then
                i = New String(CChar(" "), 64 - myTempString.Length)
                myTempString = myTempString + i
            Else
                myTempString = Mid(myTempString, 1, 64)
            End If

            'Make sure the ecu notes have changed before accessing the ecu
            If arrayData.infoString <> myTempString Then
                arrayData.infoString = myTempString
                WriteExtraArray(507, 634)
            End If
            ' The main form is refreshed even when nothing was written.
            frmMain.SetupEcuNotes()
        End If
    End Sub

    Private Sub notesTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            processEcuNotes()
        End If
    End Sub

End Class

''' <summary>
''' Enter is marked handled so it is not treated as text, and it commits the note.
''' </summary>
Public Class MyNotesBox
    Inherits TextBox

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim myTempString As String
        myTempString = e.KeyChar.ToString
        If e.KeyChar = Chr(13) Then
            e.Handled = True
            frmNotes.processEcuNotes()
        End If
        MyBase.OnKeyPress(e)

    End Sub

End Class
