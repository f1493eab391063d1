Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("pmAvgRank.Resources", GetType(Resources).Assembly)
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
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property STR_PARAM_DESC_FAR_PERIOD() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_FAR_PERIOD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_PARAM_DESC_FAR_PERIOD_WEIGHT() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_FAR_PERIOD_WEIGHT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_PARAM_DESC_LOOKBACK_PERIOD() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_LOOKBACK_PERIOD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_PARAM_DESC_MAX_RSI() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_MAX_RSI", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_PARAM_DESC_MIN_RSI() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_MIN_RSI", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_PARAM_DESC_NEAR_PERIOD() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_NEAR_PERIOD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_PARAM_DESC_NEAR_PERIOD_WEIGHT() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_NEAR_PERIOD_WEIGHT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_PARAM_DESC_PRICE_LIMIT() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_PRICE_LIMIT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_PARAM_DESC_PRICE_MEASUREMENT() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_PRICE_MEASUREMENT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_PARAM_DESC_RANK_HIGH_TO_LOW() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_RANK_HIGH_TO_LOW", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_PARAM_DESC_RANK_LIMIT() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_RANK_LIMIT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_PARAM_DESC_SPLIT_POINT() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_SPLIT_POINT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_STRATEGY_DESCRIPTION_AVG_RANKING_CALC() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESCRIPTION_AVG_RANKING_CALC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_STRATEGY_DESCRIPTION_MOMENTUM() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESCRIPTION_MOMENTUM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_STRATEGY_DESCRIPTION_PCT_CHANGE() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESCRIPTION_PCT_CHANGE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_STRATEGY_DESCRIPTION_RSI_VALUE() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESCRIPTION_RSI_VALUE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_STRATEGY_DESCRIPTION_WEIGHTED_MOMENTUM() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESCRIPTION_WEIGHTED_MOMENTUM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_STRATEGY_NAME_AVG_RANKING_CALC() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_AVG_RANKING_CALC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_STRATEGY_NAME_MOMENTUM() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_MOMENTUM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_STRATEGY_NAME_PCT_CHANGE() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_PCT_CHANGE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_STRATEGY_NAME_PRICE_CHANGE() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_PRICE_CHANGE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_STRATEGY_NAME_PRICE_CHANGE_DESC() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_PRICE_CHANGE_DESC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_STRATEGY_NAME_RSI_HIGH_VALUES() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_RSI_HIGH_VALUES", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_STRATEGY_NAME_RSI_HIGH_VALUES_DESC() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_RSI_HIGH_VALUES_DESC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_STRATEGY_NAME_RSI_LOW_VALUES() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_RSI_LOW_VALUES", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_STRATEGY_NAME_RSI_LOW_VALUES_DESC() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_RSI_LOW_VALUES_DESC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_STRATEGY_NAME_RSI_VALUE() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_RSI_VALUE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property STR_STRATEGY_NAME_WEIGHTED_MOMENTUM() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_WEIGHTED_MOMENTUM", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
