Namespace VALSALOR.Tools.ProcessMonitoring.ProcessLocation
    ''' Regel, die auf einen Prozess zutreffen kann
    Public Interface IProcessSpecification
        ''' <summary>
        ''' A single rule. Several rules are combined with ProcessSpecificationGroup.
        ''' </summary>
        Function Matches(process As Process) As Boolean
    End Interface
End Namespace
