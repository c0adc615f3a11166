''' <summary>
''' Holds the fixed identifiers this module exchanges with its host: the task type, the runner
''' module, the two result types, the recording type and the PNG media format. Each property parses
''' its string constant into a new Guid on every read.
''' </summary>
Public Class GlobalConstants

    Private Const m_TaskTypeID As String = "{0B602767-8CBE-4CEB-834C-87E06D9B85A5}"
    ''' <summary>
    ''' Changing a constant string changes the Guid every caller receives, including the type IDs
    ''' that frmTaskRunner attaches to its results and recordings.
    ''' </summary>
    Public Shared ReadOnly Property TaskTypeID() As Guid
        Get
            Return New Guid(m_TaskTypeID)
        End Get
    End Property

    Private Const m_TaskRunnerTaskModuleID As String = "{05956287-0E92-4033-8B96-B7C718B6CF83}"
    Public Shared ReadOnly Property TaskRunnerTaskModuleID() As Guid
        Get
            Return New Guid(m_TaskRunnerTaskModuleID)
        End Get
    End Property

    Private Const m_TaskResultType_GuessTheDigit As String = "{EC21578C-FDA6-414E-BDB8-2D120E8C7662}"
    Public Shared ReadOnly Property TaskResultType_GuessTheDigit() As Guid
        Get
            Return New Guid(m_TaskResultType_GuessTheDigit)
        End Get
    End Property

    Private Const m_TaskResultType_CustomResult As String = "{FD06A432-21F4-45BC-B2EE-A4D5118F82EC}"
    Public Shared ReadOnly Property TaskResultType_CustomResult() As Guid
        Get
            Return New Guid(m_TaskResultType_CustomResult)
        End Get
    End Property

    Private Const m_TaskRecordingType_GuessTheDigit As String = "{BE3AFED3-D952-4CEF-9289-D910BA4437CD}"
    Public Shared ReadOnly Property TaskRecordingType_GuessTheDigit() As Guid
        Get
            Return New Guid(m_TaskRecordingType_GuessTheDigit)
        End Get
    End Property

    Private Const m_MediaItemFormat_PNG As String = "{CF6DD4D0-34E1-4AD9-BD6D-8E963C451CB9}"
    Public Shared ReadOnly Property MediaItemFormat_PNG() As Guid
        Get
            Return New Guid(m_MediaItemFormat_PNG)
        End Get
    End Property


End Class
