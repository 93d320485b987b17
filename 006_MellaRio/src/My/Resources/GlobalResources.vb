' The images the designers of the linked 003 forms (CardsDesign, CardsEdit, CreateCards, FilterConf,
' MonthLims, ScriptMSG, ...) name as Global.My.Resources.Resources.X, served from this program's own
' resources.
Namespace Global.My.Resources

    Friend Module Resources

        Friend ReadOnly Property stock_calc_accept As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.stock_calc_accept
            End Get
        End Property

        Friend ReadOnly Property stock_calc_cancel As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.stock_calc_cancel
            End Get
        End Property

        Friend ReadOnly Property info_64_7906 As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.info_64_7906
            End Get
        End Property

        Friend ReadOnly Property information As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.information
            End Get
        End Property

        Friend ReadOnly Property text_editor_3991 As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.text_editor_3991
            End Get
        End Property

        Friend ReadOnly Property Font16 As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.Font16
            End Get
        End Property

        Friend ReadOnly Property Color16 As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.Color16
            End Get
        End Property

        Friend ReadOnly Property com_microsoft_office_outlook As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.com_microsoft_office_outlook
            End Get
        End Property

        Friend ReadOnly Property comment_rect_9217 As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.comment_rect_9217
            End Get
        End Property

        Friend ReadOnly Property date_small As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.date_small
            End Get
        End Property

        Friend ReadOnly Property dot_net_32 As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.dot_net_32
            End Get
        End Property

        Friend ReadOnly Property edit_remove As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.edit_remove
            End Get
        End Property

        Friend ReadOnly Property error_5680 As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.error_5680
            End Get
        End Property

        Friend ReadOnly Property folder_page_white_2775 As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.folder_page_white_2775
            End Get
        End Property

        Friend ReadOnly Property page_copy As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.page_copy
            End Get
        End Property

        Friend ReadOnly Property refresh_16 As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.refresh_16
            End Get
        End Property

        Friend ReadOnly Property undock_64_9367 As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.undock_64_9367
            End Get
        End Property

        Friend ReadOnly Property move_task_down_8021 As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.move_task_down_8021
            End Get
        End Property

        Friend ReadOnly Property tick_circle_frame_9744 As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.tick_circle_frame_9744
            End Get
        End Property

        Friend ReadOnly Property tick_circle_frame_9744_4 As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.tick_circle_frame_9744_4
            End Get
        End Property

    End Module

End Namespace
