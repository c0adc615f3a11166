
'''<summary>
'''  用於尋找當地語系化字串等的錯誤訊息的一個強型別資源類別，等等。
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("DMKSoftware.CodeGenerators.Tools.StronglyTypedResourceBuilderEx", "2.1.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Public Class BaseUserMessages
    
    Private Shared _resourceManager As Global.System.Resources.ResourceManager
    
    Private Shared _internalSyncObject As Object
    
    Private Shared _resourceCulture As Global.System.Globalization.CultureInfo
    
    Friend Sub New()
        MyBase.New
    End Sub
    
    Public Shared ReadOnly Property InternalSyncObject() As Object
        Get
            If Object.ReferenceEquals(_internalSyncObject, Nothing) Then
                Global.System.Threading.Interlocked.CompareExchange(_internalSyncObject, New Object(), Nothing)
            End If
            Return _internalSyncObject
        End Get
    End Property
    
    '''<summary>
    '''  傳回這個類別使用的快取的 ResourceManager 執行個體。
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(_resourceManager, Nothing) Then
                SyncLock InternalSyncObject
                    If Object.ReferenceEquals(_resourceManager, Nothing) Then
                        Global.System.Threading.Interlocked.Exchange(_resourceManager, New Global.System.Resources.ResourceManager("RALVONO.Common.Base.BaseUserMessages", GetType(BaseUserMessages).Assembly))
                    End If
                End SyncLock
            End If
            Return _resourceManager
        End Get
    End Property
    
    '''<summary>
    '''  覆寫目前執行緒的 CurrentUICulture 屬性，對象是所有
    '''  使用這個強型別資源類別的資源查閱。
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return _resourceCulture
        End Get
        Set
            _resourceCulture = value
        End Set
    End Property
    
    Public Shared ReadOnly Property E900() As String
        Get
            Return ResourceManager.GetString("E900", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E901() As String
        Get
            Return ResourceManager.GetString("E901", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E902() As String
        Get
            Return ResourceManager.GetString("E902", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E903() As String
        Get
            Return ResourceManager.GetString("E903", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E904() As String
        Get
            Return ResourceManager.GetString("E904", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E905() As String
        Get
            Return ResourceManager.GetString("E905", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E906() As String
        Get
            Return ResourceManager.GetString("E906", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E907() As String
        Get
            Return ResourceManager.GetString("E907", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E908() As String
        Get
            Return ResourceManager.GetString("E908", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E910() As String
        Get
            Return ResourceManager.GetString("E910", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E911() As String
        Get
            Return ResourceManager.GetString("E911", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E912() As String
        Get
            Return ResourceManager.GetString("E912", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E913() As String
        Get
            Return ResourceManager.GetString("E913", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E914() As String
        Get
            Return ResourceManager.GetString("E914", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E915() As String
        Get
            Return ResourceManager.GetString("E915", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E916() As String
        Get
            Return ResourceManager.GetString("E916", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E917() As String
        Get
            Return ResourceManager.GetString("E917", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E918() As String
        Get
            Return ResourceManager.GetString("E918", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E919() As String
        Get
            Return ResourceManager.GetString("E919", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E920() As String
        Get
            Return ResourceManager.GetString("E920", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E921() As String
        Get
            Return ResourceManager.GetString("E921", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E922() As String
        Get
            Return ResourceManager.GetString("E922", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E923() As String
        Get
            Return ResourceManager.GetString("E923", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E924() As String
        Get
            Return ResourceManager.GetString("E924", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E925() As String
        Get
            Return ResourceManager.GetString("E925", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E926() As String
        Get
            Return ResourceManager.GetString("E926", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E930() As String
        Get
            Return ResourceManager.GetString("E930", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E931() As String
        Get
            Return ResourceManager.GetString("E931", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E933() As String
        Get
            Return ResourceManager.GetString("E933", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E954() As String
        Get
            Return ResourceManager.GetString("E954", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E955() As String
        Get
            Return ResourceManager.GetString("E955", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E958() As String
        Get
            Return ResourceManager.GetString("E958", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E959() As String
        Get
            Return ResourceManager.GetString("E959", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E960() As String
        Get
            Return ResourceManager.GetString("E960", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E961() As String
        Get
            Return ResourceManager.GetString("E961", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E962() As String
        Get
            Return ResourceManager.GetString("E962", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E963() As String
        Get
            Return ResourceManager.GetString("E963", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E964() As String
        Get
            Return ResourceManager.GetString("E964", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E965() As String
        Get
            Return ResourceManager.GetString("E965", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E966() As String
        Get
            Return ResourceManager.GetString("E966", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E969() As String
        Get
            Return ResourceManager.GetString("E969", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E970() As String
        Get
            Return ResourceManager.GetString("E970", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E972() As String
        Get
            Return ResourceManager.GetString("E972", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E973() As String
        Get
            Return ResourceManager.GetString("E973", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E974() As String
        Get
            Return ResourceManager.GetString("E974", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E980() As String
        Get
            Return ResourceManager.GetString("E980", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property E999() As String
        Get
            Return ResourceManager.GetString("E999", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property I901() As String
        Get
            Return ResourceManager.GetString("I901", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P901() As String
        Get
            Return ResourceManager.GetString("P901", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P902() As String
        Get
            Return ResourceManager.GetString("P902", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P910() As String
        Get
            Return ResourceManager.GetString("P910", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P911() As String
        Get
            Return ResourceManager.GetString("P911", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P912() As String
        Get
            Return ResourceManager.GetString("P912", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P913() As String
        Get
            Return ResourceManager.GetString("P913", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P914() As String
        Get
            Return ResourceManager.GetString("P914", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P915() As String
        Get
            Return ResourceManager.GetString("P915", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P916() As String
        Get
            Return ResourceManager.GetString("P916", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P917() As String
        Get
            Return ResourceManager.GetString("P917", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P918() As String
        Get
            Return ResourceManager.GetString("P918", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P919() As String
        Get
            Return ResourceManager.GetString("P919", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P920() As String
        Get
            Return ResourceManager.GetString("P920", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P926() As String
        Get
            Return ResourceManager.GetString("P926", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P932() As String
        Get
            Return ResourceManager.GetString("P932", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P933() As String
        Get
            Return ResourceManager.GetString("P933", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P934() As String
        Get
            Return ResourceManager.GetString("P934", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P935() As String
        Get
            Return ResourceManager.GetString("P935", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P936() As String
        Get
            Return ResourceManager.GetString("P936", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P937() As String
        Get
            Return ResourceManager.GetString("P937", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P938() As String
        Get
            Return ResourceManager.GetString("P938", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P939() As String
        Get
            Return ResourceManager.GetString("P939", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P941() As String
        Get
            Return ResourceManager.GetString("P941", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P944() As String
        Get
            Return ResourceManager.GetString("P944", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P945() As String
        Get
            Return ResourceManager.GetString("P945", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P946() As String
        Get
            Return ResourceManager.GetString("P946", _resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property P947() As String
        Get
            Return ResourceManager.GetString("P947", _resourceCulture)
        End Get
    End Property
    
    Public Shared Function E900Format() As String
        Return E900
    End Function
    
    Public Shared Function E901Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E901, arg0)
    End Function
    
    Public Shared Function E902Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E902, arg0)
    End Function
    
    Public Shared Function E903Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E903, arg0)
    End Function
    
    Public Shared Function E904Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E904, arg0)
    End Function
    
    Public Shared Function E905Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E905, arg0)
    End Function
    
    Public Shared Function E906Format() As String
        Return E906
    End Function
    
    Public Shared Function E907Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E907, arg0)
    End Function
    
    Public Shared Function E908Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E908, arg0)
    End Function
    
    Public Shared Function E910Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E910, arg0)
    End Function
    
    Public Shared Function E911Format() As String
        Return E911
    End Function
    
    Public Shared Function E912Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E912, arg0)
    End Function
    
    Public Shared Function E913Format() As String
        Return E913
    End Function
    
    Public Shared Function E914Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E914, arg0)
    End Function
    
    Public Shared Function E915Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E915, arg0)
    End Function
    
    Public Shared Function E916Format() As String
        Return E916
    End Function
    
    Public Shared Function E917Format() As String
        Return E917
    End Function
    
    Public Shared Function E918Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E918, arg0)
    End Function
    
    Public Shared Function E919Format() As String
        Return E919
    End Function
    
    Public Shared Function E920Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E920, arg0)
    End Function
    
    Public Shared Function E921Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E921, arg0)
    End Function
    
    Public Shared Function E922Format() As String
        Return E922
    End Function
    
    Public Shared Function E923Format() As String
        Return E923
    End Function
    
    Public Shared Function E924Format() As String
        Return E924
    End Function
    
    Public Shared Function E925Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E925, arg0)
    End Function
    
    Public Shared Function E926Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E926, arg0)
    End Function
    
    Public Shared Function E930Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E930, arg0)
    End Function
    
    Public Shared Function E931Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E931, arg0)
    End Function
    
    Public Shared Function E933Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E933, arg0)
    End Function
    
    Public Shared Function E954Format() As String
        Return E954
    End Function
    
    Public Shared Function E955Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E955, arg0)
    End Function
    
    Public Shared Function E958Format() As String
        Return E958
    End Function
    
    Public Shared Function E959Format() As String
        Return E959
    End Function
    
    Public Shared Function E960Format() As String
        Return E960
    End Function
    
    Public Shared Function E961Format() As String
        Return E961
    End Function
    
    Public Shared Function E962Format() As String
        Return E962
    End Function
    
    Public Shared Function E963Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E963, arg0)
    End Function
    
    Public Shared Function E964Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E964, arg0)
    End Function
    
    Public Shared Function E965Format() As String
        Return E965
    End Function
    
    Public Shared Function E966Format() As String
        Return E966
    End Function
    
    Public Shared Function E969Format() As String
        Return E969
    End Function
    
    Public Shared Function E970Format() As String
        Return E970
    End Function
    
    Public Shared Function E972Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E972, arg0)
    End Function
    
    Public Shared Function E973Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, E973, arg0)
    End Function
    
    Public Shared Function E974Format() As String
        Return E974
    End Function
    
    Public Shared Function E980Format() As String
        Return E980
    End Function
    
    Public Shared Function E999Format() As String
        Return E999
    End Function
    
    Public Shared Function I901Format() As String
        Return I901
    End Function
    
    Public Shared Function P901Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, P901, arg0)
    End Function
    
    Public Shared Function P902Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, P902, arg0)
    End Function
    
    Public Shared Function P910Format() As String
        Return P910
    End Function
    
    Public Shared Function P911Format() As String
        Return P911
    End Function
    
    Public Shared Function P912Format() As String
        Return P912
    End Function
    
    Public Shared Function P913Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, P913, arg0)
    End Function
    
    Public Shared Function P914Format() As String
        Return P914
    End Function
    
    Public Shared Function P915Format() As String
        Return P915
    End Function
    
    Public Shared Function P916Format() As String
        Return P916
    End Function
    
    Public Shared Function P917Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, P917, arg0)
    End Function
    
    Public Shared Function P918Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, P918, arg0)
    End Function
    
    Public Shared Function P919Format() As String
        Return P919
    End Function
    
    Public Shared Function P920Format() As String
        Return P920
    End Function
    
    Public Shared Function P926Format() As String
        Return P926
    End Function
    
    Public Shared Function P932Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, P932, arg0)
    End Function
    
    Public Shared Function P933Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, P933, arg0)
    End Function
    
    Public Shared Function P934Format() As String
        Return P934
    End Function
    
    Public Shared Function P935Format() As String
        Return P935
    End Function
    
    Public Shared Function P936Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, P936, arg0)
    End Function
    
    Public Shared Function P937Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, P937, arg0)
    End Function
    
    Public Shared Function P938Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, P938, arg0)
    End Function
    
    Public Shared Function P939Format() As String
        Return P939
    End Function
    
    Public Shared Function P941Format() As String
        Return P941
    End Function
    
    Public Shared Function P944Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, P944, arg0)
    End Function
    
    Public Shared Function P945Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, P945, arg0)
    End Function
    
    Public Shared Function P946Format(ByVal arg0 As Object) As String
        Return String.Format(_resourceCulture, P946, arg0)
    End Function
    
    Public Shared Function P947Format() As String
        Return P947
    End Function
End Class
