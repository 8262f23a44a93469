' Holds the designer-generated part of the main form together with its private state: a checked
' list of document types, shipment and grid tables with their SQL text, file paths read from the
' database at startup, and paging and user fields. Disposal releases the designer's component
' container before the base form.
Option Strict Off
Option Explicit On

Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.IO
Imports AxAcroPDFLib
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Runtime.InteropServices.Guid("BE4C30F5-94A8-4C4E-8499-E83ED8FBD77D")> _
Partial Public Class Form1

    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes the base form dispose even when releasing the component container
        ' throws.
        Try
            ' components stays Nothing when the designer created no components, so the check
            ' avoids a null reference.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents DocTypeCheckedListCustom As System.Windows.Forms.CheckedListBox

    Private clsUtils As DBUtil = New DBUtil
    Private m_shipmentDt As DataTable
    Private m_shipmentSql As String
    Private m_sFieldName As String = String.Empty
    Private m_sFieldValue As String = String.Empty
    ''' <summary>
    ''' These four initializers call GetScalar every time a Form1 is constructed, and they run
    ''' before InitializeComponent in the constructor body.
    ''' </summary>
    Private sFilesPath As String = GetScalar("SELECT dbo.udf_AsistValue(2305696,'AttachmentPath',2)")
    Private sFilesSplitPath As String = GetScalar("SELECT dbo.udf_AsistValue(2305696,'AttachmentSplitPath',2)")
    Private lsJARFilePath As String = GetScalar("SELECT dbo.udf_AsistValue(2305696,'jar',2)")
    Private sFileExtension As String = GetScalar("SELECT dbo.udf_AsistValue(2305696,'Extension',2)")
    Private factor As Double = 0.1
    Private GlobalShipNum As String = ""
    Private fs As FileStream
    Private srcBmp As Bitmap
    Private totalPages As Integer
    Private currentPage As Integer = 0
    Private sDocType As String = ""
    Private F_Word As Boolean = False
    Private UserID As String
    Private UserDep As String

#End Region

    Private m_dgViewDt As DataTable = Nothing
    Private m_dgViewSelect As String = String.Empty


End Class
