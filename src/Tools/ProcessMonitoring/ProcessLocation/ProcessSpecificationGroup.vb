Imports System.Text

Namespace VALSALOR.Tools.ProcessMonitoring.ProcessLocation

    ''' Group-Class to test (logically) multiple process-specifications
    ''' matches, if all specifications that were added do match
    Public Class ProcessSpecificationGroup
        Implements IProcessSpecification
#Region "Fields"

        ''' Gruppenmember
        Private processSpecifications As New List(Of IProcessSpecification)

#End Region 'Fields

#Region "Constructors"

        ''' Konstruktor (ohne member-spec.)
        Public Sub New()

        End Sub


        ''' Konstruktor (initial 1 spec)
        Public Sub New(processSpecification As IProcessSpecification)
            ' Members are checked in the order they were added.
            Me.Add(processSpecification)
        End Sub


        ''' Konstruktor (initial 2 specs)
        Public Sub New(processSpecification As IProcessSpecification, processSpecification2 As IProcessSpecification)
            Me.New(processSpecification)
            Me.Add(processSpecification2)
        End Sub


        ''' Konstruktor (initial 3 specs)
        Public Sub New(processSpecification As IProcessSpecification, processSpecification2 As IProcessSpecification, processSpecification3 As IProcessSpecification)
            Me.New(processSpecification, processSpecification2)
            Me.Add(processSpecification3)
        End Sub


#End Region 'Constructors

#Region "Methods"

        ''' Fügt processSpecification member hinzu
        Public Sub Add(processSpecification As IProcessSpecification)
            ' There is no duplicate check. Adding the same rule twice only repeats its test.
            processSpecifications.Add(processSpecification)
        End Sub

        ''' Gibt zurück, ob alle processSpecification member auf den Prozess zutreffen (bool)
        Public Function Matches(process As Process) As Boolean Implements IProcessSpecification.Matches
            ' Logical AND that stops at the first failing member. An empty group returns False,
            ' never True.
            For Each processSpec As IProcessSpecification In processSpecifications
                ' Eine Spezifikation passt nicht -> kein Treffer
                If Not processSpec.Matches(process) Then
                    Return False
                End If
            Next

            ' sichergehen, dass in der Tat Spezifikationen hinzugefügt wurden, sonst nie true zurückliefern!
            Return processSpecifications.Count > 0
        End Function

        ''' Bildet Prozessfindungs-Regeln für Debug als string ab
        Public Overrides Function ToString() As String
            ' Members are joined with "/", so three rules give "a/b/c". An empty group gives an
            ' empty string.
            Dim result As New StringBuilder

            For Each processSpec As IProcessSpecification In processSpecifications
                If result.Length > 0 Then
                    result.Append("/")
                End If
                result.Append(processSpec.ToString)
            Next

            Return result.ToString
        End Function

#End Region 'Methods

    End Class

End Namespace
