' Holds the designer-managed half of a Windows Forms form: a dispose override for its component
' container, the labels, panels, buttons, log list, progress bar and grid it exposes with events,
' and form-level settings. The settings are paired normal and detail window sizes, two CSV file
' names, a key array and a fixed record length. Disposal releases the container first and then
' always hands off to the base form.
Option Strict Off
Option Explicit On


Imports System.Data.SqlClient

Imports clsCommDB.CommDB
Imports clsCommDB.ConstDb
Imports clsEIGYO.ConstMis
Imports clsCommDB.HandyIni

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMT0103B
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is released only on explicit disposal, not during finalization, and only
        ' when it was actually created.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs in every case, so the window handle and child controls are released
        ' even when no container exists.
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring controls WithEvents lets methods with Handles clauses receive their events. A
    ''' Windows Forms timer raises Tick on the UI thread, so its handler can update these controls
    ''' directly.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lblCircle As System.Windows.Forms.Label
    Friend WithEvents btnQuit As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblResultMsg As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lbl対象件数 As System.Windows.Forms.Label
    Friend WithEvents lbl書込失敗件数 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lbl内容不正件数 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lbl正常件数 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblDataKeta As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblTenpo As System.Windows.Forms.Label
    Friend WithEvents lblAccess1 As System.Windows.Forms.Label
    Friend WithEvents lblReg As System.Windows.Forms.Label
    Friend WithEvents lblAccess2 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lblUriResult As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents lblDenp As System.Windows.Forms.Label
    Friend WithEvents lblUriFile As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents lblRegNo As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents lstLog As System.Windows.Forms.ListBox
    Friend WithEvents btnLog As System.Windows.Forms.Button
    Friend WithEvents dgvRegMf As System.Windows.Forms.DataGridView
    Friend WithEvents lblErrOK As System.Windows.Forms.Label
    Friend WithEvents pnlStatus As System.Windows.Forms.Panel
    ''' <summary>
    ''' The grid columns come in three matching groups of date, time, state and count, for RECV, EOD
    ''' and SEND.
    ''' </summary>
    Friend WithEvents KAISYA As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TENPO As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RECVDATE As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RECVTIME As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RECV As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RECV_CNT As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EODDATE As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EODTIME As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EOD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EOD_CNT As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SENDDATE As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SENDTIME As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SEND As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SEND_CNT As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblKaisya As System.Windows.Forms.Label
    Friend WithEvents lblAccessK As System.Windows.Forms.Label
    Friend WithEvents lblQuitGuid As System.Windows.Forms.Label

    '''-------------------------------------------------------------
    ''' <summary>
    '''     イニシャルデータ格納用 </summary>
    '''-------------------------------------------------------------
    Public gudtMyIni As HandyIni
    ''' <summary>
    ''' Unlike gudtMyIni, which is public and can be read or assigned from outside the form, this
    ''' settings field is private to the form.
    ''' </summary>
    Private mudtXmlIni As XmlData 'XMLINI用（20130424追加）

    '画面サイズ
    Private Const C_WIDTH_NORMAL As Integer = 490   '幅
    ''' <summary>
    ''' Going from the normal to the detail size widens the form by 130 pixels (490 to 620) and
    ''' raises it by 490 pixels (50 to 540).
    ''' </summary>
    Private Const C_WIDTH_DETAIL As Integer = 620   '幅
    Private Const C_HEIGHT_NORMAL As Integer = 50   '高さ
    Private Const C_HEIGHT_DETAIL As Integer = 540  '高さ
    ''' <summary>
    ''' This alternative normal height is 10 pixels taller than C_HEIGHT_NORMAL (60 against 50).
    ''' </summary>
    Private Const C_HEIGHT_NORMAL_3 As Integer = 60   '高さ

    ''' <summary>
    ''' The two CSV names carry no directory part, so a folder must be joined to them before they
    ''' are opened.
    ''' </summary>
    Private Const C_FILE_SEND As String = "HSEND.CSV"
    Private Const C_FILE_PSEND As String = "PSEND.CSV"

    ''' <summary>
    ''' The array is declared without bounds, so it stays Nothing until it is ReDim'd; reading it
    ''' before then throws.
    ''' </summary>
    Private mlngKey() As Long
    ''' <summary>
    ''' Because this is a Long, products with it are computed in 64 bits. For example, 30,000,000 ×
    ''' 77 = 2,310,000,000 exceeds the Integer maximum without overflowing.
    ''' </summary>
    Private Const C_RecSize_JANAL As Long = 77

#Region "フォームモジュール定数定義"
#End Region

#Region "フォームモジュール変数定義"
#End Region
End Class
