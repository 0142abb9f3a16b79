' Wraps a System.Diagnostics.Process and reports its memory, CPU usage, GUI responsiveness and
' threads. Initialize must be called first, since every member reads the stored process. Run
' starts one background thread that samples working set and private memory in megabytes ten times
' a second into two mirrored ring buffers, and the memory getters average the newest samples over
' a requested span. CPU usage is derived from TotalProcessorTime deltas between successive calls,
' and Dispose aborts the sampling thread.
Imports NLog
Namespace VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring
    Public Class ProcessStateProvider
        Implements IProcessStateProvider

        Private Shared ReadOnly log As Logger = LogManager.GetCurrentClassLogger

        Private process As Process
        ''' <summary>
        ''' Clamped to Environment.ProcessorCount in Initialize; GetCpuUsagePercent divides CPU time
        ''' by it.
        ''' </summary>
        Private processUsesNCores As Integer
        Private memoryAveragingThread As Threading.Thread

        Private Const memoryMeasureSeconds As Integer = 60
        Private Const memoryMeasureCountPerSecond As Integer = 10
        ''' <summary>
        ''' 60 s at 10 samples per second gives 600 slots per ring.
        ''' </summary>
        Private Const memoryMeasureCount As Integer = memoryMeasureSeconds * memoryMeasureCountPerSecond
        ''' <summary>
        ''' Index of the newest sample; it moves downward, so older samples sit at higher indices.
        ''' </summary>
        Private memoryMeasuresPointer As Integer = 0
        ''' <summary>
        ''' Each sample is stored at the pointer and again 600 slots higher, so a read of up to 600
        ''' consecutive entries starting at the pointer never wraps. With the pointer at 598,
        ''' reading 4 entries covers 598, 599, 600 and 601, where 600 and 601 mirror slots 0 and 1,
        ''' the next older samples.
        ''' </summary>
        Private totalMemoryMeasures(memoryMeasureCount * 2) As Double
        Private privateMemoryMeasures(memoryMeasureCount * 2) As Double

        Public Sub Initialize(ByVal process As System.Diagnostics.Process, processUsesNCores As Integer) Implements IProcessStateProvider.Initialize
            Me.process = process
            If processUsesNCores > Environment.ProcessorCount Then
                Me.processUsesNCores = Environment.ProcessorCount
            Else
                Me.processUsesNCores = processUsesNCores
            End If
        End Sub

        Public Sub Run() Implements IProcessStateProvider.Run
            If memoryAveragingThread Is Nothing Then
                memoryAveragingThread = New Threading.Thread(New Threading.ThreadStart(AddressOf Me.MemoryAveraging))
                memoryAveragingThread.Start()
            End If
        End Sub

        Private Sub MemoryAveraging()
            Try
                ' Every slot is prefilled with the first reading, so averages taken before the
                ' rings fill are not pulled toward zero.
                totalMemoryMeasures(0) = process.WorkingSet64 / 1024.0 / 1024.0
                privateMemoryMeasures(0) = process.PrivateMemorySize64 / 1024.0 / 1024.0
                For i As Integer = 1 To (memoryMeasureCount * 2) - 1
                    totalMemoryMeasures(i) = totalMemoryMeasures(0)
                    privateMemoryMeasures(i) = privateMemoryMeasures(0)
                Next

                Do
                    ' Refresh discards the Process object's cached values; without it WorkingSet64
                    ' and PrivateMemorySize64 would keep returning the first reading.
                    process.Refresh()
                    totalMemoryMeasures(memoryMeasuresPointer) = process.WorkingSet64 / 1024.0 / 1024.0
                    totalMemoryMeasures(memoryMeasuresPointer + memoryMeasureCount) = totalMemoryMeasures(memoryMeasuresPointer)

                    privateMemoryMeasures(memoryMeasuresPointer) = process.PrivateMemorySize64 / 1024.0 / 1024.0
                    privateMemoryMeasures(memoryMeasuresPointer + memoryMeasureCount) = privateMemoryMeasures(memoryMeasuresPointer)

                    Threading.Thread.Sleep(TimeSpan.FromSeconds(1 / memoryMeasureCountPerSecond))
                    ' Moving down after each write keeps the pointer on the newest sample; below
                    ' zero it wraps to 599. Once the process exits the loop ends and the rings
                    ' keep their last values.
                    memoryMeasuresPointer -= 1
                    If memoryMeasuresPointer < 0 Then
                        memoryMeasuresPointer = memoryMeasureCount - 1
                    End If
                Loop Until process.HasExited

            Catch ex As Threading.ThreadAbortException
                ' means we are in disposing, so we can handle the exception, as this thread should be destroyed
            Catch ex As Exception
                Dim msg As String = String.Format("Error collection memory statistics: {0}", ex.Message)
                log.WarnException(msg, ex)
            End Try
        End Sub

        Public Function GetTotalMemoryUsageMb(ByVal averageTimespan As TimeSpan) As Double Implements IProcessStateProvider.GetTotalMemoryUsageMb
            ' Example: 5 s gives 50 samples, and anything over 60 s is capped at 600. CInt rounds,
            ' so a span below 0.05 s gives 0 samples, the loop does not run, and 0 / 0 returns
            ' NaN.
            Dim requestedMeasureCount As Integer = CInt(averageTimespan.TotalSeconds * memoryMeasureCountPerSecond)
            If requestedMeasureCount > memoryMeasureCount Then requestedMeasureCount = memoryMeasureCount
            Dim sumOfTotalMemoryInMegaBytes As Double = 0
            ' Reads from the newest sample toward older ones; the mirrored upper half keeps the
            ' indices in range.
            For i As Integer = memoryMeasuresPointer To memoryMeasuresPointer + (requestedMeasureCount - 1)
                sumOfTotalMemoryInMegaBytes += totalMemoryMeasures(i)
            Next
            Return sumOfTotalMemoryInMegaBytes / requestedMeasureCount
        End Function

        Public Function GetPrivateMemoryUsageMb(ByVal averageTimespan As TimeSpan) As Double Implements IProcessStateProvider.GetPrivateMemoryUsageMb
            Dim requestedMeasureCount As Integer = CInt(averageTimespan.TotalSeconds * memoryMeasureCountPerSecond)
            If requestedMeasureCount > memoryMeasureCount Then requestedMeasureCount = memoryMeasureCount
            Dim sumOfPrivateMemorySizeWorkingSetInMegaBytes As Double = 0
            For i As Integer = memoryMeasuresPointer To memoryMeasuresPointer + (requestedMeasureCount - 1)
                sumOfPrivateMemorySizeWorkingSetInMegaBytes += privateMemoryMeasures(i)
            Next
            Return sumOfPrivateMemorySizeWorkingSetInMegaBytes / requestedMeasureCount
        End Function

        Public ReadOnly Property HasExited As Boolean Implements IProcessStateProvider.HasExited
            Get
                Return process.HasExited
            End Get
        End Property

        Public ReadOnly Property GuiIsResponding As Boolean Implements IProcessStateProvider.GuiIsResponding
            Get
                Return process.Responding
            End Get
        End Property

        ''' <summary>
        ''' Static locals keep the previous sample per instance, so the first call only records a
        ''' baseline and returns -1, as does any call after the process has exited. Example: 500 ms
        ''' of CPU time over 1000 ms of wall time with 2 cores is 250 ms per core, or 25%.
        ''' </summary>
        Public Function GetCpuUsagePercent() As Double Implements IProcessStateProvider.GetCpuUsagePercent
            Static sampleTime As Date = Date.MinValue
            Static lastAccumulatedProcessorTime As TimeSpan = TimeSpan.MinValue
            Dim cpuUsagePercent As Double = -1

            If process.HasExited Then Return cpuUsagePercent
            If lastAccumulatedProcessorTime <> TimeSpan.MinValue Then

                Try
                    Dim timeSinceLastSample As TimeSpan = Date.Now.Subtract(sampleTime)
                    Dim processorTimeUsageInThisSampleTime As TimeSpan = process.TotalProcessorTime.Subtract(lastAccumulatedProcessorTime)
                    Dim processorTimeUsagePerCore As TimeSpan = TimeSpan.FromMilliseconds(processorTimeUsageInThisSampleTime.TotalMilliseconds / processUsesNCores)
                    cpuUsagePercent = ((100D / timeSinceLastSample.TotalMilliseconds) * processorTimeUsagePerCore.TotalMilliseconds)
                Catch ex As Exception
                    Dim msg As String = String.Format("Error collection CPU statistics: {0}", ex.Message)
                    log.WarnException(msg, ex)
                End Try

            End If
            ' The baseline is updated even when the computation above failed, so the next call
            ' measures from now.
            Try
                sampleTime = Date.Now
                lastAccumulatedProcessorTime = process.TotalProcessorTime
            Catch ex As Exception
                Dim msg As String = String.Format("Error collection CPU statistics: {0}", ex.Message)
                log.WarnException(msg, ex)
            End Try

            Return cpuUsagePercent
        End Function

        ''' <summary>
        ''' Copies the current threads into a new list, so callers enumerate a snapshot.
        ''' </summary>
        Public Function GetProcessThreads() As System.Collections.Generic.IEnumerable(Of System.Diagnostics.ProcessThread) Implements IProcessStateProvider.GetProcessThreads
            Dim threadsToReturn As IList(Of ProcessThread) = New List(Of ProcessThread)(process.Threads.Count)
            For Each thread As System.Diagnostics.ProcessThread In process.Threads
                threadsToReturn.Add(thread)
            Next
            Return threadsToReturn
        End Function

        ''' <summary>
        ''' Abort raises ThreadAbortException in the sampling thread, which MemoryAveraging catches;
        ''' the Process itself is not disposed here.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If memoryAveragingThread IsNot Nothing Then
                memoryAveragingThread.Abort()
                memoryAveragingThread = Nothing
            End If
        End Sub

    End Class
End Namespace
