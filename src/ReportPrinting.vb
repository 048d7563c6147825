' Loads a Crystal Reports file when the class is constructed. Print then optionally binds a
' DataTable, picks a printer and sends the report to it. Print disposes the report document in its
' Finally block whatever the outcome, so each instance supports one Print call.
Imports Valtatia.Logging
Imports System.Drawing.Printing

Public Class ReportPrinting

#Region "Member Variables"
    Private m_rdReport As CrystalDecisions.CrystalReports.Engine.ReportDocument
    Private m_strReportFile As String
#End Region

#Region "Properties"

    Public Property Copies As Integer = 1
    Public Property Printer As String = Nothing
    Public Property DataSource As DataTable
#End Region

#Region "Constructors"
    Public Sub New(ByVal strReportFile As String)
        Me.m_strReportFile = strReportFile
        m_rdReport = New CrystalDecisions.CrystalReports.Engine.ReportDocument
        m_rdReport.Load(Me.m_strReportFile)
    End Sub
#End Region

#Region "Methods"
    Public Sub Print()
        Try
            If Not DataSource Is Nothing Then
                m_rdReport.SetDataSource(DataSource)
                m_rdReport.VerifyDatabase()
            End If

            ' Nothing or the literal "(Default)" keeps the printer stored in the report file.
            If Not Printer Is Nothing AndAlso Printer <> "(Default)" Then
                m_rdReport.PrintOptions.PrinterName = Printer
            End If

            m_rdReport.PrintToPrinter(Me.Copies, False, 0, 0)
        Finally
            m_rdReport.Dispose()
        End Try
    End Sub
#End Region

End Class
