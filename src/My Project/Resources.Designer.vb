Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    '''  The module's message templates and SQL scripts; each entry of Resources.resx names its file under Resources/.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("LORVAVEX.MINETRA.Satelites.eRevMaxCore.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property ErrorWarning() As String
            Get
                Return ResourceManager.GetString("ErrorWarning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Inventory() As String
            Get
                Return ResourceManager.GetString("Inventory", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LOS() As String
            Get
                Return ResourceManager.GetString("LOS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property New_Reservation() As String
            Get
                Return ResourceManager.GetString("New_Reservation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Pmsconnect_HTNG2011B_Inventory() As String
            Get
                Return ResourceManager.GetString("Pmsconnect_HTNG2011B_Inventory", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProcessRatePlanOverlay() As String
            Get
                Return ResourceManager.GetString("ProcessRatePlanOverlay", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProcessSyncRatePlan() As String
            Get
                Return ResourceManager.GetString("ProcessSyncRatePlan", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProcessSyncRestriction() As String
            Get
                Return ResourceManager.GetString("ProcessSyncRestriction", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Rate() As String
            Get
                Return ResourceManager.GetString("Rate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RateAdic() As String
            Get
                Return ResourceManager.GetString("RateAdic", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RateBase() As String
            Get
                Return ResourceManager.GetString("RateBase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RatePlan() As String
            Get
                Return ResourceManager.GetString("RatePlan", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Restriction() As String
            Get
                Return ResourceManager.GetString("Restriction", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RestrictionMsg() As String
            Get
                Return ResourceManager.GetString("RestrictionMsg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TriggerDeltaUpdate() As String
            Get
                Return ResourceManager.GetString("TriggerDeltaUpdate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TriggerNewInsert() As String
            Get
                Return ResourceManager.GetString("TriggerNewInsert", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
