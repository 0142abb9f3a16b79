' Holds the outcome of one monitored process run: how it ended, its exit code, the termination
' reason, start and end times, and CPU and memory statistics. ToFile and FromFile round-trip an
' instance through an XML file using XmlSerializer, which writes and reads the public read/write
' properties.
Imports System.Xml.Serialization

Namespace VALSALOR.Tools.ProcessMonitoring.Results
    <Serializable()> _
        Public Class ProcessMonitoringResults

        Private EndType_lp As ProcessEndType
        Public Property EndType As ProcessEndType
            Get
                Return EndType_lp
            End Get
            Set(ByVal value As ProcessEndType)
                EndType_lp = value
            End Set
        End Property

        Private ExitCode_lp As Integer
        Public Property ExitCode As Integer
            Get
                Return ExitCode_lp
            End Get
            Set(ByVal value As Integer)
                ExitCode_lp = value
            End Set
        End Property

        Private TerminateReason_lp As String
        Public Property TerminateReason As String
            Get
                Return TerminateReason_lp
            End Get
            Set(ByVal value As String)
                TerminateReason_lp = value
            End Set
        End Property

        Private StartTime_lp As DateTime
        Public Property StartTime As DateTime
            Get
                Return StartTime_lp
            End Get
            Set(ByVal value As DateTime)
                StartTime_lp = value
            End Set
        End Property

        Private EndTime_lp As DateTime
        Public Property EndTime As DateTime
            Get
                Return EndTime_lp
            End Get
            Set(ByVal value As DateTime)
                EndTime_lp = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as MinMaxAverage values, so an empty sample set shows up as Min Double.MaxValue,
        ''' Max Double.MinValue and Average 0.
        ''' </summary>
        Public Property CpuUsagePercent As MinMaxAverage
        Public Property MemoryUsageKb As MinMaxAverage

        ''' <summary>
        ''' XmlSerializer needs this public parameterless constructor to create the instance in
        ''' FromFile.
        ''' </summary>
        Sub New()

        End Sub

        Sub New(ByVal endType As ProcessEndType, ByVal exitCode As Integer, ByVal terminateReason As String, ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal cpuUsagePercent As MinMaxAverage, ByVal memoryUsageKb As MinMaxAverage)
            Me.EndType = endType
            Me.ExitCode = exitCode
            Me.TerminateReason = terminateReason
            Me.StartTime = startTime
            Me.EndTime = endTime
            Me.CpuUsagePercent = cpuUsagePercent
            Me.MemoryUsageKb = memoryUsageKb
        End Sub

        ''' <summary>
        ''' Serializes using the runtime type, and the StreamWriter creates or overwrites the file.
        ''' Exceptions from opening or writing are caught and not rethrown, so the caller gets no
        ''' sign of failure.
        ''' </summary>
        Public Sub ToFile(ByVal fileDPNE As String)
            Dim xSerializer As New XmlSerializer(Me.GetType())
            Try
                Using fs As New System.IO.StreamWriter(fileDPNE)
                    xSerializer.Serialize(fs, Me)
                    fs.Close()
                End Using
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Returns Nothing when the file is missing, cannot be opened or does not hold a valid
        ''' serialized result, because every exception is caught; callers must check for Nothing.
        ''' </summary>
        Public Shared Function FromFile(ByVal fileDPNE As String) As ProcessMonitoringResults
            Dim res As ProcessMonitoringResults = Nothing
            Dim xSerializer As New XmlSerializer(GetType(ProcessMonitoringResults))
            Try
                Using fs As New System.IO.FileStream(fileDPNE, IO.FileMode.Open)
                    res = CType(xSerializer.Deserialize(fs), ProcessMonitoringResults)
                End Using
            Catch ex As Exception

            End Try
            Return res
        End Function

    End Class
End Namespace
