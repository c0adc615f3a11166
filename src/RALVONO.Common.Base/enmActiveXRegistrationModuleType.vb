''' <summary>
''' Kinds of ActiveX registration module; None is zero, so it is the default value.
''' </summary>
Public Enum enmActiveXRegistrationModuleType
    None = 0
    COM = 1
    DotNet = 2
End Enum
