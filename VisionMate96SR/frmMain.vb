Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Data.Odbc

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Friend WithEvents btnZoomDiscard As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuConfigDisableZoom As System.Windows.Forms.ToolStripMenuItem

    '*************************************************************************************************************************
    ' VisionMate 96 Program
    '*************************************************************************************************************************
    ''' <summary>
    ''' Array fields start as Nothing. Indexing one before ReDim or assignment throws
    ''' NullReferenceException.
    ''' </summary>
    Dim aTabs() As TabPage

    '-------------------
    ' Zoom flags
    '-------------------

    '-------------------
    ' Buildstring
    '-------------------

    '-------------------
    ' single tube rescan
    '-------------------
    Dim WithEvents oSingleTube As fSingleTube

    '-------------------
    ' state machine
    '-------------------


    '--------------------
    ' public variable
    '--------------------


    '-------------------
    ' twain variables
    '-------------------
    Dim device As Atalasoft.Twain.Device
    Dim fSearch As frmSearch

    '--------------------
    ' variables for TCP/IP
    '--------------------
    Dim sPrint As String

    '-------------------
    ' export to 
    '-------------------

    '--------------------
    ' TCP server
    '--------------------
    ''' <summary>
    ''' Code running on this thread must not touch controls or the Windows Forms timers directly.
    ''' Hand results to the UI thread with Invoke or BeginInvoke.
    ''' </summary>
    Dim ServerThread As System.Threading.Thread


    '-----------------
    ' callbacks
    '----------------


    '-----------------
    ' Vision Mate
    '-----------------
    Dim aRack1(,) As String
    Dim tStart As Integer
    Dim tEnd As Integer
    Dim tScanEnd As Integer
    Dim oCloseSmart As AxMVSmartControl.AxMVSmartControl

    '-------------------
    ' results
    '-------------------

    '--------------------
    ' set scan area variable
    '--------------------

    '----------------------
    ' remoting flags
    '-----------------------

    '----------------------
    ' overall rack
    '-----------------------

    '-------------------
    ' enable expected tubes
    '-------------------

    '-------------------
    ' rescan button
    '-------------------

    '-------------------
    ' orig scan area props
    '-------------------

    '-------------------
    ' additional
    '-------------------

    '-------------------
    ' active-x server
    '-------------------
    Dim sRemoteMessage As String
    Dim server As IVMControl.IVMControl


    '-------------------
    ' a/x zooming
    '-------------------

    ''' <summary>
    ''' This field has the same name as the type that oSingleTube is declared with, so in
    ''' expressions inside this class fSingleTube means this frmSingleTube field, not that type.
    ''' </summary>
    Dim fSingleTube As frmSingleTube
    ''' <summary>
    ''' The ListViewItem reference stays set after the item is removed from ListView1. Its ListView
    ''' property then returns Nothing, so check that before acting on the selection.
    ''' </summary>
    Dim lvSelected As System.Windows.Forms.ListViewItem

End Class
