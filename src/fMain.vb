' Declares the designer part of the main window form: its controls as WithEvents fields, so their
' events can be bound with Handles clauses, plus private state that the class's other methods
' share. Dispose releases the designer's component container before the base form cleans up its
' own resources. The constructor must create the controls before anything touches these fields.
Imports System.IO
Imports System.Windows
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class fMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit dispose (disposing True). The
        ' Nothing check prevents a null dereference because components may never have been
        ' assigned.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs in both cases, so the form's own resources are released whether or
        ' not the container existed.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cbVW_LatestAll As System.Windows.Forms.CheckBox
    Friend WithEvents cbVW_TsColumns As System.Windows.Forms.CheckBox
    Friend WithEvents WatcherImportLogToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents gbWTC As System.Windows.Forms.GroupBox
    Friend WithEvents btnAddTableDynamic As System.Windows.Forms.Button
    Friend WithEvents btnAddTableStatic As System.Windows.Forms.Button
    Friend WithEvents pbHelp As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents nudUploads As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudTimeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents tmPause As System.Windows.Forms.Timer
    Friend WithEvents pbRep As System.Windows.Forms.PictureBox
    Friend WithEvents lblDest As System.Windows.Forms.Label
    Friend WithEvents lblSource As System.Windows.Forms.Label
    Friend WithEvents lblUploaded As System.Windows.Forms.Label
    Friend WithEvents ilDir As System.Windows.Forms.ImageList
    Friend WithEvents tcDirs As System.Windows.Forms.TabControl
    Friend WithEvents tpD1 As System.Windows.Forms.TabPage
    Friend WithEvents tpD2 As System.Windows.Forms.TabPage
    Friend WithEvents tpD3 As System.Windows.Forms.TabPage
    Friend WithEvents tpD4 As System.Windows.Forms.TabPage
    Friend WithEvents tpD5 As System.Windows.Forms.TabPage
    Friend WithEvents cbSP_LatestMarkC As System.Windows.Forms.CheckBox
    Friend WithEvents cbSP_LatestAtt As System.Windows.Forms.CheckBox
    Friend WithEvents cbSP_LatestAttC As System.Windows.Forms.CheckBox
    Friend WithEvents tt As System.Windows.Forms.ToolTip
    Friend WithEvents gbArchiveData As System.Windows.Forms.GroupBox
    Friend WithEvents cbArchDelData As System.Windows.Forms.CheckBox
    Friend WithEvents lblArchiveTable As System.Windows.Forms.Label
    Friend WithEvents btnArchData As System.Windows.Forms.Button
    Friend WithEvents lblTA2 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents lblTA1 As System.Windows.Forms.Label
    Friend WithEvents pbArchiveData As System.Windows.Forms.ProgressBar
    Friend WithEvents BBD As System.Windows.Forms.Button
    Friend WithEvents btnDelFrag As System.Windows.Forms.Button
    Friend WithEvents Database As System.Windows.Forms.ColumnHeader
    Friend WithEvents DataModified As System.Windows.Forms.ColumnHeader

    ''' <summary>
    ''' Built once per form instance from the address of ChangeArchiveAllStatus, so whatever is
    ''' given _aaStatus calls back into this particular form.
    ''' </summary>
    Dim _aaStatus As New ArchAllStatus(AddressOf ChangeArchiveAllStatus)
    ''' <summary>
    ''' Created with no connection string and not opened, so code must configure and open it before
    ''' running any command on it.
    ''' </summary>
    Dim connFrom As New OleDb.OleDbConnection
    Dim dbFilePath As String
    Dim ReportB As Boolean = False
    Dim settingsApplied As Boolean = False

    Dim ListTime As Integer = 15
    Dim ListUTime As Integer = 35

    Dim goThread As Boolean
    Dim goUThread As Boolean

    Dim ptTime As Integer = 0
    Dim pmtTime As Integer = 0

    Dim repChecked As Boolean = False

    ''' <summary>
    ''' Both fonts are 8.5-point Microsoft Sans Serif and differ only in style, one italic and one
    ''' underlined.
    ''' </summary>
    Dim lnkFontEnter As Font = New Font("Microsoft Sans Serif", 8.5F, FontStyle.Italic, GraphicsUnit.Point, CType(0, Byte), False)
    Dim lnkFontLeave As Font = New Font("Microsoft Sans Serif", 8.5F, FontStyle.Underline, GraphicsUnit.Point, CType(0, Byte), False)

    ''' <summary>
    ''' InitializeComponent has to run first, because until it does every WithEvents control field
    ''' above is Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
