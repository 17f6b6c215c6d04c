' Wraps one job's link information as a row for an inventory report, exposing the job's own
' collections and the objects that reference it. The constructor sorts each referencing link into
' one of three lists by link type, so the reference properties are filled once and afterwards only
' read. Items sort by the job's fully qualified name, ignoring case.
Imports RenroTia.adTempus.Client
Imports RenroTia.adTempus.Client.Interfaces
Imports RenroTia.adTempus.Client.Collections
Imports RenroTia.adTempus.Shared

Imports DevExpress.XtraReports.UI

Public Class JobInventoryReportItem : Implements IComparable(Of JobInventoryReportItem)

    ''' <summary>
    ''' Every job-related property reads through this source, so it is set first in the constructor.
    ''' </summary>
    Private info As JobLinkInfo

    ''' <summary>
    ''' Lists are created with the instance, so the reference properties return an empty sequence
    ''' rather than Nothing when nothing references the job.
    ''' </summary>
    Private m_ReferencingJobConditions As List(Of ObjectLinkInfo) = New List(Of ObjectLinkInfo)
    Private m_ReferencingJobControlActions As List(Of ObjectLinkInfo) = New List(Of ObjectLinkInfo)
    Private m_ReferencingJobTriggers As List(Of ObjectLinkInfo) = New List(Of ObjectLinkInfo)

    Public ReadOnly Property Job As Job
        Get
            Return info.Job
        End Get
    End Property

    Public ReadOnly Property JobName As String
        Get
            Return Job.Name
        End Get
    End Property

    Public ReadOnly Property ReferencingJobConditions As IEnumerable(Of ObjectLinkInfo)
        Get
            Return m_ReferencingJobConditions
        End Get
    End Property

    Public ReadOnly Property ReferencingJobControlActions As IEnumerable(Of ObjectLinkInfo)
        Get
            Return m_ReferencingJobControlActions
        End Get
    End Property

    Public ReadOnly Property ReferencingJobTriggers As IEnumerable(Of ObjectLinkInfo)
        Get
            Return m_ReferencingJobTriggers
        End Get
    End Property

    Public Sub New(ByVal source As JobLinkInfo)
        info = source
        For Each match As ObjectLinkInfo In source.ReferencingObjects
            ' Links of any other type fall through and are dropped, and each link lands in at most
            ' one list.
            Select Case match.LinkType
                Case ObjectLinkType.JobCondition
                    m_ReferencingJobConditions.Add(match)
                Case ObjectLinkType.JobControlAction
                    m_ReferencingJobControlActions.Add(match)
                Case ObjectLinkType.JobTrigger
                    m_ReferencingJobTriggers.Add(match)
            End Select
        Next match
    End Sub

    Public ReadOnly Property Triggers As TriggerCollection
        Get
            Return Job.Triggers
        End Get
    End Property

    Public ReadOnly Property Steps As JobStepCollection
        Get
            Return Job.Steps
        End Get
    End Property

    Public ReadOnly Property Conditions As ConditionCollection
        Get
            Return Job.Conditions
        End Get
    End Property

    Public ReadOnly Property Agents As JobAgentJoinCollection
        Get
            Return Job.RemoteAgents
        End Get
    End Property

    Public ReadOnly Property Responses As ResponseCollection
        Get
            Return Job.Responses
        End Get
    End Property

    Public Function CompareTo(ByVal other As JobInventoryReportItem) As Integer Implements System.IComparable(Of JobInventoryReportItem).CompareTo
        ' Passing True makes the comparison case-insensitive, so two names differing only in case,
        ' such as A and a, compare as 0.
        Return String.Compare(Job.FullyQualifiedName, other.Job.FullyQualifiedName, True)
    End Function

End Class
