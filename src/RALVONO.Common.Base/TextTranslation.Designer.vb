'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
Friend Class TextTranslation

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend Sub New()
        MyBase.New()
    End Sub

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("RALVONO.Common.Base.TextTranslation", GetType(TextTranslation).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property

    '''<summary>
    '''  Looks up a localized string similar to FAIL.
    '''</summary>
    Friend Shared ReadOnly Property Boolean_Fail() As String
        Get
            Return ResourceManager.GetString("Boolean_Fail", resourceCulture)
        End Get
    End Property

    '''<summary>
    '''  Looks up a localized string similar to False.
    '''</summary>
    Friend Shared ReadOnly Property Boolean_False() As String
        Get
            Return ResourceManager.GetString("Boolean_False", resourceCulture)
        End Get
    End Property

    '''<summary>
    '''  Looks up a localized string similar to No.
    '''</summary>
    Friend Shared ReadOnly Property Boolean_No() As String
        Get
            Return ResourceManager.GetString("Boolean_No", resourceCulture)
        End Get
    End Property

    '''<summary>
    '''  Looks up a localized string similar to PASS.
    '''</summary>
    Friend Shared ReadOnly Property Boolean_Pass() As String
        Get
            Return ResourceManager.GetString("Boolean_Pass", resourceCulture)
        End Get
    End Property

    '''<summary>
    '''  Looks up a localized string similar to True.
    '''</summary>
    Friend Shared ReadOnly Property Boolean_True() As String
        Get
            Return ResourceManager.GetString("Boolean_True", resourceCulture)
        End Get
    End Property

    '''<summary>
    '''  Looks up a localized string similar to Yes.
    '''</summary>
    Friend Shared ReadOnly Property Boolean_Yes() As String
        Get
            Return ResourceManager.GetString("Boolean_Yes", resourceCulture)
        End Get
    End Property

End Class
