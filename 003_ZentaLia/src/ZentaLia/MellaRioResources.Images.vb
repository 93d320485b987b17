' The images the main window's designer (006_MellaRio/src/MainForm.Designer.vb) names as
' Global.MellaRio.My.Resources.Resources.X, read from this program's own resources by name.
Namespace MellaRio.My.Resources

    Friend Module Resources

        ''' <summary>
        ''' The image of that name in the program's resources, or Nothing when it has none.
        ''' </summary>
        Private Function GetImage(Name As String) As System.Drawing.Bitmap
            Return TryCast(Global.My.Resources.Resources.ResourceManager.GetObject(Name), System.Drawing.Bitmap)
        End Function

        Friend ReadOnly Property AgentMail As System.Drawing.Bitmap
            Get
                Return GetImage("AgentMail")
            End Get
        End Property

        Friend ReadOnly Property Combine As System.Drawing.Bitmap
            Get
                Return GetImage("Combine")
            End Get
        End Property

        Friend ReadOnly Property Explode As System.Drawing.Bitmap
            Get
                Return GetImage("Explode")
            End Get
        End Property

        Friend ReadOnly Property Filter_disabled As System.Drawing.Bitmap
            Get
                Return GetImage("Filter_disabled")
            End Get
        End Property

        Friend ReadOnly Property IPTVPORTAL3 As System.Drawing.Bitmap
            Get
                Return GetImage("IPTVPORTAL3")
            End Get
        End Property

        Friend ReadOnly Property LiqPay As System.Drawing.Bitmap
            Get
                Return GetImage("LiqPay")
            End Get
        End Property

        Friend ReadOnly Property ManyPeoples As System.Drawing.Bitmap
            Get
                Return GetImage("ManyPeoples")
            End Get
        End Property

        Friend ReadOnly Property Megafon As System.Drawing.Bitmap
            Get
                Return GetImage("Megafon")
            End Get
        End Property

        Friend ReadOnly Property Microimpuls As System.Drawing.Bitmap
            Get
                Return GetImage("Microimpuls")
            End Get
        End Property

        Friend ReadOnly Property MyIco_2 As System.Drawing.Bitmap
            Get
                Return GetImage("MyIco_2")
            End Get
        End Property

        Friend ReadOnly Property RemovedClient2 As System.Drawing.Bitmap
            Get
                Return GetImage("RemovedClient2")
            End Get
        End Property

        Friend ReadOnly Property Sweet As System.Drawing.Bitmap
            Get
                Return GetImage("Sweet")
            End Get
        End Property

        Friend ReadOnly Property archiver_back As System.Drawing.Bitmap
            Get
                Return GetImage("archiver_back")
            End Get
        End Property

        Friend ReadOnly Property archiver_f As System.Drawing.Bitmap
            Get
                Return GetImage("archiver_f")
            End Get
        End Property

        Friend ReadOnly Property bank_7280 As System.Drawing.Bitmap
            Get
                Return GetImage("bank_7280")
            End Get
        End Property

        Friend ReadOnly Property box_1659 As System.Drawing.Bitmap
            Get
                Return GetImage("box_1659")
            End Get
        End Property

        Friend ReadOnly Property calendar_8277 As System.Drawing.Bitmap
            Get
                Return GetImage("calendar_8277")
            End Get
        End Property

        Friend ReadOnly Property calendar_view_day_1447 As System.Drawing.Bitmap
            Get
                Return GetImage("calendar_view_day_1447")
            End Get
        End Property

        Friend ReadOnly Property cancel_9763 As System.Drawing.Bitmap
            Get
                Return GetImage("cancel_9763")
            End Get
        End Property

        Friend ReadOnly Property cancel_9763_blue As System.Drawing.Bitmap
            Get
                Return GetImage("cancel_9763_blue")
            End Get
        End Property

        Friend ReadOnly Property card As System.Drawing.Bitmap
            Get
                Return GetImage("card")
            End Get
        End Property

        Friend ReadOnly Property chat As System.Drawing.Bitmap
            Get
                Return GetImage("chat")
            End Get
        End Property

        Friend ReadOnly Property checkedbox As System.Drawing.Bitmap
            Get
                Return GetImage("checkedbox")
            End Get
        End Property

        Friend ReadOnly Property clear_left As System.Drawing.Bitmap
            Get
                Return GetImage("clear_left")
            End Get
        End Property

        Friend ReadOnly Property clipboard__pencil As System.Drawing.Bitmap
            Get
                Return GetImage("clipboard__pencil")
            End Get
        End Property

        Friend ReadOnly Property clock4 As System.Drawing.Bitmap
            Get
                Return GetImage("clock4")
            End Get
        End Property

        Friend ReadOnly Property clock4_money2 As System.Drawing.Bitmap
            Get
                Return GetImage("clock4_money2")
            End Get
        End Property

        Friend ReadOnly Property color_wheel_1494 As System.Drawing.Bitmap
            Get
                Return GetImage("color_wheel_1494")
            End Get
        End Property

        Friend ReadOnly Property combination As System.Drawing.Bitmap
            Get
                Return GetImage("combination")
            End Get
        End Property

        Friend ReadOnly Property configure1 As System.Drawing.Bitmap
            Get
                Return GetImage("configure1")
            End Get
        End Property

        Friend ReadOnly Property configure_5049 As System.Drawing.Bitmap
            Get
                Return GetImage("configure_5049")
            End Get
        End Property

        Friend ReadOnly Property configure_toolbars_9722 As System.Drawing.Bitmap
            Get
                Return GetImage("configure_toolbars_9722")
            End Get
        End Property

        Friend ReadOnly Property currency_dollarred As System.Drawing.Bitmap
            Get
                Return GetImage("currency_dollarred")
            End Get
        End Property

        Friend ReadOnly Property database_error_1798 As System.Drawing.Bitmap
            Get
                Return GetImage("database_error_1798")
            End Get
        End Property

        Friend ReadOnly Property db_update_5058 As System.Drawing.Bitmap
            Get
                Return GetImage("db_update_5058")
            End Get
        End Property

        Friend ReadOnly Property diagram_8395 As System.Drawing.Bitmap
            Get
                Return GetImage("diagram_8395")
            End Get
        End Property

        Friend ReadOnly Property down2 As System.Drawing.Bitmap
            Get
                Return GetImage("down2")
            End Get
        End Property

        Friend ReadOnly Property edit9 As System.Drawing.Bitmap
            Get
                Return GetImage("edit9")
            End Get
        End Property

        Friend ReadOnly Property edit_add As System.Drawing.Bitmap
            Get
                Return GetImage("edit_add")
            End Get
        End Property

        Friend ReadOnly Property edit_remove As System.Drawing.Bitmap
            Get
                Return GetImage("edit_remove")
            End Get
        End Property

        Friend ReadOnly Property editpaste As System.Drawing.Bitmap
            Get
                Return GetImage("editpaste")
            End Get
        End Property

        Friend ReadOnly Property editpaste_fio As System.Drawing.Bitmap
            Get
                Return GetImage("editpaste_fio")
            End Get
        End Property

        Friend ReadOnly Property email_8859 As System.Drawing.Bitmap
            Get
                Return GetImage("email_8859")
            End Get
        End Property

        Friend ReadOnly Property email_error_9853 As System.Drawing.Bitmap
            Get
                Return GetImage("email_error_9853")
            End Get
        End Property

        Friend ReadOnly Property emblem_link As System.Drawing.Bitmap
            Get
                Return GetImage("emblem_link")
            End Get
        End Property

        Friend ReadOnly Property emblem_money As System.Drawing.Bitmap
            Get
                Return GetImage("emblem_money")
            End Get
        End Property

        Friend ReadOnly Property emoticon_smile_9874_bad As System.Drawing.Bitmap
            Get
                Return GetImage("emoticon_smile_9874_bad")
            End Get
        End Property

        Friend ReadOnly Property faq_ As System.Drawing.Bitmap
            Get
                Return GetImage("faq_")
            End Get
        End Property

        Friend ReadOnly Property favicon As System.Drawing.Bitmap
            Get
                Return GetImage("favicon")
            End Get
        End Property

        Friend ReadOnly Property file_temporary_8348 As System.Drawing.Bitmap
            Get
                Return GetImage("file_temporary_8348")
            End Get
        End Property

        Friend ReadOnly Property flag_exclamation_2871 As System.Drawing.Bitmap
            Get
                Return GetImage("flag_exclamation_2871")
            End Get
        End Property

        Friend ReadOnly Property gnome_session_reboot_1372 As System.Drawing.Bitmap
            Get
                Return GetImage("gnome_session_reboot_1372")
            End Get
        End Property

        Friend ReadOnly Property gnome_settings_default_applications_3019 As System.Drawing.Bitmap
            Get
                Return GetImage("gnome_settings_default_applications_3019")
            End Get
        End Property

        Friend ReadOnly Property gtk_stop As System.Drawing.Bitmap
            Get
                Return GetImage("gtk_stop")
            End Get
        End Property

        Friend ReadOnly Property hardware_4252 As System.Drawing.Bitmap
            Get
                Return GetImage("hardware_4252")
            End Get
        End Property

        Friend ReadOnly Property hourglass_3764 As System.Drawing.Bitmap
            Get
                Return GetImage("hourglass_3764")
            End Get
        End Property

        Friend ReadOnly Property house_9552 As System.Drawing.Bitmap
            Get
                Return GetImage("house_9552")
            End Get
        End Property

        Friend ReadOnly Property icon_ipinfo As System.Drawing.Bitmap
            Get
                Return GetImage("icon_ipinfo")
            End Get
        End Property

        Friend ReadOnly Property id As System.Drawing.Bitmap
            Get
                Return GetImage("id")
            End Get
        End Property

        Friend ReadOnly Property in_out As System.Drawing.Bitmap
            Get
                Return GetImage("in_out")
            End Get
        End Property

        Friend ReadOnly Property information As System.Drawing.Bitmap
            Get
                Return GetImage("information")
            End Get
        End Property

        Friend ReadOnly Property kalarm_8886 As System.Drawing.Bitmap
            Get
                Return GetImage("kalarm_8886")
            End Get
        End Property

        Friend ReadOnly Property kalarm_disabled_7508 As System.Drawing.Bitmap
            Get
                Return GetImage("kalarm_disabled_7508")
            End Get
        End Property

        Friend ReadOnly Property kbackgammon_engine As System.Drawing.Bitmap
            Get
                Return GetImage("kbackgammon_engine")
            End Get
        End Property

        Friend ReadOnly Property line_chart_4677 As System.Drawing.Bitmap
            Get
                Return GetImage("line_chart_4677")
            End Get
        End Property

        Friend ReadOnly Property log_8363 As System.Drawing.Bitmap
            Get
                Return GetImage("log_8363")
            End Get
        End Property

        Friend ReadOnly Property magnify_2891 As System.Drawing.Bitmap
            Get
                Return GetImage("magnify_2891")
            End Get
        End Property

        Friend ReadOnly Property copy_3678 As System.Drawing.Bitmap
            Get
                Return GetImage("copy_3678")
            End Get
        End Property

        Friend ReadOnly Property keys As System.Drawing.Bitmap
            Get
                Return GetImage("keys")
            End Get
        End Property

        Friend ReadOnly Property tag_red_2596 As System.Drawing.Bitmap
            Get
                Return GetImage("tag_red_2596")
            End Get
        End Property

        Friend ReadOnly Property mail_delete As System.Drawing.Bitmap
            Get
                Return GetImage("mail_delete")
            End Get
        End Property

        Friend ReadOnly Property mail_forward As System.Drawing.Bitmap
            Get
                Return GetImage("mail_forward")
            End Get
        End Property

        Friend ReadOnly Property megaphone_9308 As System.Drawing.Bitmap
            Get
                Return GetImage("megaphone_9308")
            End Get
        End Property

        Friend ReadOnly Property megogo As System.Drawing.Bitmap
            Get
                Return GetImage("megogo")
            End Get
        End Property

        Friend ReadOnly Property message As System.Drawing.Bitmap
            Get
                Return GetImage("message")
            End Get
        End Property

        Friend ReadOnly Property message_edit As System.Drawing.Bitmap
            Get
                Return GetImage("message_edit")
            End Get
        End Property

        Friend ReadOnly Property modem1_2801 As System.Drawing.Bitmap
            Get
                Return GetImage("modem1_2801")
            End Get
        End Property

        Friend ReadOnly Property modem_6164_alert As System.Drawing.Bitmap
            Get
                Return GetImage("modem_6164_alert")
            End Get
        End Property

        Friend ReadOnly Property money_3466 As System.Drawing.Bitmap
            Get
                Return GetImage("money_3466")
            End Get
        End Property

        Friend ReadOnly Property money_3641 As System.Drawing.Bitmap
            Get
                Return GetImage("money_3641")
            End Get
        End Property

        Friend ReadOnly Property money__arrow_2928 As System.Drawing.Bitmap
            Get
                Return GetImage("money__arrow_2928")
            End Get
        End Property

        Friend ReadOnly Property money_minus_5076 As System.Drawing.Bitmap
            Get
                Return GetImage("money_minus_5076")
            End Get
        End Property

        Friend ReadOnly Property moovi As System.Drawing.Bitmap
            Get
                Return GetImage("moovi")
            End Get
        End Property

        Friend ReadOnly Property navigatorBW As System.Drawing.Bitmap
            Get
                Return GetImage("navigatorBW")
            End Get
        End Property

        Friend ReadOnly Property network_local As System.Drawing.Bitmap
            Get
                Return GetImage("network_local")
            End Get
        End Property

        Friend ReadOnly Property network_wired_6046 As System.Drawing.Bitmap
            Get
                Return GetImage("network_wired_6046")
            End Get
        End Property

        Friend ReadOnly Property network_workgroup_5391 As System.Drawing.Bitmap
            Get
                Return GetImage("network_workgroup_5391")
            End Get
        End Property

        Friend ReadOnly Property no_chat As System.Drawing.Bitmap
            Get
                Return GetImage("no_chat")
            End Get
        End Property

        Friend ReadOnly Property no_telegram As System.Drawing.Bitmap
            Get
                Return GetImage("no_telegram")
            End Get
        End Property

        Friend ReadOnly Property no_tickets As System.Drawing.Bitmap
            Get
                Return GetImage("no_tickets")
            End Get
        End Property

        Friend ReadOnly Property notequal As System.Drawing.Bitmap
            Get
                Return GetImage("notequal")
            End Get
        End Property

        Friend ReadOnly Property omegatv As System.Drawing.Bitmap
            Get
                Return GetImage("omegatv")
            End Get
        End Property

        Friend ReadOnly Property password_2986 As System.Drawing.Bitmap
            Get
                Return GetImage("password_2986")
            End Get
        End Property

        Friend ReadOnly Property people_6109_small As System.Drawing.Bitmap
            Get
                Return GetImage("people_6109_small")
            End Get
        End Property

        Friend ReadOnly Property personal As System.Drawing.Bitmap
            Get
                Return GetImage("personal")
            End Get
        End Property

        Friend ReadOnly Property play_ltr As System.Drawing.Bitmap
            Get
                Return GetImage("play_ltr")
            End Get
        End Property

        Friend ReadOnly Property printer_4179 As System.Drawing.Bitmap
            Get
                Return GetImage("printer_4179")
            End Get
        End Property

        Friend ReadOnly Property promisepaybut64 As System.Drawing.Bitmap
            Get
                Return GetImage("promisepaybut64")
            End Get
        End Property

        Friend ReadOnly Property r083 As System.Drawing.Bitmap
            Get
                Return GetImage("r083")
            End Get
        End Property

        Friend ReadOnly Property r1423319895_ticket As System.Drawing.Bitmap
            Get
                Return GetImage("r1423319895_ticket")
            End Get
        End Property

        Friend ReadOnly Property r1423752943_balance_unbalance As System.Drawing.Bitmap
            Get
                Return GetImage("r1423752943_balance_unbalance")
            End Get
        End Property

        Friend ReadOnly Property r_interface As System.Drawing.Bitmap
            Get
                Return GetImage("r_interface")
            End Get
        End Property

        Friend ReadOnly Property refresh_16 As System.Drawing.Bitmap
            Get
                Return GetImage("refresh_16")
            End Get
        End Property

        Friend ReadOnly Property report_2155 As System.Drawing.Bitmap
            Get
                Return GetImage("report_2155")
            End Get
        End Property

        Friend ReadOnly Property report_magnify_6302 As System.Drawing.Bitmap
            Get
                Return GetImage("report_magnify_6302")
            End Get
        End Property

        Friend ReadOnly Property report_user_1167 As System.Drawing.Bitmap
            Get
                Return GetImage("report_user_1167")
            End Get
        End Property

        Friend ReadOnly Property save_labled_error As System.Drawing.Bitmap
            Get
                Return GetImage("save_labled_error")
            End Get
        End Property

        Friend ReadOnly Property script_code_red_4495 As System.Drawing.Bitmap
            Get
                Return GetImage("script_code_red_4495")
            End Get
        End Property

        Friend ReadOnly Property server_connect_5852 As System.Drawing.Bitmap
            Get
                Return GetImage("server_connect_5852")
            End Get
        End Property

        Friend ReadOnly Property services_1086 As System.Drawing.Bitmap
            Get
                Return GetImage("services_1086")
            End Get
        End Property

        Friend ReadOnly Property smiley_mad_3670_bad As System.Drawing.Bitmap
            Get
                Return GetImage("smiley_mad_3670_bad")
            End Get
        End Property

        Friend ReadOnly Property smotreshka_tv As System.Drawing.Bitmap
            Get
                Return GetImage("smotreshka_tv")
            End Get
        End Property

        Friend ReadOnly Property spd3 As System.Drawing.Bitmap
            Get
                Return GetImage("spd3")
            End Get
        End Property

        Friend ReadOnly Property spdbut64 As System.Drawing.Bitmap
            Get
                Return GetImage("spdbut64")
            End Get
        End Property

        Friend ReadOnly Property stock_chart_toggle_legend_1943 As System.Drawing.Bitmap
            Get
                Return GetImage("stock_chart_toggle_legend_1943")
            End Get
        End Property

        Friend ReadOnly Property stock_disconnect As System.Drawing.Bitmap
            Get
                Return GetImage("stock_disconnect")
            End Get
        End Property

        Friend ReadOnly Property stock_group_cells_9150 As System.Drawing.Bitmap
            Get
                Return GetImage("stock_group_cells_9150")
            End Get
        End Property

        Friend ReadOnly Property stock_navigator_insert_as_link_3582 As System.Drawing.Bitmap
            Get
                Return GetImage("stock_navigator_insert_as_link_3582")
            End Get
        End Property

        Friend ReadOnly Property storage_bad As System.Drawing.Bitmap
            Get
                Return GetImage("storage_bad")
            End Get
        End Property

        Friend ReadOnly Property system_help_2101 As System.Drawing.Bitmap
            Get
                Return GetImage("system_help_2101")
            End Get
        End Property

        Friend ReadOnly Property te As System.Drawing.Bitmap
            Get
                Return GetImage("te")
            End Get
        End Property

        Friend ReadOnly Property text_list_numbers As System.Drawing.Bitmap
            Get
                Return GetImage("text_list_numbers")
            End Get
        End Property

        Friend ReadOnly Property thumb_up_5921 As System.Drawing.Bitmap
            Get
                Return GetImage("thumb_up_5921")
            End Get
        End Property

        Friend ReadOnly Property time_add_1607 As System.Drawing.Bitmap
            Get
                Return GetImage("time_add_1607")
            End Get
        End Property

        Friend ReadOnly Property top_8130 As System.Drawing.Bitmap
            Get
                Return GetImage("top_8130")
            End Get
        End Property

        Friend ReadOnly Property trinity As System.Drawing.Bitmap
            Get
                Return GetImage("trinity")
            End Get
        End Property

        Friend ReadOnly Property tv_16 As System.Drawing.Bitmap
            Get
                Return GetImage("tv_16")
            End Get
        End Property

        Friend ReadOnly Property tvime As System.Drawing.Bitmap
            Get
                Return GetImage("tvime")
            End Get
        End Property

        Friend ReadOnly Property txt_ext2 As System.Drawing.Bitmap
            Get
                Return GetImage("txt_ext2")
            End Get
        End Property

        Friend ReadOnly Property userside_ico As System.Drawing.Bitmap
            Get
                Return GetImage("userside_ico")
            End Get
        End Property

        Friend ReadOnly Property wallet As System.Drawing.Bitmap
            Get
                Return GetImage("wallet")
            End Get
        End Property

        Friend ReadOnly Property warning_1725 As System.Drawing.Bitmap
            Get
                Return GetImage("warning_1725")
            End Get
        End Property

        Friend ReadOnly Property wink As System.Drawing.Bitmap
            Get
                Return GetImage("wink")
            End Get
        End Property

        Friend ReadOnly Property wrench As System.Drawing.Bitmap
            Get
                Return GetImage("wrench")
            End Get
        End Property

        Friend ReadOnly Property wrench_plus_7230 As System.Drawing.Bitmap
            Get
                Return GetImage("wrench_plus_7230")
            End Get
        End Property

    End Module

End Namespace
