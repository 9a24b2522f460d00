Public Class frmYfz
    Private windowNumber As Integer
    ''' <summary>
    ''' While True, the check box handler does nothing, so loading the boxes sends nothing.
    ''' </summary>
    Private setupFlag As Boolean = True
    Private modelFrame As MyFrameBox
    ''' <summary>
    ''' Box n stands for bit n of engineData.modelSpecificSetup, from MODEL_SPECIFIC_SETUP_STARTER
    ''' (1) to MODEL_SPECIFIC_SETUP_FUEL_SENDER (32). The two TBD bits get no box.
    ''' </summary>
    Dim myCheckBox(5) As CheckBox

    Public Sub New()
        InitializeComponent()
        Me.Text = "Model Configuration"
        windowNumber = frmYfzWindowNumber
    End Sub
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        windowWithFocus = windowNumber
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears the open flag; the window state is saved either way.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        ' Hiding instead of closing keeps the controls, so SetupWindow can show the form again.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Point(260, 215)
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        ' Showing the form raises Load the first time, and Load creates the controls.
        Me.Visible = True
        SetupFrame()
        resetModelConfig()
    End Sub
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
    End Sub
    Private Sub frmYfz_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer

        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        modelFrame = New MyFrameBox
        Me.Controls.Add(modelFrame)
        modelFrame.Location = New Point(10, 10)
        modelFrame.Size = New Point(240, 195)
        For i = 0 To UBound(myCheckBox)
            myCheckBox(i) = New CheckBox
            modelFrame.Controls.Add(myCheckBox(i))
            myCheckBox(i).AutoSize = True
            myCheckBox(i).Location = New Point(15, 25 + i * 27)
            AddHandler myCheckBox(i).CheckedChanged, AddressOf myCheckBoxCheckChanged
        Next
        myCheckBox(0).Text = "Starter"
        myCheckBox(1).Text = "Clutch"
        myCheckBox(2).Text = "Tilt"
        myCheckBox(3).Text = "Fuel Pump"
        myCheckBox(4).Text = "Reverse Limit"
        myCheckBox(5).Text = "Fuel Sender"
    End Sub

    ''' <summary>
    ''' Names the model chosen on the setup window. Without a model there is nothing to set up,
    ''' so the boxes are disabled.
    ''' </summary>
    Public Sub SetupFrame()
        Dim i As Integer
        modelFrame.Text = modelConfigArray(engineData.modelConfig) & " Setup"
        For i = 0 To UBound(myCheckBox)
            myCheckBox(i).Enabled = (engineData.modelConfig <> MODEL_CONFIG_NOT_SPECIFIED)
        Next
    End Sub

    ''' <summary>
    ''' Shows the bits of engineData.modelSpecificSetup, which a model change clears.
    ''' </summary>
    Public Sub resetModelConfig()
        Dim i As Integer
        setupFlag = True
        For i = 0 To UBound(myCheckBox)
            myCheckBox(i).Checked = ((engineData.modelSpecificSetup And CInt(2 ^ i)) <> 0)
        Next
        setupFlag = False
    End Sub

    ''' <summary>
    ''' As for a model change on the setup window: the setup block is written first, then the
    ''' digital inputs and outputs the model needs are set.
    ''' </summary>
    Private Sub myCheckBoxCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer
        Dim temp As Byte

        If setupFlag = False Then
            ' The TBD bits are kept as they are.
            temp = engineData.modelSpecificSetup And (MODEL_SPECIFIC_SETUP_TBD_1 Or MODEL_SPECIFIC_SETUP_TBD_2)
            For i = 0 To UBound(myCheckBox)
                If myCheckBox(i).Checked Then
                    temp = temp Or CByte(2 ^ i)
                End If
            Next
            If engineData.modelSpecificSetup <> temp Then
                engineData.modelSpecificSetup = temp
                WriteSetupBlock()
                adjustModelSpecificInsAndOuts()
            End If
        End If
    End Sub
End Class
