Imports System.Threading
Imports Valtatia.Logging
Imports Neodynamic.SDK.Printing
Imports Valtatia.ExLabel.SDK

''' <summary>
''' Class containing the timers and polling logic.
''' </summary>
''' <remarks></remarks>
Public Class LanlaToServiceProcessor
    Implements IDisposable

    ' Thermal Label license information
    Private strThermalLabelLicenseOwner As String = "YOUR_LICENSE_OWNER"
    Private strThermalLabelLicenseKey As String = "YOUR_LICENSE_KEY"

    Private WithEvents m_tPollingTimer As Timer

    ' Mutex to prevent multiple thread executions of the polling procedure.
    Private m_mPolling As Mutex

    ' Disposed flag
    Private m_blnDisposed As Boolean

    Public Sub New()

        LogInfo("Instantiating service processor")

        ' Assign Thermal Label license information
        ThermalLabel.LicenseOwner = strThermalLabelLicenseOwner
        ' The license is set before the timer is created, so the first poll already runs licensed.
        ThermalLabel.LicenseKey = strThermalLabelLicenseKey

        ' Initialize polling variables
        m_mPolling = New Mutex(False)
        ' A due time of 0 starts the first poll at once on a thread-pool thread. The interval is
        ' read only here, so a new PollingIntervalMS takes effect only with a new processor. Ticks
        ' can overlap if a poll runs longer than the interval.
        m_tPollingTimer = New Timer(AddressOf OnPollingTimerExpire, Nothing, 0, g_Settings.PollingIntervalMS)

    End Sub

    ''' <summary>
    ''' Event handler for when polling timer expires
    ''' </summary>
    ''' <param name="state"></param>
    ''' <remarks></remarks>
    Private Sub OnPollingTimerExpire(ByVal state As Object)

        Try

            ' WaitOne(0) does not block. If a previous poll still holds the mutex, this tick is
            ' skipped rather than queued. The release in Finally happens on the same thread, as a
            ' Mutex requires.
            If m_mPolling.WaitOne(0) Then

                Try

                    LogDebug("Polling for new labels...")

                    ' Retrieve labels pending printing
                    PrintPendingLabels()

                    LogDebug("Polling complete")

                Finally

                    ' Release mutex
                    m_mPolling.ReleaseMutex()

                End Try

            End If

        Catch ex As Exception

            ' Unhandled exceptions on thread-pool callbacks end the process. This catch also logs
            ' errors from the mutex itself, such as a tick that runs after Dispose.
            LogError("Error polling for new labels: ", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Polling handler for checking and printing pending print jobs
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PrintPendingLabels()

        ' Wrap the whole thread in a generic try/catch
        Try

            ' Create SQL server connection
            Using scConnection As New SqlClient.SqlConnection(g_Settings.ConnectionStringPCS)

                ' Open connection
                scConnection.Open()

                ' Grab list of pending print jobs
                Dim pjPrintJobs As List(Of PrintJob) = PrintJob.GetPendingPrintJobs(scConnection)

                ' Log how many labels are about to be printed
                If pjPrintJobs.Count > 0 Then
                    ' Only non-empty batches are logged at info level, so idle polls appear only
                    ' in debug output.
                    LogInfo("Printing " & pjPrintJobs.Count & " labels...")
                End If

                ' Loop each pending print job
                For Each pjPrintJob As PrintJob In pjPrintJobs

                    ' Wrap every label printing in a try/catch to skip failed labels and carry on with the rest.
                    Try

                        ' Try to get file path
                        Select Case IO.Path.GetExtension(pjPrintJob.LabelFileName).ToLower
                            ' The extension is lowercased, so ".RPT" and ".rpt" both match. A file
                            ' name with no extension falls to Case Else.
                            Case ".rpt"
                                ' Print report
                                PrintReport(scConnection, pjPrintJob)
                            Case ".etl"
                                ' Print Valtatia Transport label
                                PrintExLabel(scConnection, pjPrintJob)
                            Case ".tl"
                                ' Print label
                                PrintLabel(scConnection, pjPrintJob)
                            Case Else
                                ' None of the above. Mark the print job as errored.
                                pjPrintJob.MarkAsErrored(scConnection, "Unknown label format extension.")
                        End Select

                    Catch ex As Exception

                        ' One job's failure, including a failing MarkAsErrored, does not stop the
                        ' rest of the batch. A job that ends here is not marked printed or
                        ' errored.
                        LogError("Label printing failed.", ex)

                    End Try

                Next

                ' Close connection
                scConnection.Close()

            End Using

        Catch ex As Exception

            ' Reached when the connection or the pending-job query fails. No job in the batch is
            ' marked, and the next tick tries again.
            LogError("Error printing label: ", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Helper function to print a ThermalLabel label
    ''' </summary>
    ''' <param name="scConnection"></param>
    ''' <param name="pjPrintJob"></param>
    ''' <remarks></remarks>
    Private Sub PrintLabel(ByVal scConnection As SqlClient.SqlConnection, ByVal pjPrintJob As PrintJob)

        ' Wrap the whole thing in another try/catch to catch any failures with the label preparation
        Try

            ' Load label data
            Using dtData As DataTable = pjPrintJob.GetLabelData()

                ' Wrap the label data transformation in try/catch
                Try

                    ' Perform label data transformation
                    Using dtLabels As DataTable = pjPrintJob.TransformLabelData(dtData)

                        ' Wrap the printing in its own try/catch to catch any problems with printing
                        Try

                            ' Print label
                            Dim lpThermalLabel As New LabelPrinting(IO.Path.Combine(g_Settings.LabelPath, pjPrintJob.LabelFileName))

                            ' Printer
                            lpThermalLabel.Printer = pjPrintJob.PrinterName

                            ' Orientation
                            lpThermalLabel.Orientation = pjPrintJob.LabelOrientation

                            ' Num copies
                            lpThermalLabel.Copies = pjPrintJob.LabelCopies * pjPrintJob.Copies

                            ' Set data source
                            lpThermalLabel.DataSource = dtLabels

                            ' Print
                            Try

                                ' Copies were set as LabelCopies times Copies. For example, 2
                                ' labels per job and 3 copies print 6.
                                lpThermalLabel.Print()
                                ' If this throws, the catch below marks the job errored even
                                ' though the label was already printed.
                                pjPrintJob.MarkAsPrinted(scConnection)
                                LogInfo("Printed job ID " & pjPrintJob.ID.ToString())

                            Catch ex As Exception

                                ' Mark as errored
                                pjPrintJob.MarkAsErrored(scConnection, "Failed to print label." & vbCrLf & ex.GetType.Name & ": " & ex.Message)
                                LogError("Failed to print label.", ex)
                                LogError(ex.StackTrace)

                            End Try

                        Catch ex As Exception

                            ' Mark as errored
                            pjPrintJob.MarkAsErrored(scConnection, "Failed to load label format." & vbCrLf & ex.GetType.Name & ": " & ex.Message)
                            ' Covers creating LabelPrinting from the label file and setting its
                            ' properties.
                            LogError("Failed to load label format.", ex)

                        End Try

                    End Using

                Catch ex As Exception

                    ' Mark as errored
                    pjPrintJob.MarkAsErrored(scConnection, "Failed to transform label data." & vbCrLf & ex.GetType.Name & ": " & ex.Message)
                    ' Covers TransformLabelData and the disposal of its table.
                    LogError("Failed to transform label data.", ex)

                End Try

            End Using

        Catch ex As Exception

            ' Mark as errored
            pjPrintJob.MarkAsErrored(scConnection, "Failed to load label data." & vbCrLf & ex.GetType.Name & ": " & ex.Message)
            ' Covers GetLabelData. This catch also runs if a MarkAsErrored call in an inner catch
            ' throws, which marks the job a second time with this message.
            LogError("Failed to load label data.", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Helper function to print a report
    ''' </summary>
    ''' <param name="scConnectionPCS"></param>
    ''' <param name="pjPrintJob"></param>
    ''' <remarks></remarks>
    Private Sub PrintReport(ByVal scConnectionPCS As SqlClient.SqlConnection, ByVal pjPrintJob As PrintJob)

        ' Wrap the whole thing in another try/catch to catch any failures with the label preparation
        Try

            ' Load label data
            Using dtData As DataTable = pjPrintJob.GetLabelData()

                ' Wrap the label data transformation in try/catch
                Try

                    ' Perform label data transformation
                    Using dtLabels As DataTable = pjPrintJob.TransformLabelData(dtData)

                        ' Wrap the printing in its own try/catch to catch any problems with printing
                        Try

                            ' Delete existing temp
                            DeleteCrystalTempFiles()

                            ' Print label
                            Dim rpReport As New ReportPrinting(IO.Path.Combine(g_Settings.LabelPath, pjPrintJob.LabelFileName))

                            ' Printer
                            rpReport.Printer = pjPrintJob.PrinterName

                            ' Num copies
                            rpReport.Copies = pjPrintJob.LabelCopies * pjPrintJob.Copies

                            ' Set data source
                            rpReport.DataSource = dtLabels

                            ' Print
                            Try

                                rpReport.Print()
                                ' As with labels, a failure here marks a report that already
                                ' printed as errored.
                                pjPrintJob.MarkAsPrinted(scConnectionPCS)
                                LogInfo("Printed job ID " & pjPrintJob.ID.ToString())

                            Catch ex As Exception

                                ' Mark as errored
                                pjPrintJob.MarkAsErrored(scConnectionPCS, "Failed to print report." & vbCrLf & ex.GetType.Name & ": " & ex.Message)
                                LogError("Failed to print report.", ex)

                            End Try

                        Catch ex As Exception

                            ' Mark as errored
                            pjPrintJob.MarkAsErrored(scConnectionPCS, "Failed to load report document." & vbCrLf & ex.GetType.Name & ": " & ex.Message)
                            ' This stage also wraps DeleteCrystalTempFiles, so a temp-file failure
                            ' is recorded as a report document load failure.
                            LogError("Failed to load report document.", ex)

                        End Try

                    End Using

                Catch ex As Exception

                    ' Mark as errored
                    pjPrintJob.MarkAsErrored(scConnectionPCS, "Failed to transform report data." & vbCrLf & ex.GetType.Name & ": " & ex.Message)
                    LogError("Failed to transform report data.", ex)

                End Try

            End Using

        Catch ex As Exception

            ' Mark as errored
            pjPrintJob.MarkAsErrored(scConnectionPCS, "Failed to load report data." & vbCrLf & ex.GetType.Name & ": " & ex.Message)
            LogError("Failed to load report data.", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Helper function to print an Valtatia Transport label
    ''' </summary>
    ''' <param name="scConnection"></param>
    ''' <param name="pjPrintJob"></param>
    ''' <remarks></remarks>
    Private Sub PrintExLabel(ByVal scConnection As SqlClient.SqlConnection, ByVal pjPrintJob As PrintJob)

        ' Wrap the whole thing in another try/catch to catch any failures with the label preparation
        Try

            ' Load label data
            Using dtData As DataTable = pjPrintJob.GetLabelData()

                ' Check the rows count and throw an execption if necessary
                If (dtData.Rows.Count < 1) Then Throw New Exception("DataTable has no available rows.")

                ' Wrap the label data transformation in try/catch
                Try

                    ' Wrap the printing in its own try/catch to catch any problems with printing
                    Try

                        ' Print label
                        Dim lpExLabel As New ExLabelPrinting

                        ' Set the label file path
                        lpExLabel.ExLabelFilePath = IO.Path.Combine(g_Settings.LabelPath, pjPrintJob.LabelFileName)

                        ' Set the specific printer to use for printing
                        lpExLabel.PrinterName = pjPrintJob.PrinterName

                        ' Set the number of copies
                        lpExLabel.NumberOfCopies = pjPrintJob.LabelCopies * pjPrintJob.Copies

                        'Log the Priter Name
                        LogInfo("Printer " & pjPrintJob.PrinterName)

                        ' Print
                        lpExLabel.PrintLabel(dtData, "", True)
                        ' The raw table from GetLabelData is printed without TransformLabelData,
                        ' unlike the .tl and .rpt paths.
                        pjPrintJob.MarkAsPrinted(scConnection)
                        LogInfo("Printed job ID " & pjPrintJob.ID.ToString())

                    Catch ex As Exception

                        ' Mark as errored
                        pjPrintJob.MarkAsErrored(scConnection, "Failed to print label." & vbCrLf & ex.GetType.Name & ": " & ex.Message)
                        LogError("Failed to print label.", ex)

                    End Try

                Catch ex As Exception

                    ' Mark as errored
                    pjPrintJob.MarkAsErrored(scConnection, "Failed to transform label data." & vbCrLf & ex.GetType.Name & ": " & ex.Message)
                    ' No transformation runs in this block, so this catch is reached only if the
                    ' inner catch itself throws.
                    LogError("Failed to transform label data.", ex)

                End Try

            End Using

        Catch ex As Exception

            ' Mark as errored
            pjPrintJob.MarkAsErrored(scConnection, "Failed to load label data." & vbCrLf & ex.GetType.Name & ": " & ex.Message)
            ' Also reached when GetLabelData returns no rows, because that check throws inside
            ' this block.
            LogError("Failed to load label data.", ex)

        End Try

    End Sub

#Region " IDisposable Support "

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_blnDisposed Then

            If disposing Then

                ' Dispose of the polling timer.
                If (Not m_tPollingTimer Is Nothing) Then
                    ' Disposing the timer stops future ticks but does not wait for a tick already
                    ' running. The timer goes before the mutex so no new tick starts after the
                    ' mutex is gone.
                    m_tPollingTimer.Dispose()
                    m_tPollingTimer = Nothing
                End If

                ' Dispose of the polling mutex.
                If (Not m_mPolling Is Nothing) Then
                    m_mPolling.Dispose()
                    m_mPolling = Nothing
                End If

                LogInfo("Released service processor")

            End If

        End If
        ' The flag makes any later call to Dispose do nothing.
        Me.m_blnDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
    End Sub

#End Region


End Class
