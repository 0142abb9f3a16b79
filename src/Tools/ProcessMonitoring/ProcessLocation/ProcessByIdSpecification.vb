Imports VALSALOR.Tools.ProcessMonitoring
Imports System.Diagnostics
Imports NLog

Namespace VALSALOR.Tools.ProcessMonitoring.ProcessLocation

  ''' <summary>
  ''' This class represents a matching specification for IProcessLocator: a specification to match a process by its ID.
  ''' </summary>

  Public Class ProcessByIdSpecification
    Implements IProcessSpecification

    Private Shared ReadOnly log As Logger = LogManager.GetCurrentClassLogger()

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="processId">The ID of the process which should be matched.</param>
    ''' <remarks>The processId must be a positive non-zero integer.</remarks>
    Public Sub New(ByVal processId As Integer)
      Me.processId = processId
    End Sub

    Private processId As Integer

    ''' <summary>
    ''' Matches only when the id is equal and the process is still running. Any exception, for
    ''' example from HasExited, yields False.
    ''' </summary>
    Public Function Matches(process As Process) As Boolean Implements IProcessSpecification.Matches
      Try
        If process IsNot Nothing Then
          If process.Id = processId Then
            If Not process.HasExited Then
              ' Only a match is logged at Debug. Every other outcome goes to Trace.
              log.Debug("process with ID {0} found", processId)
              Return True
            Else
              log.Trace("the process with ID {0} which matched has exited previously", processId)
            End If
          Else
            log.Trace("process with ID {0} does not match ID {1}", process.Id, processId)
          End If
        Else
          log.Trace("process to match with ID [{0}] is nothing", processId)
        End If
        Return False
      Catch ex As Exception
        'Note: e.g. if process has no process id because the process has terminated already, you will get an "Cannot process request because the process has exited."
        Return False
      End Try
    End Function

    Public Overrides Function ToString() As String
      Return String.Format("ProcessID={0}", processId)
    End Function
  End Class

End Namespace
