Imports VALSALOR.Tools.ProcessMonitoring.Configuration

Namespace VALSALOR.Tools.ProcessMonitoring.ProcessLocation

    ''' Interface für Factories, die Prozess-Spezifikationen erzeugen
    Public Interface IProcessSpecificationFactory

        ''' <summary>
        ''' Builds a specification the locator can match from the settings.
        ''' </summary>
        Function GetProcessSpecification(processSpecificationConfiguration As ProcessSpecification) As IProcessSpecification

    End Interface

    ''' <summary>
    ''' The result is always a ProcessSpecificationGroup, possibly empty.
    ''' </summary>
    Public Class ProcessSpecificationFactory
        Implements IProcessSpecificationFactory

#Region "Methods"

        ''' Erzeugt aus der Konfiguration die Prozess-Spezifikation
        ''' <param name="cfg">Konfiguration der Prozess-Spezifikation</param>
        Public Function GetProcessSpecification(cfg As ProcessSpecification) As IProcessSpecification Implements IProcessSpecificationFactory.GetProcessSpecification
            ' Process-Spezifikations-Group definieren, die alle enthaltenen Prozessspezifikationen prüft.
            Dim processSpecifications As ProcessSpecificationGroup = New ProcessSpecificationGroup()

            ' Welche Process-Specifications werden definiert?
            ' Zuerst auf ProcessID prüfen (kann auch nicht gesetzt sein)
            If cfg.ProcessId <> -1 Then
                ' -1 means no id is set. An id rule excludes the name and parent rules.
                processSpecifications.Add(New ProcessByIdSpecification(cfg.ProcessId))
            ElseIf cfg.ProcessName <> "" Then
                ' + Auswählbar ist: ProcessName
                processSpecifications.Add(New ProcessByNameSpecification(cfg.ProcessName))
                ' Wenn nach Name, dann evt. auch nach Elternprozess.
                processSpecifications.Add(New ProcessByParentSpecification(cfg.parentProcessId))
            End If


            ' The group needs all members to match, so name and parent must both fit. When neither
            ' id nor name is set, the group is empty.
            Return processSpecifications
        End Function

#End Region 'Methods


    End Class

End Namespace
