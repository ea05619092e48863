' Declares the controls, native window functions and per-run state of an update form: untyped file
' lists, one stopwatch per stage, the active web client, and cancel and skip flags. Every
' WithEvents control field stays Nothing until something assigns it, so the constructor must run
' InitializeComponent before any control is touched. Dispose releases the component container
' first and then always hands off to the base form, even if that release throws.
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.IO.Compression
Imports System.Threading
Imports System.ServiceProcess
Imports System.Data.OleDb
Imports System.Security.Cryptography

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmUpdationStart
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents makes Handles clauses attach to whatever control is currently assigned to the
    ''' field, so reassigning a field moves its handlers to the new control.
    ''' </summary>
    Friend WithEvents btnDiscard As System.Windows.Forms.Button
    Friend WithEvents lbinstallingtime As System.Windows.Forms.Label
    Friend WithEvents lbBackuptime As System.Windows.Forms.Label
    Friend WithEvents lbdwtime As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lbxStatus As System.Windows.Forms.Label
    Friend WithEvents lbdwstatusImg As System.Windows.Forms.Label
    Friend WithEvents lbbackupstatusImg As System.Windows.Forms.Label
    Friend WithEvents lbinstallstatusImg As System.Windows.Forms.Label
    Friend WithEvents pbrDownload As System.Windows.Forms.ProgressBar
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TopheaderTheam1 As PmsUpdater.TopheaderTheam
    Friend WithEvents LogoThemejk1 As PmsUpdater.LogoThemejk
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnclose As System.Windows.Forms.Button
    Friend WithEvents btnmin As System.Windows.Forms.Button
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lbtotalvFiles As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lbtotalFiles As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lbvstatus As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lbtotalfile As System.Windows.Forms.Label
    Friend WithEvents lbdownloaded As System.Windows.Forms.Label
    Friend WithEvents labdwnstatus As System.Windows.Forms.Label
    Friend WithEvents lbremain As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lbstep As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents lbpercent As System.Windows.Forms.Label

    ''' <summary>
    ''' 6 is the Win32 SW_MINIMIZE command, meant for ShowWindow's nCmdShow argument.
    ''' </summary>
    Private Const SW_MINIMIZE As Integer = 6

    ''' <summary>
    ''' ExactSpelling stops the marshaller from probing for A or W suffixed names, so the plain
    ''' ShowWindow export is bound; no strings are passed, so the Ansi charset changes nothing.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Without ExactSpelling the marshaller resolves the export name itself; passing fAltTab as
    ''' True requests Alt+Tab style switching.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True)> _
    Private Shared Sub SwitchToThisWindow(ByVal hWnd As IntPtr, ByVal fAltTab As Boolean)
    End Sub

    ''' <summary>
    ''' jkHandleDowork invokes itself through this delegate to get back onto the UI thread.
    ''' </summary>
    Public Delegate Sub jkoperationjk(ByVal sender As Object)

    ''' <summary>
    ''' ArrayList stores Object items, so every reader must cast each entry back to its real type.
    ''' </summary>
    Dim jkDownloadFile As New ArrayList

    Dim installAllFile As New ArrayList
    Dim jkBackupFile As New ArrayList
    ''' <summary>
    ''' Holds an extension including its leading dot.
    ''' </summary>
    Dim JkBackupMdb As String = ".mdb"
    Dim totalBytesDownload As Long
    ''' <summary>
    ''' A new Stopwatch starts stopped and reads zero until Start is called; timing a second run
    ''' needs Reset or Restart first.
    ''' </summary>
    Dim stw As New System.Diagnostics.Stopwatch
    ''' <summary>
    ''' ReadOnly fixes which Stopwatch each field refers to, not its running state, so these can
    ''' still be started, stopped and reset.
    ''' </summary>
    Private ReadOnly _packageDownloadStopwatch As New Stopwatch()
    Private ReadOnly _backupStopwatch As New Stopwatch()
    Private ReadOnly _installationStopwatch As New Stopwatch()

    Dim ts As New TimeSpan()


    ' Fields
    Private TotalBytesToReceivejk As Long
    Private ElapsedMillisecondsjk As Double
    ''' <summary>
    ''' Keeping the client in a field leaves a reference to an ongoing download outside the method
    ''' that began it.
    ''' </summary>
    Private _activeDownloadClient As System.Net.WebClient
    ''' <summary>
    ''' Both flags start False for each new form instance.
    ''' </summary>
    Private _cancelInProgress As Boolean = False
    Private _advancePackagesSkipped As Boolean = False
    ''' <summary>
    ''' &amp;H20000 is the Win32 CS_DROPSHADOW window class style bit.
    ''' </summary>
    Private Const CS_DROPSHADOW As Integer = &H20000

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally ensures the base Form is disposed even when disposing the container throws.
        Try
            ' On the finalizer path disposing is False and managed objects must not be touched,
            ' and components may never have been assigned, hence both checks.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
