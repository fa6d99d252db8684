' Partial Windows Forms class for the main window: it declares the menus, toolbar, split
' container, list view, status bar and image lists as event-bound fields, plus private state for a
' sorting column, a thread, a timer and a Server. It also imports the kernel32 CallNamedPipe
' function and frees its designer components when disposed.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Threading
Imports OM.Security
Imports OM.WSHosting
Imports System.Timers
Imports System.Data.OleDb


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets handlers elsewhere bind to these controls' events through Handles clauses.
    ''' </summary>
    Friend WithEvents ToolStripContainer As ToolStripContainer
    Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
    Friend WithEvents tStrip As ToolStrip
    Friend WithEvents FoldersToolStripButton As ToolStripButton
    Friend WithEvents MenuStrip As MenuStrip
    Friend WithEvents FileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ViewToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolBarToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents StatusBarToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents FoldersToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ContentsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents IndexToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SearchToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SplitContainer As SplitContainer
    Friend WithEvents lstView As ListView
    Friend WithEvents StatusStrip As StatusStrip
    Friend WithEvents ToolStripStatusLabel As ToolStripStatusLabel
    Friend WithEvents ToolTip As ToolTip
    Friend WithEvents ListViewLargeImageList As ImageList
    Friend WithEvents ListViewSmallImageList As ImageList
    ''' <summary>
    ''' Holds the designer-created components so Dispose can release them together.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents picAddClusterLinkserver As PictureBox
    Friend WithEvents ToolStripSeparator13 As ToolStripSeparator
    Friend WithEvents mnuClusterLinkserverRefresh As ToolStripMenuItem

    Private m_SortingColumn As ColumnHeader
    Private _pipeThread As Thread
    ''' <summary>
    ''' Fully qualified because the imported System.Threading also defines a Timer, so the bare name
    ''' would be ambiguous.
    ''' </summary>
    Private _refreshTimer As System.Timers.Timer
    Private PluginUpdateServer As Server

    ''' <summary>
    ''' The CallNamedPipeA alias is the ANSI entry point, so the pipe name is marshaled as ANSI. It
    ''' returns nonzero on success, and nTimeOut is in milliseconds.
    ''' </summary>
    Private Declare Function CallNamedPipe Lib "kernel32" Alias "CallNamedPipeA" (ByVal lpNamedPipeName As String, ByRef lpInBuffer As Integer, ByVal nInBufferSize As Integer, ByRef lpOutBuffer As Byte, ByVal nOutBufferSize As Integer, ByRef lpBytesRead As Integer, ByVal nTimeOut As Integer) As Integer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally ensures the base form is disposed even if releasing the components throws.
        Try
            ' When disposing is False, the call comes from the finalizer, and managed objects must
            ' not be touched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
