Namespace FileTransactionManagement

    ''' ************************************************************************
    ''' <summary>
    ''' This abstract class holds the base definition and functionality of a file
    ''' transaction action.
    ''' </summary>
    ''' ************************************************************************
    Friend MustInherit Class FileTransactionAction

#Region "fields section"
        ''' ------------------------------------------------------------------------
        ''' <summary>
        ''' Size of the progress that must be done to complete this action.
        '''        -1 indicates that the length was not known at this time.
        ''' </summary>
        ''' ------------------------------------------------------------------------
        Protected m_ProgressLength As Long

        ''' ------------------------------------------------------------------------
        ''' <summary>
        ''' Progress message.
        ''' </summary>
        ''' ------------------------------------------------------------------------
        Protected m_ProgressMessage As String
#End Region

#Region "Delegate Section"
        ''' ============================================================================
        ''' <summary>
        ''' The delegate used for providing progress updates from an action during 
        ''' processing.
        ''' </summary>
        ''' <param name="i_LengthDone">Progress amount that has been done in this action</param>
        ''' <param name="i_ProgressMessage">Progress message</param>
        ''' <param name="i_IsInMidAction">Indicates if progress in mid-action</param>
        ''' <remarks></remarks>
        ''' ============================================================================
        Public Delegate Sub ActionProgressCallback(ByVal i_LengthDone As Long, ByVal i_ProgressMessage As String, ByVal i_IsInMidAction As Boolean)

#End Region

#Region "Constructor Section"

        ''' ========================================================================
        ''' <summary>
        ''' Class constructor.
        ''' This sets to default values. 
        ''' </summary>
        ''' <param name="i_Size">Size of this progress action</param>
        ''' <param name="i_ProgressMessage">Progress message</param>
        ''' <remarks></remarks>
        ''' ========================================================================
        Public Sub New(ByVal i_Size As Long, ByVal i_ProgressMessage As String)
            ' Each action does its work in Process while the DB transaction runs and is then ended
            ' by either Commit or Rollback. i_Size may be -1 when the length is not yet known; the
            ' action then handles the change of progress itself, so -1 must not be added into a
            ' total as a real length.
            m_ProgressLength = i_Size
            ' Protected, so subclasses can replace the message while they run.
            m_ProgressMessage = i_ProgressMessage
        End Sub

#End Region

#Region "Properties"

        ''' ============================================================================
        ''' <summary>
        ''' Size of the progress that must be done to complete this action.
        ''' -1 is returned if the length is not known at this time. When this is the case
        ''' the action will manage the change in progress to to the changed length
        ''' value.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' ============================================================================
        Public ReadOnly Property ProgressLength() As Long
            Get
                ProgressLength = m_ProgressLength
            End Get
        End Property

        ''' ============================================================================
        ''' <summary>
        ''' Progress message returned by the action. 
        ''' The progress message will describe, if possible, the current action and 
        ''' its progress.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' ============================================================================
        Public ReadOnly Property ProgressMessage() As String
            Get
                ProgressMessage = m_ProgressMessage
            End Get
        End Property

#End Region

#Region "Public Methods"

        ''' ========================================================================
        ''' <summary>
        ''' Process the action. This should be done during the DB transaction.
        ''' </summary>
        ''' <param name="i_ActionProgressCallback">Callback method for progress updates</param>
        ''' <remarks></remarks>
        ''' ========================================================================
        Public MustOverride Sub Process(ByVal i_ActionProgressCallback As ActionProgressCallback)

        ''' ========================================================================
        ''' <summary>
        ''' Commit the action. This should be done at the end of the DB transaction
        ''' AFTER the DB transaction has been successfully committed.
        ''' </summary>
        ''' <remarks></remarks>
        ''' ========================================================================
        Public MustOverride Sub Commit()

        ''' ========================================================================
        ''' <summary>
        ''' Rollback the action. This should be done at the end of a DB transaction
        ''' if the DB transaction has failed and needs to be rolled back.
        ''' </summary>
        ''' <remarks></remarks>
        ''' ========================================================================
        Public MustOverride Sub Rollback()

#End Region

    End Class

End Namespace
