Namespace Exceptions

''' <summary>
''' Thrown when the user cancels a long operation, e.g. from a progress callback. It is an
''' ApplicationException, so ApplicationErrorLogger treats it as handled and does not log it.
''' </summary>
<Serializable()> _
Public Class CancelException
  Inherits System.ApplicationException

  Public Sub New()
    MyBase.New()
  End Sub

  Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub

End Class

End Namespace
