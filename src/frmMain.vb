' Holds the main form's shared state: three timers, each with its own counter, menu items that
' open the tables, a screen bitmap, a gradient toggle and its change flag, a child form counter,
' and a native call that re-parents windows.
Imports Microsoft.VisualBasic.ControlChars

Imports System.OperatingSystem
Imports System.Version
Imports System.io
Imports System.Environment
Imports System.Math
Imports System.IO.Ports
Imports quateTra.quateTraSettings
Imports quateTra.MyUtilities
Imports System.Runtime.InteropServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared WithEvents so that handlers can bind to each timer's Tick event through Handles
    ''' clauses.
    ''' </summary>
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents Timer2 As System.Windows.Forms.Timer
    Public WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents menuOpenFuelTable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOpenIgnitionTable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOpenDesiredLambdaTable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOilInjection As System.Windows.Forms.ToolStripMenuItem

    Dim bmpScreen As Bitmap

    'public form instances

    'timer variables
    Dim Timer3Count As Integer
    Dim Timer2Count As Integer
    Dim Timer1Count As Integer
    Dim animationLoopCounter As Integer

    'context sensitive help object

    'gradient 
    Public toolStripGradientEnable As MyToolStripCheckBox
    Dim toolStripGradientCheckedChangeFlag As Boolean

    Private m_ChildFormNumber As Integer

    ''' <summary>
    ''' The Win32 SetParent function in user32.dll makes the window with the first handle a child of
    ''' the window with the second; both handles are passed as Integer here.
    ''' </summary>
    Friend Declare Function SetParent Lib "user32.dll" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Boolean

End Class
