Imports VALSALOR.Tools.ProcessMonitoring
Imports System.Diagnostics
Imports NLog

Namespace VALSALOR.Tools.ProcessMonitoring.ProcessLocation

  ''' <summary>
  ''' This class represents a matching specification for IProcessLocator: a specification to match a process by the ID of its parent process.
  ''' </summary>

  Public Class ProcessByParentSpecification
    Implements IProcessSpecification

    Private Shared ReadOnly log As Logger = LogManager.GetCurrentClassLogger()

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="parentProcessId">Defines the process Id of the parent process.</param>
    Public Sub New(ByVal parentProcessId As Integer)
      Me.parentProcessId = parentProcessId
    End Sub

    Private parentProcessId As Integer

    ''' <param name="process">The process to match the specification against.</param>
    ''' <returns>Returns true if the ID fo the parentProcess equals the previously specified parentProcessId.</returns>
    ''' <remarks>If the parent process could not be created for any reason, the comparison value will be "0".</remarks>
    Public Function Matches(process As Process) As Boolean Implements IProcessSpecification.Matches
      ' parentProcessId -1 matches any process. 0 means the current process's own parent. Any
      ' other value is compared literally.
      If process IsNot Nothing Then
        Dim myParentId As Integer = 0
        ' The parent lookup runs before the -1 shortcut, so even the any-parent mode pays for the
        ' ntdll query.
        Dim myParentProc As Process = ProcessExtensions.GetParentProcess(process)
        If Not myParentProc Is Nothing Then myParentId = myParentProc.Id
        Dim compareParentId As Integer = 0
        If parentProcessId = -1 Then
          log.Trace("any process matches the any-parent-location, so Process with ID {0} does too.", process.Id)
          Return True
        ElseIf parentProcessId = 0 Then
          Dim myParent As Process = ProcessExtensions.GetParentProcess(System.Diagnostics.Process.GetCurrentProcess())
          If Not myParent Is Nothing Then compareParentId = myParent.Id
        Else
          compareParentId = parentProcessId
        End If

        ' An unknown parent leaves the id at 0. In mode 0, if the current process's parent is also
        ' unknown, both sides are 0 and the process matches.
        If myParentId = compareParentId Then
          log.Trace("process {0} with processId {1} and parentProcessId {2} matches parentProcessId", process.ProcessName, process.Id, myParentId)
          Return True
        Else
          log.Trace("process {0} with parent ProcessId {1} does not match parentProcessId {2}", process.ProcessName, myParentId, compareParentId)
        End If

      Else
        'no process found in the first round
        log.Trace("process to match with parentProcessId {0} is nothing", parentProcessId)
      End If

      Return False
    End Function

    Public Overrides Function ToString() As String
      Dim processIdentifier As String
      ' Mirrors the three modes of Matches.
      If parentProcessId = -1 Then
        processIdentifier = "any"
      ElseIf parentProcessId = 0 Then
        processIdentifier = "ownParent"
      Else
        processIdentifier = parentProcessId.ToString()
      End If
      Return String.Format("ProcessParentID={0}", processIdentifier)
    End Function
  End Class

End Namespace
