Imports NLog
Imports System.Runtime.InteropServices

Namespace VALSALOR.Tools.ProcessMonitoring
  ''' <summary>
  ''' Shared helpers to identify processes, find parents through ntdll, and kill process trees.
  ''' </summary>
  Public Class ProcessExtensions

    Public Structure ProcessNameAndId
      Public Id As Integer
      Public Name As String
      Public ReadOnly Property DisplayText As String
        Get
          ' Name first, then id, e.g. "notepad (1234)".
          Return String.Format("{1} ({0})", Id, Name)
        End Get
      End Property

      Public Overrides Function ToString() As String
        Return DisplayText
      End Function
      Public Shared ReadOnly Property Empty As ProcessNameAndId
        Get
          Return New ProcessNameAndId() With {.Id = 0, .Name = ""}
        End Get
      End Property

      Public Overloads Function Equals(ByVal other As ProcessNameAndId) As Boolean
        If other.Id <> Id OrElse Not Object.Equals(other.Name, Name) Then Return False
        Return True
      End Function

      Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If Object.ReferenceEquals(Nothing, obj) Then Return False
        ' Requires the exact type. Boxed values of other types never compare equal.
        If Not Object.Equals(obj.[GetType](), GetType(ProcessNameAndId)) Then Return False
        Return Equals(DirectCast(obj, ProcessNameAndId))
      End Function

      Public Overrides Function GetHashCode() As Integer
        Dim result As Integer = Id
        ' A Nothing name contributes nothing, so the hash is then just Id.
        If Name IsNot Nothing Then result = (result * 397) Xor Name.GetHashCode()
        Return result
      End Function

      Public Shared Operator =(ByVal left As ProcessNameAndId, ByVal right As ProcessNameAndId) As Boolean
        Return left.Equals(right)
      End Operator
      Public Shared Operator <>(ByVal left As ProcessNameAndId, ByVal right As ProcessNameAndId) As Boolean
        Return Not left.Equals(right)
      End Operator
    End Structure

    ''' <summary>
    ''' Shared by all callers and only ever added to. A process whose lookup threw once is skipped
    ''' on every later lookup, keyed by name and id.
    ''' </summary>
    Private Shared ReadOnly invalidProcessHandles As New Generic.List(Of ProcessNameAndId)

    <StructLayout(LayoutKind.Sequential)>
    Private Structure PROCESS_BASIC_INFORMATION
      Public ExitStatus As IntPtr
      Public PebBaseAddress As IntPtr
      Public AffinityMask As IntPtr
      Public BasePriority As IntPtr
      Public UniqueProcessId As IntPtr
      Public InheritedFromUniqueProcessId As IntPtr
    End Structure

    ''' <summary>
    ''' Information class 0 returns basic information, whose InheritedFromUniqueProcessId is the
    ''' parent's id.
    ''' </summary>
    Private Declare Function NtQueryInformationProcess Lib "ntdll.dll" (
          ByVal processHandle As IntPtr,
          ByVal processInformationClass As Integer,
          ByRef processInformation As PROCESS_BASIC_INFORMATION,
          ByVal processInformationLength As Integer,
          ByVal returnLength As Integer) As Integer

    ''' <summary>
    ''' Returns a struct of process name and id.
    ''' </summary>
    ''' <param name="process">The Process to get the name and the id from.</param>
    ''' <returns>On success, returns a struct with the Process-Name and Id.
    ''' Returns an empty struct if an error occurs.</returns>
    Public Shared Function GetProcessNameAndId(ByVal process As Process) As ProcessNameAndId
      If process IsNot Nothing Then
        Try
          Return New ProcessNameAndId With {
              .Id = process.Id,
              .Name = process.ProcessName}
        Catch ex As Exception
          ' The process has exited or cannot be read: the empty struct below.
        End Try
      End If

      ' Nothing for a structure is Id 0 with Name Nothing. That is not equal to Empty, whose Name
      ' is "".
      Return Nothing
    End Function

    ''' <summary>
    ''' Returns the Name and Id of a process.
    ''' </summary>
    Public Shared Function GetProcessNamesAndIds(ByVal processes As IEnumerable(Of Process)) As IList(Of ProcessNameAndId)
      Dim procNamesAndIds As New List(Of ProcessNameAndId)
      For Each proc As Process In processes
        procNamesAndIds.Add(GetProcessNameAndId(proc))
      Next
      Return procNamesAndIds
    End Function

    ''' <summary>
    ''' Returns the parent process or NULL if an error occurred.
    ''' </summary>
    ''' <param name="process">The Process to get the parent for.</param>
    ''' <returns>The parent Process or nothing
    '''
    ''' Returns a Process Object if a parent process was found, else nothing.
    ''' </returns>
    ''' <remarks>This does only work for processes this user has access to
    ''' Which is pretty much everything if we are runt as Admin.</remarks>
    Public Shared Function GetParentProcess(ByVal process As Process) As Process
      Dim parentProcess As Process = Nothing
      Try
        Dim basicInfo As PROCESS_BASIC_INFORMATION
        Dim retLength As Integer
        If Not invalidProcessHandles.Contains(GetProcessNameAndId(process)) Then
          Call NtQueryInformationProcess(
              process.Handle,
              0,
              basicInfo,
              Marshal.SizeOf(GetType(PROCESS_BASIC_INFORMATION)),
              retLength)
          ' Throws if no process with the parent id is running. The catch then lists this child as
          ' invalid, and later lookups for it return Nothing.
          parentProcess = Process.GetProcessById(basicInfo.InheritedFromUniqueProcessId.ToInt32())
        End If
      Catch ex As Exception
        invalidProcessHandles.Add(GetProcessNameAndId(process))
        parentProcess = Nothing
      End Try

      Return parentProcess
    End Function

    ''' <summary>
    ''' Returns a list of processes whose parent process objects match the reference specified in parentProcess.
    ''' </summary>
    ''' <remarks>This will fail for processes the current user does not have permission to list.</remarks>
    Public Shared Function GetChildProcesses(ByVal parentProcess As Process) As IList(Of Process)
      Dim childProcesses As New List(Of Process)
      For Each proc As Process In Process.GetProcesses()
        Dim potentialParentProcess As Process = GetParentProcess(proc)

        ' Queries the parent of every running process. The cost grows with the system's process
        ' count.
        If potentialParentProcess IsNot Nothing AndAlso potentialParentProcess.Id = parentProcess.Id Then
          childProcesses.Add(proc)
        Else
          proc.Dispose()
        End If
        If potentialParentProcess IsNot Nothing Then potentialParentProcess.Dispose()
      Next

      Return childProcesses
    End Function

    ''' <summary>
    ''' Root first, then each child's subtree depth-first. Every node re-enumerates all processes.
    ''' </summary>
    Public Shared Function GetProcessTree(ByVal rootProcess As Process) As IList(Of Process)
      Dim allProcs As New List(Of Process)
      allProcs.Add(rootProcess)

      For Each childProcess As Process In GetChildProcesses(rootProcess)
        allProcs.AddRange(GetProcessTree(childProcess))
      Next

      Return allProcs
    End Function

    Public Shared Sub KillAndDisposeProcess(ByVal process As Process)

      If process IsNot Nothing AndAlso Not process.HasExited Then
        process.Kill()
      End If
    End Sub

    Public Shared Sub KillProcessTree(ByVal rootProcess As Process)
      If rootProcess IsNot Nothing Then
        Dim procList As IList(Of Process) = GetProcessTree(rootProcess)
        For Each proc As Process In procList
          ' Reference comparison excludes the root instance that GetProcessTree added first, so
          ' descendants die before the root.
          If proc IsNot rootProcess Then
            KillAndDisposeProcess(proc)
          End If
        Next
        KillAndDisposeProcess(rootProcess)
      End If
    End Sub


  End Class
End Namespace
