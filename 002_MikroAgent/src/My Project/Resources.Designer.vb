Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The program's images and icons (blank placeholders), read from MikroAgent.Resources.</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("MikroAgent.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property BG2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("BG2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Close2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Close2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Stop4() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Stop4"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property coins() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("coins"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property configure3() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("configure3"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property magnify_5879() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("magnify_5879"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property message_edit() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("message_edit"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property player_play_24() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("player_play_24"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property spdbut641() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("spdbut641"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property warning_48_6952() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("warning_48_6952"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Agent_bw_s() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Agent_bw_s"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Agent_s() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Agent_s"), Global.System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
