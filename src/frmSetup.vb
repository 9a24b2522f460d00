' Declares the Designer-managed half of a setup form: the controls it holds as fields, two
' numbered sets of fuel and ignition enable constants, some private state, and the disposal of the
' form's component container. Option Explicit On makes every variable in this half of the class
' need a declaration before use.
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSetup
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These controls are declared WithEvents, so Handles clauses in the class can bind to their
    ''' events, and assigning a new control to one of these fields moves those handlers to the new
    ''' control.
    ''' </summary>
    Friend WithEvents syncToothLabel As System.Windows.Forms.Label
    Friend WithEvents smartCoilCheck As System.Windows.Forms.CheckBox
    Friend WithEvents EnableTab As System.Windows.Forms.TabPage
    Friend WithEvents CheckBox21 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox20 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox7 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents fuelEnableBox As quateTra.MyFrameBox
    Friend WithEvents ignitionEnableBox As quateTra.MyFrameBox
    Friend WithEvents PeakAndHoldAdaptiveEnable As System.Windows.Forms.CheckBox
    Friend WithEvents everyOtherFrame As quateTra.MyFrameBox
    Friend WithEvents EveryOtherRevEnable As System.Windows.Forms.CheckBox
    Friend WithEvents EveryOtherRevLabel As System.Windows.Forms.Label
    Friend WithEvents EveryOtherRevText As quateTra.MyTextBox
    Friend WithEvents modelButton As System.Windows.Forms.Button
    Friend WithEvents TriggerFilterCombo As quateTra.MyComboBox
    Friend WithEvents triggerLabel As System.Windows.Forms.Label
    Friend WithEvents primeFrame As quateTra.MyFrameBox
    Friend WithEvents primeTextBox As quateTra.MyTextBox
    Friend WithEvents run2SyncCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ChargeTimeButton As System.Windows.Forms.Button
    Friend WithEvents sensitivityCombo As quateTra.MyComboBox
    Friend WithEvents sensitivityLabel As System.Windows.Forms.Label
    Friend WithEvents tachDutyCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents random2SyncCheckBox As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' The fuel constants run consecutively from 0 to 18, giving 19 distinct values; inserting one
    ''' means renumbering the rest to keep the sequence unbroken.
    ''' </summary>
    Private Const FUEL_ENABLE As Integer = 0
    Private Const FUEL_ENABLE_AIR As Integer = 1
    Private Const FUEL_ENABLE_WATER As Integer = 2
    Private Const FUEL_ENABLE_MAP As Integer = 3
    Private Const FUEL_ENABLE_BAROMETER As Integer = 4
    Private Const FUEL_ENABLE_BATTERY As Integer = 5
    Private Const FUEL_ENABLE_STARTING As Integer = 6
    Private Const FUEL_ENABLE_ACCEL As Integer = 7
    Private Const FUEL_ENABLE_DECEL As Integer = 8
    Private Const FUEL_ENABLE_LAMBDA As Integer = 9
    Private Const FUEL_ENABLE_CYLINDER As Integer = 10
    Private Const FUEL_ENABLE_USER_1 As Integer = 11
    Private Const FUEL_ENABLE_USER_2 As Integer = 12
    Private Const FUEL_ENABLE_USER_3 As Integer = 13
    Private Const FUEL_ENABLE_USER_4 As Integer = 14
    Private Const FUEL_ENABLE_USER_5 As Integer = 15
    Private Const FUEL_ENABLE_USER_6 As Integer = 16
    Private Const FUEL_ENABLE_USER_7 As Integer = 17
    Private Const FUEL_ENABLE_USER_8 As Integer = 18

    ''' <summary>
    ''' The ignition set is numbered on its own from 0 to 13, so matching names do not share values.
    ''' For example, STARTING is 3 here but 6 in the fuel set, so a constant from one set must never
    ''' be used for the other.
    ''' </summary>
    Private Const IGNITION_ENABLE As Integer = 0
    Private Const IGNITION_ENABLE_AIR As Integer = 1
    Private Const IGNITION_ENABLE_WATER As Integer = 2
    Private Const IGNITION_ENABLE_STARTING As Integer = 3
    Private Const IGNITION_ENABLE_CYLINDER As Integer = 4
    Private Const IGNITION_ENABLE_TRACTION As Integer = 5
    Private Const IGNITION_ENABLE_USER_1 As Integer = 6
    Private Const IGNITION_ENABLE_USER_2 As Integer = 7
    Private Const IGNITION_ENABLE_USER_3 As Integer = 8
    Private Const IGNITION_ENABLE_USER_4 As Integer = 9
    Private Const IGNITION_ENABLE_USER_5 As Integer = 10
    Private Const IGNITION_ENABLE_USER_6 As Integer = 11
    Private Const IGNITION_ENABLE_USER_7 As Integer = 12
    Private Const IGNITION_ENABLE_USER_8 As Integer = 13

    Private windowNumber As Integer
    Private setupFlag As Boolean

    ''' <summary>
    ''' These fields, unlike the controls above, are not declared WithEvents, so no Handles clause
    ''' can attach to them and any event wiring for them has to use AddHandler.
    ''' </summary>
    Private cylinderOrderButton As Button

    Private fuelEnableFrame As MyFrameBox
    Private ignitionEnableFrame As MyFrameBox
    Private p2sChannel As MyComboBox

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only when disposing is True, meaning Dispose was called
            ' explicitly rather than from finalization. The null check covers forms whose designer
            ' never created the container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Placing the base call in Finally means the form's own cleanup still runs even if
            ' disposing the component container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
