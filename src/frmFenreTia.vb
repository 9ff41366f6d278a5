' Declares the state and controls of a Windows Forms window: two DGVEditor grids, a clsBMD2
' object, a clsDataSource, selection strings, and the menu, toolbar, grid, tree, chart and text
' controls. The class is Partial, so every declaration of frmFenreTia compiles into one class that
' can use these members.
Imports WRDB
Imports WRDB.Controls
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports BMD2Net.clsBMD2
Imports FenreTia.Enums
Imports BMD2Net
Imports FenreTia.GlobalProperties
Imports BMD2Net.Files.Extensions

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmFenreTia
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Dim at class level makes these fields Private. They are not WithEvents, so no Handles clause
    ''' can attach to them.
    ''' </summary>
    Dim dgvBMD As DGVEditor
    Dim dgvInfo As DGVEditor
    Dim bmd2 As clsBMD2

    ''' <summary>
    ''' This is an auto-implemented Friend property, so any code in the assembly can read or set it.
    ''' It stays Nothing until assigned, and so do SelectedSeg and SelectedVar.
    ''' </summary>
    Friend Property dta As clsDataSource

    Friend Property SelectedSeg As String

    Friend Property SelectedVar As String

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to whatever control the field holds. Assigning a new
    ''' control moves those handlers to it, and assigning Nothing detaches them.
    ''' </summary>
    Friend WithEvents mnuExtractSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuExtractAggregated As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dgBMD As System.Windows.Forms.DataGridView
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tbClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbCloseAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuExtractMerged As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents tvInfo As System.Windows.Forms.TreeView
    Friend WithEvents chtBMD As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents mnuFileOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbOptions As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuHelpVersion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnSegments As System.Windows.Forms.Button
    Friend WithEvents mnuFileRunBatch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbRunBatch As System.Windows.Forms.ToolStripButton
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtSegments As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnVariables As System.Windows.Forms.Button
    Friend WithEvents txtVariables As System.Windows.Forms.TextBox
    Friend WithEvents mnuExtractDifferences As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewDifferences As System.Windows.Forms.ToolStripMenuItem

End Class
