Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Lorvilor.QualityWindow.Domain.Resources", GetType(Resources).Assembly)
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

        '''<summary>The default units file: one "description,value" line a unit.</summary>
        Friend ReadOnly Property QWUNITS() As String
            Get
                Return ResourceManager.GetString("QWUNITS", resourceCulture)
            End Get
        End Property

        '''<summary>The default rules file: a [RULE] section a rule (CODE, MIN, MAX, COND, ZONE, DESC1-3).</summary>
        Friend ReadOnly Property QWRULES() As String
            Get
                Return ResourceManager.GetString("QWRULES", resourceCulture)
            End Get
        End Property

        '''<summary>The default statistics file: a [STATISTIC] section a statistic (ID, DESCRIPTION, ABBREVIATION, VISIBLE, ENABLED, VALUETYPE).</summary>
        Friend ReadOnly Property QWSTATS() As String
            Get
                Return ResourceManager.GetString("QWSTATS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotificationRuleViolationDefaultSubject() As String
            Get
                Return ResourceManager.GetString("NotificationRuleViolationDefaultSubject", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotificationRuleViolationDefaultTextTemplate() As String
            Get
                Return ResourceManager.GetString("NotificationRuleViolationDefaultTextTemplate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotificationRuleViolationDefaultHTMLTemplate() As String
            Get
                Return ResourceManager.GetString("NotificationRuleViolationDefaultHTMLTemplate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotificationAlarmAcknowledgementDefaultSubject() As String
            Get
                Return ResourceManager.GetString("NotificationAlarmAcknowledgementDefaultSubject", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotificationAlarmAcknowledgementDefaultTextTemplate() As String
            Get
                Return ResourceManager.GetString("NotificationAlarmAcknowledgementDefaultTextTemplate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotificationAlarmAcknowledgementDefaultHTMLTemplate() As String
            Get
                Return ResourceManager.GetString("NotificationAlarmAcknowledgementDefaultHTMLTemplate", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
