Option Strict On
Option Explicit On

Namespace My.Resources

    ' The program's text data resources (My Project/Resources.resx), each a file under Resources/.
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("LunaCal.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Strings() As String
            Get
                Return ResourceManager.GetString("Strings")
            End Get
        End Property

        Friend ReadOnly Property Locations() As String
            Get
                Return ResourceManager.GetString("Locations")
            End Get
        End Property

        Friend ReadOnly Property Curlocdefault() As String
            Get
                Return ResourceManager.GetString("Curlocdefault")
            End Get
        End Property

        Friend ReadOnly Property DeltaT() As String
            Get
                Return ResourceManager.GetString("DeltaT")
            End Get
        End Property

        Friend ReadOnly Property PastDeltaT() As String
            Get
                Return ResourceManager.GetString("PastDeltaT")
            End Get
        End Property

        Friend ReadOnly Property MoonLong() As String
            Get
                Return ResourceManager.GetString("MoonLong")
            End Get
        End Property

        Friend ReadOnly Property Moonlat() As String
            Get
                Return ResourceManager.GetString("Moonlat")
            End Get
        End Property

        Friend ReadOnly Property Mercury() As String
            Get
                Return ResourceManager.GetString("Mercury")
            End Get
        End Property

        Friend ReadOnly Property Venus() As String
            Get
                Return ResourceManager.GetString("Venus")
            End Get
        End Property

        Friend ReadOnly Property Earth() As String
            Get
                Return ResourceManager.GetString("Earth")
            End Get
        End Property

        Friend ReadOnly Property Mars() As String
            Get
                Return ResourceManager.GetString("Mars")
            End Get
        End Property

        Friend ReadOnly Property Jupiter() As String
            Get
                Return ResourceManager.GetString("Jupiter")
            End Get
        End Property

        Friend ReadOnly Property Saturn() As String
            Get
                Return ResourceManager.GetString("Saturn")
            End Get
        End Property

        Friend ReadOnly Property Stars() As String
            Get
                Return ResourceManager.GetString("Stars")
            End Get
        End Property

        Friend ReadOnly Property Refract() As String
            Get
                Return ResourceManager.GetString("Refract")
            End Get
        End Property

        Friend ReadOnly Property MoonMag() As String
            Get
                Return ResourceManager.GetString("MoonMag")
            End Get
        End Property

    End Module

End Namespace
