Option Strict On
Option Explicit On


'''<summary>
'''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend Class TextTranslation

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
    Friend Sub New()
        MyBase.New
    End Sub

    '''<summary>
    '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("RALVONO.Common.Core.TextTranslation", GetType(TextTranslation).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    '''<summary>
    '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
    '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property

    Friend Shared ReadOnly Property FTM_CopyingFile() As String
        Get
            Return ResourceManager.GetString("FTM_CopyingFile", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FTM_CreatingPath() As String
        Get
            Return ResourceManager.GetString("FTM_CreatingPath", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FTM_DeletingFile() As String
        Get
            Return ResourceManager.GetString("FTM_DeletingFile", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FTM_DeletingFolder() As String
        Get
            Return ResourceManager.GetString("FTM_DeletingFolder", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FTM_InstallingAssemblyIntoGAC() As String
        Get
            Return ResourceManager.GetString("FTM_InstallingAssemblyIntoGAC", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FTM_MovingFile() As String
        Get
            Return ResourceManager.GetString("FTM_MovingFile", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FTM_ProcessingFile() As String
        Get
            Return ResourceManager.GetString("FTM_ProcessingFile", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FTM_RegisteringFile() As String
        Get
            Return ResourceManager.GetString("FTM_RegisteringFile", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FTM_UnregisteringFile() As String
        Get
            Return ResourceManager.GetString("FTM_UnregisteringFile", resourceCulture)
        End Get
    End Property
End Class
