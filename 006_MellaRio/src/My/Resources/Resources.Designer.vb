Namespace My.Resources

    Partial Friend Module Resources

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property String1015() As String
            Get
                Return ResourceManager.GetString("String1015", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1016() As String
            Get
                Return ResourceManager.GetString("String1016", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1017() As String
            Get
                Return ResourceManager.GetString("String1017", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1018() As String
            Get
                Return ResourceManager.GetString("String1018", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1019() As String
            Get
                Return ResourceManager.GetString("String1019", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String102() As String
            Get
                Return ResourceManager.GetString("String102", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1020() As String
            Get
                Return ResourceManager.GetString("String1020", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1021() As String
            Get
                Return ResourceManager.GetString("String1021", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1022() As String
            Get
                Return ResourceManager.GetString("String1022", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1023() As String
            Get
                Return ResourceManager.GetString("String1023", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1024() As String
            Get
                Return ResourceManager.GetString("String1024", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1025() As String
            Get
                Return ResourceManager.GetString("String1025", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1026() As String
            Get
                Return ResourceManager.GetString("String1026", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1027() As String
            Get
                Return ResourceManager.GetString("String1027", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1028() As String
            Get
                Return ResourceManager.GetString("String1028", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1029() As String
            Get
                Return ResourceManager.GetString("String1029", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String103() As String
            Get
                Return ResourceManager.GetString("String103", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1030() As String
            Get
                Return ResourceManager.GetString("String1030", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1031() As String
            Get
                Return ResourceManager.GetString("String1031", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1032() As String
            Get
                Return ResourceManager.GetString("String1032", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1033() As String
            Get
                Return ResourceManager.GetString("String1033", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1034() As String
            Get
                Return ResourceManager.GetString("String1034", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1035() As String
            Get
                Return ResourceManager.GetString("String1035", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1036() As String
            Get
                Return ResourceManager.GetString("String1036", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1037() As String
            Get
                Return ResourceManager.GetString("String1037", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1038() As String
            Get
                Return ResourceManager.GetString("String1038", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1039() As String
            Get
                Return ResourceManager.GetString("String1039", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String104() As String
            Get
                Return ResourceManager.GetString("String104", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1040() As String
            Get
                Return ResourceManager.GetString("String1040", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1041() As String
            Get
                Return ResourceManager.GetString("String1041", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1042() As String
            Get
                Return ResourceManager.GetString("String1042", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1043() As String
            Get
                Return ResourceManager.GetString("String1043", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1044() As String
            Get
                Return ResourceManager.GetString("String1044", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1045() As String
            Get
                Return ResourceManager.GetString("String1045", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1046() As String
            Get
                Return ResourceManager.GetString("String1046", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1047() As String
            Get
                Return ResourceManager.GetString("String1047", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1048() As String
            Get
                Return ResourceManager.GetString("String1048", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1049() As String
            Get
                Return ResourceManager.GetString("String1049", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String105() As String
            Get
                Return ResourceManager.GetString("String105", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1050() As String
            Get
                Return ResourceManager.GetString("String1050", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1051() As String
            Get
                Return ResourceManager.GetString("String1051", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1052() As String
            Get
                Return ResourceManager.GetString("String1052", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1053() As String
            Get
                Return ResourceManager.GetString("String1053", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1054() As String
            Get
                Return ResourceManager.GetString("String1054", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1055() As String
            Get
                Return ResourceManager.GetString("String1055", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1056() As String
            Get
                Return ResourceManager.GetString("String1056", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1057() As String
            Get
                Return ResourceManager.GetString("String1057", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1058() As String
            Get
                Return ResourceManager.GetString("String1058", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1059() As String
            Get
                Return ResourceManager.GetString("String1059", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String106() As String
            Get
                Return ResourceManager.GetString("String106", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1060() As String
            Get
                Return ResourceManager.GetString("String1060", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1061() As String
            Get
                Return ResourceManager.GetString("String1061", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1062() As String
            Get
                Return ResourceManager.GetString("String1062", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1063() As String
            Get
                Return ResourceManager.GetString("String1063", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1064() As String
            Get
                Return ResourceManager.GetString("String1064", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1065() As String
            Get
                Return ResourceManager.GetString("String1065", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1066() As String
            Get
                Return ResourceManager.GetString("String1066", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1067() As String
            Get
                Return ResourceManager.GetString("String1067", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1068() As String
            Get
                Return ResourceManager.GetString("String1068", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1069() As String
            Get
                Return ResourceManager.GetString("String1069", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String107() As String
            Get
                Return ResourceManager.GetString("String107", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1070() As String
            Get
                Return ResourceManager.GetString("String1070", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1071() As String
            Get
                Return ResourceManager.GetString("String1071", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1072() As String
            Get
                Return ResourceManager.GetString("String1072", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1073() As String
            Get
                Return ResourceManager.GetString("String1073", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1074() As String
            Get
                Return ResourceManager.GetString("String1074", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1075() As String
            Get
                Return ResourceManager.GetString("String1075", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1076() As String
            Get
                Return ResourceManager.GetString("String1076", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1077() As String
            Get
                Return ResourceManager.GetString("String1077", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1078() As String
            Get
                Return ResourceManager.GetString("String1078", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1079() As String
            Get
                Return ResourceManager.GetString("String1079", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String108() As String
            Get
                Return ResourceManager.GetString("String108", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1080() As String
            Get
                Return ResourceManager.GetString("String1080", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1081() As String
            Get
                Return ResourceManager.GetString("String1081", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1082() As String
            Get
                Return ResourceManager.GetString("String1082", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1083() As String
            Get
                Return ResourceManager.GetString("String1083", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1084() As String
            Get
                Return ResourceManager.GetString("String1084", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1085() As String
            Get
                Return ResourceManager.GetString("String1085", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1086() As String
            Get
                Return ResourceManager.GetString("String1086", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1087() As String
            Get
                Return ResourceManager.GetString("String1087", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1088() As String
            Get
                Return ResourceManager.GetString("String1088", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1089() As String
            Get
                Return ResourceManager.GetString("String1089", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String109() As String
            Get
                Return ResourceManager.GetString("String109", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1090() As String
            Get
                Return ResourceManager.GetString("String1090", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1091() As String
            Get
                Return ResourceManager.GetString("String1091", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1092() As String
            Get
                Return ResourceManager.GetString("String1092", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1093() As String
            Get
                Return ResourceManager.GetString("String1093", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1094() As String
            Get
                Return ResourceManager.GetString("String1094", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1095() As String
            Get
                Return ResourceManager.GetString("String1095", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1096() As String
            Get
                Return ResourceManager.GetString("String1096", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1097() As String
            Get
                Return ResourceManager.GetString("String1097", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1098() As String
            Get
                Return ResourceManager.GetString("String1098", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1099() As String
            Get
                Return ResourceManager.GetString("String1099", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String11() As String
            Get
                Return ResourceManager.GetString("String11", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String110() As String
            Get
                Return ResourceManager.GetString("String110", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1100() As String
            Get
                Return ResourceManager.GetString("String1100", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1101() As String
            Get
                Return ResourceManager.GetString("String1101", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1102() As String
            Get
                Return ResourceManager.GetString("String1102", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1103() As String
            Get
                Return ResourceManager.GetString("String1103", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1104() As String
            Get
                Return ResourceManager.GetString("String1104", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1105() As String
            Get
                Return ResourceManager.GetString("String1105", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1106() As String
            Get
                Return ResourceManager.GetString("String1106", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1107() As String
            Get
                Return ResourceManager.GetString("String1107", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1108() As String
            Get
                Return ResourceManager.GetString("String1108", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1109() As String
            Get
                Return ResourceManager.GetString("String1109", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String111() As String
            Get
                Return ResourceManager.GetString("String111", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1110() As String
            Get
                Return ResourceManager.GetString("String1110", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1111() As String
            Get
                Return ResourceManager.GetString("String1111", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1112() As String
            Get
                Return ResourceManager.GetString("String1112", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1113() As String
            Get
                Return ResourceManager.GetString("String1113", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1114() As String
            Get
                Return ResourceManager.GetString("String1114", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1115() As String
            Get
                Return ResourceManager.GetString("String1115", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1116() As String
            Get
                Return ResourceManager.GetString("String1116", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1117() As String
            Get
                Return ResourceManager.GetString("String1117", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1118() As String
            Get
                Return ResourceManager.GetString("String1118", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1119() As String
            Get
                Return ResourceManager.GetString("String1119", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String112() As String
            Get
                Return ResourceManager.GetString("String112", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1120() As String
            Get
                Return ResourceManager.GetString("String1120", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1121() As String
            Get
                Return ResourceManager.GetString("String1121", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1122() As String
            Get
                Return ResourceManager.GetString("String1122", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1123() As String
            Get
                Return ResourceManager.GetString("String1123", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1124() As String
            Get
                Return ResourceManager.GetString("String1124", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1125() As String
            Get
                Return ResourceManager.GetString("String1125", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1126() As String
            Get
                Return ResourceManager.GetString("String1126", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1127() As String
            Get
                Return ResourceManager.GetString("String1127", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1128() As String
            Get
                Return ResourceManager.GetString("String1128", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1129() As String
            Get
                Return ResourceManager.GetString("String1129", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String113() As String
            Get
                Return ResourceManager.GetString("String113", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1130() As String
            Get
                Return ResourceManager.GetString("String1130", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1131() As String
            Get
                Return ResourceManager.GetString("String1131", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1132() As String
            Get
                Return ResourceManager.GetString("String1132", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1133() As String
            Get
                Return ResourceManager.GetString("String1133", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1134() As String
            Get
                Return ResourceManager.GetString("String1134", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1135() As String
            Get
                Return ResourceManager.GetString("String1135", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1136() As String
            Get
                Return ResourceManager.GetString("String1136", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1137() As String
            Get
                Return ResourceManager.GetString("String1137", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1138() As String
            Get
                Return ResourceManager.GetString("String1138", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1139() As String
            Get
                Return ResourceManager.GetString("String1139", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String114() As String
            Get
                Return ResourceManager.GetString("String114", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1140() As String
            Get
                Return ResourceManager.GetString("String1140", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1141() As String
            Get
                Return ResourceManager.GetString("String1141", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1142() As String
            Get
                Return ResourceManager.GetString("String1142", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1143() As String
            Get
                Return ResourceManager.GetString("String1143", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1144() As String
            Get
                Return ResourceManager.GetString("String1144", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1145() As String
            Get
                Return ResourceManager.GetString("String1145", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1146() As String
            Get
                Return ResourceManager.GetString("String1146", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1147() As String
            Get
                Return ResourceManager.GetString("String1147", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1148() As String
            Get
                Return ResourceManager.GetString("String1148", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1149() As String
            Get
                Return ResourceManager.GetString("String1149", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String115() As String
            Get
                Return ResourceManager.GetString("String115", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1150() As String
            Get
                Return ResourceManager.GetString("String1150", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1151() As String
            Get
                Return ResourceManager.GetString("String1151", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1152() As String
            Get
                Return ResourceManager.GetString("String1152", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1153() As String
            Get
                Return ResourceManager.GetString("String1153", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1154() As String
            Get
                Return ResourceManager.GetString("String1154", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1155() As String
            Get
                Return ResourceManager.GetString("String1155", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1156() As String
            Get
                Return ResourceManager.GetString("String1156", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1157() As String
            Get
                Return ResourceManager.GetString("String1157", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1158() As String
            Get
                Return ResourceManager.GetString("String1158", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1159() As String
            Get
                Return ResourceManager.GetString("String1159", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String116() As String
            Get
                Return ResourceManager.GetString("String116", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1160() As String
            Get
                Return ResourceManager.GetString("String1160", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1161() As String
            Get
                Return ResourceManager.GetString("String1161", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1162() As String
            Get
                Return ResourceManager.GetString("String1162", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1163() As String
            Get
                Return ResourceManager.GetString("String1163", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1164() As String
            Get
                Return ResourceManager.GetString("String1164", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1165() As String
            Get
                Return ResourceManager.GetString("String1165", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1166() As String
            Get
                Return ResourceManager.GetString("String1166", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1167() As String
            Get
                Return ResourceManager.GetString("String1167", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1168() As String
            Get
                Return ResourceManager.GetString("String1168", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1169() As String
            Get
                Return ResourceManager.GetString("String1169", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String117() As String
            Get
                Return ResourceManager.GetString("String117", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1170() As String
            Get
                Return ResourceManager.GetString("String1170", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1171() As String
            Get
                Return ResourceManager.GetString("String1171", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1172() As String
            Get
                Return ResourceManager.GetString("String1172", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1173() As String
            Get
                Return ResourceManager.GetString("String1173", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1174() As String
            Get
                Return ResourceManager.GetString("String1174", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1175() As String
            Get
                Return ResourceManager.GetString("String1175", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1176() As String
            Get
                Return ResourceManager.GetString("String1176", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1177() As String
            Get
                Return ResourceManager.GetString("String1177", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1178() As String
            Get
                Return ResourceManager.GetString("String1178", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1179() As String
            Get
                Return ResourceManager.GetString("String1179", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String118() As String
            Get
                Return ResourceManager.GetString("String118", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1180() As String
            Get
                Return ResourceManager.GetString("String1180", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1181() As String
            Get
                Return ResourceManager.GetString("String1181", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1182() As String
            Get
                Return ResourceManager.GetString("String1182", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1183() As String
            Get
                Return ResourceManager.GetString("String1183", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1184() As String
            Get
                Return ResourceManager.GetString("String1184", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1185() As String
            Get
                Return ResourceManager.GetString("String1185", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1186() As String
            Get
                Return ResourceManager.GetString("String1186", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1187() As String
            Get
                Return ResourceManager.GetString("String1187", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1188() As String
            Get
                Return ResourceManager.GetString("String1188", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1189() As String
            Get
                Return ResourceManager.GetString("String1189", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String119() As String
            Get
                Return ResourceManager.GetString("String119", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1190() As String
            Get
                Return ResourceManager.GetString("String1190", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1191() As String
            Get
                Return ResourceManager.GetString("String1191", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1192() As String
            Get
                Return ResourceManager.GetString("String1192", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1193() As String
            Get
                Return ResourceManager.GetString("String1193", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1194() As String
            Get
                Return ResourceManager.GetString("String1194", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1195() As String
            Get
                Return ResourceManager.GetString("String1195", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1196() As String
            Get
                Return ResourceManager.GetString("String1196", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1197() As String
            Get
                Return ResourceManager.GetString("String1197", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1198() As String
            Get
                Return ResourceManager.GetString("String1198", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1199() As String
            Get
                Return ResourceManager.GetString("String1199", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String12() As String
            Get
                Return ResourceManager.GetString("String12", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String120() As String
            Get
                Return ResourceManager.GetString("String120", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1200() As String
            Get
                Return ResourceManager.GetString("String1200", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1201() As String
            Get
                Return ResourceManager.GetString("String1201", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1202() As String
            Get
                Return ResourceManager.GetString("String1202", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1203() As String
            Get
                Return ResourceManager.GetString("String1203", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1204() As String
            Get
                Return ResourceManager.GetString("String1204", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1205() As String
            Get
                Return ResourceManager.GetString("String1205", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1206() As String
            Get
                Return ResourceManager.GetString("String1206", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1207() As String
            Get
                Return ResourceManager.GetString("String1207", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1208() As String
            Get
                Return ResourceManager.GetString("String1208", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1209() As String
            Get
                Return ResourceManager.GetString("String1209", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String121() As String
            Get
                Return ResourceManager.GetString("String121", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1210() As String
            Get
                Return ResourceManager.GetString("String1210", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1211() As String
            Get
                Return ResourceManager.GetString("String1211", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1212() As String
            Get
                Return ResourceManager.GetString("String1212", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1213() As String
            Get
                Return ResourceManager.GetString("String1213", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1214() As String
            Get
                Return ResourceManager.GetString("String1214", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1215() As String
            Get
                Return ResourceManager.GetString("String1215", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1216() As String
            Get
                Return ResourceManager.GetString("String1216", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1217() As String
            Get
                Return ResourceManager.GetString("String1217", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1218() As String
            Get
                Return ResourceManager.GetString("String1218", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1219() As String
            Get
                Return ResourceManager.GetString("String1219", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String122() As String
            Get
                Return ResourceManager.GetString("String122", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1220() As String
            Get
                Return ResourceManager.GetString("String1220", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1221() As String
            Get
                Return ResourceManager.GetString("String1221", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1222() As String
            Get
                Return ResourceManager.GetString("String1222", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1223() As String
            Get
                Return ResourceManager.GetString("String1223", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1224() As String
            Get
                Return ResourceManager.GetString("String1224", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1225() As String
            Get
                Return ResourceManager.GetString("String1225", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1226() As String
            Get
                Return ResourceManager.GetString("String1226", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1227() As String
            Get
                Return ResourceManager.GetString("String1227", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1228() As String
            Get
                Return ResourceManager.GetString("String1228", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1229() As String
            Get
                Return ResourceManager.GetString("String1229", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String123() As String
            Get
                Return ResourceManager.GetString("String123", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1230() As String
            Get
                Return ResourceManager.GetString("String1230", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1231() As String
            Get
                Return ResourceManager.GetString("String1231", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1232() As String
            Get
                Return ResourceManager.GetString("String1232", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1233() As String
            Get
                Return ResourceManager.GetString("String1233", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1234() As String
            Get
                Return ResourceManager.GetString("String1234", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1235() As String
            Get
                Return ResourceManager.GetString("String1235", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1236() As String
            Get
                Return ResourceManager.GetString("String1236", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1237() As String
            Get
                Return ResourceManager.GetString("String1237", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1238() As String
            Get
                Return ResourceManager.GetString("String1238", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1239() As String
            Get
                Return ResourceManager.GetString("String1239", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String124() As String
            Get
                Return ResourceManager.GetString("String124", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1240() As String
            Get
                Return ResourceManager.GetString("String1240", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1241() As String
            Get
                Return ResourceManager.GetString("String1241", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1242() As String
            Get
                Return ResourceManager.GetString("String1242", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1243() As String
            Get
                Return ResourceManager.GetString("String1243", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1244() As String
            Get
                Return ResourceManager.GetString("String1244", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1245() As String
            Get
                Return ResourceManager.GetString("String1245", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1246() As String
            Get
                Return ResourceManager.GetString("String1246", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1247() As String
            Get
                Return ResourceManager.GetString("String1247", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1248() As String
            Get
                Return ResourceManager.GetString("String1248", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1249() As String
            Get
                Return ResourceManager.GetString("String1249", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String125() As String
            Get
                Return ResourceManager.GetString("String125", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1250() As String
            Get
                Return ResourceManager.GetString("String1250", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1251() As String
            Get
                Return ResourceManager.GetString("String1251", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1252() As String
            Get
                Return ResourceManager.GetString("String1252", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1253() As String
            Get
                Return ResourceManager.GetString("String1253", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1254() As String
            Get
                Return ResourceManager.GetString("String1254", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1255() As String
            Get
                Return ResourceManager.GetString("String1255", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1256() As String
            Get
                Return ResourceManager.GetString("String1256", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1257() As String
            Get
                Return ResourceManager.GetString("String1257", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1258() As String
            Get
                Return ResourceManager.GetString("String1258", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1259() As String
            Get
                Return ResourceManager.GetString("String1259", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String126() As String
            Get
                Return ResourceManager.GetString("String126", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1260() As String
            Get
                Return ResourceManager.GetString("String1260", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1261() As String
            Get
                Return ResourceManager.GetString("String1261", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1262() As String
            Get
                Return ResourceManager.GetString("String1262", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1263() As String
            Get
                Return ResourceManager.GetString("String1263", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1264() As String
            Get
                Return ResourceManager.GetString("String1264", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1265() As String
            Get
                Return ResourceManager.GetString("String1265", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1266() As String
            Get
                Return ResourceManager.GetString("String1266", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1267() As String
            Get
                Return ResourceManager.GetString("String1267", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1268() As String
            Get
                Return ResourceManager.GetString("String1268", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1269() As String
            Get
                Return ResourceManager.GetString("String1269", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String127() As String
            Get
                Return ResourceManager.GetString("String127", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1270() As String
            Get
                Return ResourceManager.GetString("String1270", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1271() As String
            Get
                Return ResourceManager.GetString("String1271", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1272() As String
            Get
                Return ResourceManager.GetString("String1272", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
