' Defines a serializable ApplicationException subclass whose four constructors pass directly to
' the base, including the protected one that deserialization uses.
Namespace Exceptions

<Serializable()> _
Public Class ApplicationFatalException
  Inherits System.ApplicationException

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub

  Public Sub New(ByVal message As String, ByVal innerException As Exception)
    MyBase.New(message, innerException)
  End Sub

  Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub

End Class

End Namespace
