Imports System.IO

Namespace Global.Valtatia.Logging

    ''' <summary>
    ''' In rising order: a listener passes its minimum level and the ones above it.
    ''' </summary>
    Public Enum LogLevel
        Debug
        Info
        Warning
        [Error]
    End Enum

    Public Interface ILogListener
        Sub WriteEntry(ByVal llLevel As LogLevel, ByVal strMessage As String, ByVal exError As Exception)
    End Interface

    ''' <summary>
    ''' Hands every entry to each registered listener. Entries come from the UI thread, timers and
    ''' the thread pool, so the listener list is locked.
    ''' </summary>
    Public Module Log
        Private ReadOnly m_lstListeners As New List(Of ILogListener)

        Public Sub AddListener(ByVal llListener As ILogListener)
            SyncLock m_lstListeners
                m_lstListeners.Add(llListener)
            End SyncLock
        End Sub

        Public Sub RemoveListener(ByVal llListener As ILogListener)
            SyncLock m_lstListeners
                m_lstListeners.Remove(llListener)
            End SyncLock
        End Sub

        Public Sub LogDebug(ByVal strMessage As String)
            WriteEntry(LogLevel.Debug, strMessage, Nothing)
        End Sub

        Public Sub LogInfo(ByVal strMessage As String)
            WriteEntry(LogLevel.Info, strMessage, Nothing)
        End Sub

        Public Sub LogError(ByVal strMessage As String, Optional ByVal exError As Exception = Nothing)
            WriteEntry(LogLevel.Error, strMessage, exError)
        End Sub

        Private Sub WriteEntry(ByVal llLevel As LogLevel, ByVal strMessage As String, ByVal exError As Exception)
            Dim arrListeners() As ILogListener
            SyncLock m_lstListeners
                arrListeners = m_lstListeners.ToArray()
            End SyncLock
            For Each llListener As ILogListener In arrListeners
                llListener.WriteEntry(llLevel, strMessage, exError)
            Next
        End Sub

        ''' <summary>
        ''' One line per entry; an exception adds its type, message and stack on the lines below.
        ''' </summary>
        Friend Function FormatEntry(ByVal llLevel As LogLevel, ByVal strMessage As String, ByVal exError As Exception) As String
            Dim strLine As String = Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & llLevel.ToString().ToUpper() & " " & strMessage
            If exError IsNot Nothing Then
                strLine &= Environment.NewLine & exError.GetType().FullName & ": " & exError.Message & Environment.NewLine & exError.StackTrace
            End If
            Return strLine
        End Function
    End Module

    ''' <summary>
    ''' Appends entries at or above MinLogLevel to PREFIX_yyyyMMdd.log in the folder.
    ''' </summary>
    Public Class FileLogListener
        Implements ILogListener

        Private ReadOnly m_strFolder As String
        Private ReadOnly m_strPrefix As String

        Public Property MinLogLevel As LogLevel

        Public Sub New(ByVal llMinLogLevel As LogLevel, ByVal strFolder As String, ByVal strPrefix As String)
            MinLogLevel = llMinLogLevel
            m_strFolder = strFolder
            m_strPrefix = strPrefix
        End Sub

        Public Sub WriteEntry(ByVal llLevel As LogLevel, ByVal strMessage As String, ByVal exError As Exception) Implements ILogListener.WriteEntry
            If llLevel < MinLogLevel Then Return
            SyncLock Me
                Directory.CreateDirectory(m_strFolder)
                File.AppendAllText(Path.Combine(m_strFolder, m_strPrefix & "_" & Today.ToString("yyyyMMdd") & ".log"),
                                   FormatEntry(llLevel, strMessage, exError) & Environment.NewLine)
            End SyncLock
        End Sub
    End Class

    ''' <summary>
    ''' Shows the log entries in a window. The control registers itself with Log when it is created
    ''' and leaves when it is disposed; entries from other threads are passed to the UI thread.
    ''' </summary>
    Public Class ScreenLogListener
        Inherits ListBox
        Implements ILogListener

        Public Sub New()
            Me.IntegralHeight = False
            Me.HorizontalScrollbar = True
            Log.AddListener(Me)
        End Sub

        Public Sub WriteEntry(ByVal llLevel As LogLevel, ByVal strMessage As String, ByVal exError As Exception) Implements ILogListener.WriteEntry
            Dim strEntry As String = FormatEntry(llLevel, strMessage, exError)
            If Me.IsHandleCreated Then
                Try
                    Me.BeginInvoke(New Action(Of String)(AddressOf AddEntry), strEntry)
                Catch exClosed As InvalidOperationException
                    ' The window closed while the entry was on its way.
                End Try
            Else
                AddEntry(strEntry)
            End If
        End Sub

        Private Sub AddEntry(ByVal strEntry As String)
            For Each strLine As String In strEntry.Split(New String() {Environment.NewLine}, StringSplitOptions.None)
                Me.Items.Add(strLine)
            Next
            Me.TopIndex = Me.Items.Count - 1
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Log.RemoveListener(Me)
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
