Imports System.ComponentModel
Imports System.Threading
Imports System.Diagnostics

Module modBackgroundwork

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to whatever instance is assigned
    ''' here. StartBackgroundWorker replaces this instance on every call.
    ''' </summary>
    Public WithEvents backgroundWorker As BackgroundWorker
    Public CurrentCPU, TotalCPU, CheckCPU As Integer
    ''' <summary>
    ''' ChkValue is a ten-slot ring of recent CPU samples. isIdle is the worker loop's output: True
    ''' while the averaged load stays at or below the chosen threshold.
    ''' </summary>
    Public CPUCores, ChkValue() As Integer
    Public isIdle As Boolean
    Public bTotalCount As Boolean
    Public bCancel As Boolean

    Function CountCPUCore() As Integer
        CountCPUCore = Environment.ProcessorCount
    End Function

    ''' <summary>
    ''' bTot picks the measure: True judges total machine load, and False judges total load minus
    ''' this process's share. ReDim resets all ten ring slots to zero, so the averaging starts fresh
    ''' on every start.
    ''' </summary>
    Sub StartBackgroundWorker(ByVal bTot As Boolean)
        bCancel = False

        backgroundWorker = Nothing
        CPUCores = CountCPUCore()
        backgroundWorker = New BackgroundWorker
        bTotalCount = bTot
        ReDim ChkValue(9)
        backgroundWorker.WorkerReportsProgress = True
        backgroundWorker.WorkerSupportsCancellation = True
        backgroundWorker.RunWorkerAsync()
    End Sub

    Sub StopBackgroundWorker()
        Try
            ' bCancel is set together with CancelAsync, and the loop checks both. If the worker
            ' was never started, the null access is swallowed by the empty Catch.
            If backgroundWorker.WorkerSupportsCancellation = True Or backgroundWorker.IsBusy = True Then
                bCancel = True
                backgroundWorker.CancelAsync()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub backgroundWorker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles backgroundWorker.DoWork
        Dim cpuPerformanceTotal As New System.Diagnostics.PerformanceCounter("Processor", "% Processor Time", "_Total")
        Dim cpuPerformanceGiljabi As New System.Diagnostics.PerformanceCounter("Process", "% Processor Time", Process.GetCurrentProcess.ProcessName)

        Dim strRecord As String
        Dim i, ValueCheck, CurveCheck, tmpChk, CheckValue As Integer
        Dim boolResult As Boolean

        'CPU 사용량 측정 부분
        strRecord = cpuPerformanceTotal.NextValue.ToString & "," & cpuPerformanceGiljabi.NextValue.ToString

        ValueCheck = 0 '나머지값 계산
        CurveCheck = 1 'Curve value 체크 
        If bTotalCount = True Then 'bTotal(True=Total,False=GiljabiSoft)
            ' These are the idle thresholds in percent: 40 for total load and 20 when this
            ' process's own load is subtracted.
            CheckValue = 40 'SampleCalue(idleＣPU)
        Else
            CheckValue = 20 'SampleCalue(idleＣPU)
        End If

        While True
            'Check per 0.45sec
            If bTotalCount = True Then
                ChkValue(ValueCheck Mod 10) = cpuPerformanceTotal.NextValue
            Else
                ' The per-process counter counts each core as 100%, so dividing it by CPUCores
                ' turns it into a share of the whole machine. For example, total 30 and own 40 on
                ' 4 cores gives 30 - 10 = 20. Assigning the result to the Integer slot rounds it.
                ChkValue(ValueCheck Mod 10) = (cpuPerformanceTotal.NextValue - (cpuPerformanceGiljabi.NextValue / CPUCores))
            End If

            boolResult = False
            tmpChk = 0
            For i = 0 To 9
                tmpChk = ChkValue(i) + tmpChk
            Next
            ' CurveCheck counts the samples taken so far, capped at 10. Unfilled slots are still
            ' zero, so early averages divide only by the samples taken: after samples 30, 30 and
            ' 30, the result is 90 / 3 = 30.
            CheckCPU = tmpChk / CurveCheck

            If CheckCPU > CheckValue Then
                isIdle = False
            Else
                isIdle = True
            End If

            ' ValueCheck keeps growing and wrapping, but the slot index always goes through Mod
            ' 10, so writes stay within slots 0 to 9.
            If ValueCheck > 10 Then
                ValueCheck = 0
            Else
                ValueCheck = ValueCheck + 1
            End If

            If CurveCheck < 10 Then
                CurveCheck = CurveCheck + 1
            End If

            Try
                ' Cancellation is checked once per pass, so a stop takes effect after at most one
                ' sampling pass. Both counters are disposed on every exit path.
                If backgroundWorker.CancellationPending = True Or bCancel = True Then
                    e.Cancel = True
                    cpuPerformanceTotal.Dispose() : cpuPerformanceGiljabi.Dispose()
                    Exit Sub
                End If
            Catch ex As Exception
                cpuPerformanceTotal.Dispose() : cpuPerformanceGiljabi.Dispose()
                Exit Sub
            End Try

            ' A 450 ms pause means the ten-slot window covers roughly the last 4.5 seconds of
            ' load.
            System.Threading.Thread.Sleep(450)
        End While
    End Sub

    Private Sub backgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles backgroundWorker.RunWorkerCompleted
    End Sub

    Private Sub backgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles backgroundWorker.ProgressChanged
    End Sub

End Module
