' Reads a one-shot update file from the configuration folder on Windows and copies its database
' connection and web folder settings into MyParams. When both cashier credentials are present, it
' also adds a cashier with every permission flag set and exports the cashiers. ReadUpdateParams
' drives the work, and ReadConfigParam pulls each value from an attribute of the root element.
' Deletion runs in its own Try, so it is attempted even when reading threw.
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Timers
Imports System.Xml
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Friend Class SaveLoadCore

    Friend Sub ReadUpdateParams()
        Try
            If IsWin = True Then
                Dim UP_PARAM_FILE As String = ConfPath & "\UpdateParams.xml"
                If File.Exists(UP_PARAM_FILE) Then
                    Dim X As New XmlDocument()
                    X.Load(UP_PARAM_FILE)
                    If Not IsNothing(X.SelectSingleNode("/SelriVioConfig")) Then
                        ReadConfigParam(X, "MySQLSrv", MyParams.MySQLSrv)
                        ReadConfigParam(X, "MySQL_Port", MyParams.MySQL_Port)
                        ReadConfigParam(X, "MySQL_DB_Name", MyParams.MySQL_DB_Name)
                        ReadConfigParam(X, "MySQL_Login", MyParams.MySQL_Login)
                        ReadConfigParam(X, "MySQL_Pass", MyParams.MySQL_Pass)
                        ReadConfigParam(X, "WEBFolder", MyParams.WEBFolder)
                        Dim CashierLogin As String = ""
                        Dim CashierPassword As String = ""
                        Dim LoginRead, PasswordRead As Boolean
                        ReadConfigParam(X, "CashierLogin", CashierLogin, LoginRead)
                        ReadConfigParam(X, "CashierPassword", CashierPassword, PasswordRead)
                        ' The IsPresent flags are set only when the attribute exists, so a cashier
                        ' is added only if the file carries both.
                        If LoginRead = True And PasswordRead = True Then
                            Dim NewCashierNames As New List(Of String)
                            AddArchive()
                            ' This indexes the last tariff, so an empty Tarifs list throws here;
                            ' the catch logs it and the file is still deleted.
                            NewCashierNames.AddRange({NullTarif.GUID, NullGroup.GUID, MyParams.Tarifs(MyParams.Tarifs.Count - 1).GUID})
                            Dim CashierToAdd As New Settings.CashierInfo(CashierLogin, CashierPassword, "True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||", NewCashierNames, "", 0, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing)
                            If Not IsNothing(CashierToAdd) Then
                                AddStandartTools(CashierToAdd)
                                MyParams.CashiersList.Add(CashierToAdd)
                                ' NW is created on first use before the cashier export.
                                If IsNothing(NW) Then NW = New NewWeb()
                                NW.ExportCashiers2(New SQL())
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Try
            If IsWin = True Then
                Dim UP_PARAM_FILE As String = ConfPath & "\UpdateParams.xml"
                If File.Exists(UP_PARAM_FILE) Then
                    File.Delete(UP_PARAM_FILE)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' A missing attribute leaves UpdParam and IsPresent untouched. When a property is passed, VB
    ''' writes the value back after the call and converts it to the property's type.
    ''' </summary>
    Public Sub ReadConfigParam(X As XmlDocument, ParamName As String, ByRef UpdParam As Object, Optional ByRef IsPresent As Boolean = False)
        Try
            If Not IsNothing(X.SelectSingleNode("/SelriVioConfig").Attributes.GetNamedItem(ParamName)) Then
                If TypeOf (UpdParam) Is DateTime Then
                    ' Only a DateTime current value selects this branch. A non-numeric attribute
                    ' throws in CType, is logged, and leaves IsPresent false.
                    UpdParam = DateFromBinary(CType(X.SelectSingleNode("/SelriVioConfig").Attributes.GetNamedItem(ParamName).Value, Long))
                Else
                    UpdParam = CType(X.SelectSingleNode("/SelriVioConfig").Attributes.GetNamedItem(ParamName).Value, String)
                End If
                IsPresent = True
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class
End Namespace
