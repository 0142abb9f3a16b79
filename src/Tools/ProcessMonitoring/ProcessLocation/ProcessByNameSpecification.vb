Imports VALSALOR.Tools.ProcessMonitoring
Imports System.Diagnostics
Imports NLog

Namespace VALSALOR.Tools.ProcessMonitoring.ProcessLocation


  ''' <summary>
  ''' This class represents a matching specification for IProcessLocator: a specification to match a process by its name.
  ''' </summary>

  Public Class ProcessByNameSpecification
    Implements IProcessSpecification

    Private Shared ReadOnly log As Logger = LogManager.GetCurrentClassLogger()

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="processName">The executable name of the process to be matched, e.g. [notepad] for the application "notepad.exe".</param>
    Public Sub New(ByVal processName As String)
      Me.processName = processName
    End Sub

    Private processName As String

    Public Function Matches(process As Process) As Boolean Implements IProcessSpecification.Matches
      Try
        If process IsNot Nothing Then
          ' ProcessName has no ".exe" extension, so the constructor must be given "notepad", not
          ' "notepad.exe".
          If process.ProcessName = processName Then
            If Not process.HasExited Then
              log.Debug("process with ID {0} matched the name [{1}]", process.Id, processName)
              ' A process that has exited never matches, even when its name matches.
              Return True
            Else
              log.Trace("the process with ID {0} which matched the name [{1}] has exited previously", process.Id, processName)
            End If
          Else
            log.Trace("process named [{0}] does not match [{1}]", process.ProcessName, processName)
          End If
        Else
          log.Trace("process to match with name [{0}] is nothing", processName)
        End If
        Return False
      Catch ex As Exception
        'Note: e.g. if process has no process name because the process has terminated already, you will get an "Cannot process request because the process has exited."
        Return False
      End Try
    End Function

    Public Overrides Function ToString() As String
      Return String.Format("ProcessName=[{0}]", processName)
    End Function
  End Class
End Namespace
