' Holds one task result as a type GUID plus a payload in memory, and serializes it. The layout is
' a format GUID, then TypeID, then the payload stream. Loading accepts only that one format GUID.
Imports System.IO
Imports RALVONO.Common.Core
Imports RALVONO.Common.Base.Streams


Public Class TaskResult

	Private m_TypeID As System.Guid
	''' <summary>
	''' Assigned only in New and never replaced. Clear empties it in place, so any reference to
	''' Stream stays valid.
	''' </summary>
	Private m_Stream As System.IO.Stream


    Public Property TypeID() As System.Guid
        Get
            Return m_TypeID
        End Get
        Set(ByVal value As System.Guid)
            m_TypeID = value
        End Set
    End Property

    Public ReadOnly Property Stream() As System.IO.Stream
        Get
            Return m_Stream
        End Get
    End Property

    '------------------------------------------------------------
    Public Sub New()

        m_Stream = New MemoryStream

    End Sub

	'------------------------------------------------------------
	Public Sub Clear()

		' Resets both parts, so a cleared result has the zero GUID and an empty payload.
		m_TypeID = RALVONO.Common.Base.Common.ZeroGUID()
		StreamMethods.ClearStream(Me.Stream)

	End Sub

	'------------------------------------------------------------
	Public Sub LoadFromStream(ByVal i_Stream As Stream)

		Clear()

        Try

			Dim formatID As System.Guid
			StreamLoad_GUID(i_Stream, formatID)

			' Any other format GUID raises an unrecognized-format error.
			Select Case formatID
				Case New System.Guid("{C04B2024-2A83-4F21-AB06-7937638BAE90}")

					StreamLoad_GUID(i_Stream, Me.TypeID)
					StreamLoad_Stream(i_Stream, Me.Stream)

				Case Else
					RALVONO.Common.Core.Common.ThrowUnrecognizedDataFormat()

			End Select

        Catch Ex As Exception
            ' On any failure the result is cleared again, so a partial read leaves no half-loaded
            ' data.
            Clear()
            Throw Ex
        End Try

	End Sub

	'------------------------------------------------------------
	Public Sub SaveToStream(ByVal i_Stream As Stream)

		' The write order must match the read order in LoadFromStream.
		StreamSave_GUID(i_Stream, New System.Guid("{C04B2024-2A83-4F21-AB06-7937638BAE90}"))
		StreamSave_GUID(i_Stream, Me.TypeID)
		StreamSave_Stream(i_Stream, Me.Stream)

	End Sub

End Class
