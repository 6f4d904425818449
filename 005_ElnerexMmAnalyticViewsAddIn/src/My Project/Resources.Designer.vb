Namespace My.Resources

    ''' <summary>Looks up the add-in's localized strings in Resources.resx.</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Elnerex.MmAnalyticViewsAddIn.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property DisplayName() As String
            Get
                Return ResourceManager.GetString("DisplayName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property mmCommand() As String
            Get
                Return ResourceManager.GetString("mmCommand", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property mmCommandNewKeyTip() As String
            Get
                Return ResourceManager.GetString("mmCommandNewKeyTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property mmCommand2() As String
            Get
                Return ResourceManager.GetString("mmCommand2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property mmCommandAddKeyTip() As String
            Get
                Return ResourceManager.GetString("mmCommandAddKeyTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property mmCommand3() As String
            Get
                Return ResourceManager.GetString("mmCommand3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property mmCommandViewKeyTip() As String
            Get
                Return ResourceManager.GetString("mmCommandViewKeyTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property mmCommand11() As String
            Get
                Return ResourceManager.GetString("mmCommand11", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property mmCommand21() As String
            Get
                Return ResourceManager.GetString("mmCommand21", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ttconnect1() As String
            Get
                Return ResourceManager.GetString("ttconnect1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ttconnect2() As String
            Get
                Return ResourceManager.GetString("ttconnect2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ttconnect3() As String
            Get
                Return ResourceManager.GetString("ttconnect3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ttconnect11() As String
            Get
                Return ResourceManager.GetString("ttconnect11", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ttconnect21() As String
            Get
                Return ResourceManager.GetString("ttconnect21", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property mmCommand1Image() As String
            Get
                Return ResourceManager.GetString("mmCommand1Image", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property mmCommand2Image() As String
            Get
                Return ResourceManager.GetString("mmCommand2Image", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property mmCommand3Image() As String
            Get
                Return ResourceManager.GetString("mmCommand3Image", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
