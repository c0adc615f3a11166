' Gives typed access to localized strings kept in an embedded resource set. The shared
' ResourceManager is created on first use, and each string property looks its key up with the
' Culture property, which lets callers force a language.
Option Strict On
Option Explicit On

#Region "Imports statements"

#End Region

#Region " TextTranslation "

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
 System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend Class TextTranslation

    ''' <summary>
    ''' Created lazily by the ResourceManager property and reused by every string lookup.
    ''' </summary>
    Private Shared resourceMan As System.Resources.ResourceManager

    ''' <summary>
    ''' While Nothing, ResourceManager lookups use the current thread's UI culture.
    ''' </summary>
    Private Shared resourceCulture As System.Globalization.CultureInfo

    Friend Sub New()
        MyBase.New()
    End Sub

#Region " Properties "

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared ReadOnly Property ResourceManager() As System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                ' The base name must match the embedded resource's full name, or lookups fail with
                ' MissingManifestResourceException.
                Dim temp As System.Resources.ResourceManager = New System.Resources.ResourceManager("RALVONO.Common.TouchscreenControls.TextTranslation", GetType(TextTranslation).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared Property Culture() As System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property

    Friend Shared ReadOnly Property TSC_ProgramError() As String
        Get
            ' GetString returns Nothing when the key is absent in every culture that is searched.
            Return ResourceManager.GetString("TSC_ProgramError", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property TSC_Information() As String
        Get
            Return ResourceManager.GetString("TSC_Information", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property TSC_Question() As String
        Get
            Return ResourceManager.GetString("TSC_Question", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property TSC_ErrorMessage() As String
        Get
            Return ResourceManager.GetString("TSC_ErrorMessage", resourceCulture)
        End Get
    End Property

#End Region

End Class

#End Region
