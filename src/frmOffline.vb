''' <summary>
''' Lets the user choose which ECU to emulate in offline mode. Load builds a label and two radio
''' buttons in code, captions them from monitorModeFlag and checks the one that matches
''' myFeaturesIndex. Closing the form by any route, the button included, copies CheckBox1 into
''' displayOfflineScreenFlag and writes the choice back into myFeaturesIndex and
''' singleProcessorFlag. moveForm keeps CheckBox1 and Button1 pinned to the bottom on load and on
''' each resize.
''' </summary>
Public Class frmOffline

    Private myLabel As Label
    ''' <summary>
    ''' Upper bound 1 gives exactly two buttons, addressed by the two index constants below.
    ''' </summary>
    Private myRadioButton(1) As RadioButton
    Private Const ECU_CHECK_BOX_PE3 As Integer = 0
    Private Const ECU_CHECK_BOX_PE3_SP As Integer = 1

    Private Sub frmOffline_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        displayOfflineScreenFlag = CheckBox1.Checked
        pickFeatures()
    End Sub

    Private Sub frmOffline_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer

        Me.Text = "Offline ECU Selection"
        Me.ClientSize = New Point(450, 150)
        myLabel = New Label
        Me.Controls.Add(myLabel)
        With myLabel
            .Font = New Font("Arial", fontSize10, FontStyle.Regular)
            .Text = "Please select the ECU you wish to emmulate in the offline mode."
            .AutoSize = True
        End With

        'add some radio buttons and change the window to match feature set
        For i = 0 To UBound(myRadioButton)
            myRadioButton(i) = New RadioButton
            Me.Controls.Add(myRadioButton(i))
            With myRadioButton(i)
                .AutoSize = True
                .Font = New Font("Arial", fontSize10, FontStyle.Regular)
            End With
        Next

        ' Only the captions change with monitorModeFlag; index 0 always maps to
        ' MY_FEATURES_INDEX_MAX and index 1 to MY_FEATURES_INDEX_SP.
        Select Case monitorModeFlag
            Case 1
                myRadioButton(ECU_CHECK_BOX_PE3).Text = "Zentadex Black Box V2.0"
                myRadioButton(ECU_CHECK_BOX_PE3_SP).Text = "Zentadex PS4"
            Case 2
                myRadioButton(ECU_CHECK_BOX_PE3).Text = "SA88r"
                myRadioButton(ECU_CHECK_BOX_PE3_SP).Text = "SA22p"
            Case Else
                myRadioButton(ECU_CHECK_BOX_PE3).Text = "PE3"
                myRadioButton(ECU_CHECK_BOX_PE3_SP).Text = "PE3-SP"
        End Select

        myLabel.Location = New Point(10, 20)
        myRadioButton(ECU_CHECK_BOX_PE3).Location = New Point(10, myLabel.Bottom + 10)
        ' Each button is placed 10 pixels below the bottom of the previous one.
        For i = 1 To UBound(myRadioButton)
            myRadioButton(i).Location = New Point(10, myRadioButton(i - 1).Bottom + 10)
        Next
        
        'set the checkbox
        CheckBox1.Checked = True
        ' A myFeaturesIndex matching neither constant leaves both buttons unchecked.
        If myFeaturesIndex = MY_FEATURES_INDEX_MAX Then myRadioButton(ECU_CHECK_BOX_PE3).Checked = True
        If myFeaturesIndex = MY_FEATURES_INDEX_SP Then myRadioButton(ECU_CHECK_BOX_PE3_SP).Checked = True

        moveForm()

    End Sub

    Private Sub moveForm()
        CheckBox1.Location = New Point(10, Me.ClientSize.Height - CheckBox1.Height - 5)
        Button1.Location = New Point((Me.ClientSize.Width - Button1.Width) / 2, Me.ClientSize.Height - Button1.Height - 5)
    End Sub

    ''' <summary>
    ''' Anything but a checked second button, including nothing checked, yields
    ''' MY_FEATURES_INDEX_MAX with singleProcessorFlag False.
    ''' </summary>
    Private Sub pickFeatures()
        myFeaturesIndex = MY_FEATURES_INDEX_MAX
        singleProcessorFlag = False
        If myRadioButton(ECU_CHECK_BOX_PE3_SP).Checked = True Then
            myFeaturesIndex = MY_FEATURES_INDEX_SP
            singleProcessorFlag = True
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub frmOffline_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        moveForm()
    End Sub
End Class
