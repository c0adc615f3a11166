''' <summary>
''' A control that tracks whether the user has changed it. ControlChangedManagement asks each
''' child through this, and clears HasChanged after a save.
''' </summary>
Public Interface IControlChanged

  Property HasChanged() As Boolean

  ''' <summary>
  ''' False leaves this control (and its children) out of the HasChanged check.
  ''' </summary>
  Property IncludeInChangedChecking() As Boolean

End Interface
