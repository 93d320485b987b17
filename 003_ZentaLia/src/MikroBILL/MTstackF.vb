Imports System.Runtime.CompilerServices

Namespace ZentaLia
Module MTstackF
	Friend TemporaryNoSyncStates As Boolean = False
#Region "MTRI"
	Private AddressListsChache As New List(Of MTRI)
	Private LastRefAddressListsChache As Date = Date.MinValue
	Friend LastRefSpeed As Date = Date.Now
	''' <summary>
	''' Built once in this process, so its hash values match the keys hashed in FindParams.
	''' </summary>
	Private MTRI_Hash As New MTRI_HashClass

	''' <summary>
	''' Parses each reply line with FindParams, giving one record per line in the same order. An
	''' exception stops the loop, and the records parsed so far are returned.
	''' </summary>
	Friend Function GetMTRI(DataList As List(Of String), Optional Parent As MikroTikObjects = Nothing) As List(Of MTRI)
		Dim Back As New List(Of MTRI)
		Try
			For Each S In DataList
				Back.Add(FindParams(S, Parent))
			Next
		Catch ex As Exception
			Core_Base.ErrorToLog(ex, , False)
		End Try
		Return Back
	End Function
	''' <summary>
	''' General parser. It fills only the fields whose keys appear in the line and keeps the raw
	''' line in OrigString.
	''' </summary>
	Public Function FindParams(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing) As MTRI
		Dim MTRI As New MTRI With {.OrigString = MTAnswer}
		Dim AnSplit As String() = MTAnswer.Split("="c)
		' A reply line splits on "=" into a leading piece, then key and value pieces in turn. Each
		' matched case moves i onto its value, and the loop step then moves past it to the next
		' key. With an unknown key, i is not advanced, so its value is tested as a key on the next
		' pass.
		For i As Integer = 1 To AnSplit.Length - 1
			Try
				' Keys are matched by string hash code, not by text, against MTRI_Hash, which is
				' built in this same process. String hash codes in .NET 6 are randomised per
				' process, so these values must never be stored or compared across runs. Two
				' different keys with equal hashes would fall into the same branch.
				Select Case AnSplit(i).GetHashCode
					Case MTRI_Hash.ID
						i += 1
						MTRI.ID = AnSplit(i)
					Case MTRI_Hash.Name
						i += 1
						MTRI.Name = AnSplit(i)
					Case MTRI_Hash.List
						i += 1
						MTRI.list = AnSplit(i)
						MTRI.listUP = MTRI.list.ToUpper
					Case MTRI_Hash.User 'в логах юзер.
						i += 1
						MTRI.User = AnSplit(i)
					Case MTRI_Hash.HostName
						i += 1
						MTRI.HostName = AnSplit(i)
					Case MTRI_Hash.Action ' Firewall
						i += 1
						MTRI.action = AnSplit(i)
					Case MTRI_Hash.Vendor
						i += 1
						MTRI.Vendor = AnSplit(i)
					Case MTRI_Hash.Password
						i += 1
						MTRI.Pass = AnSplit(i)
					Case MTRI_Hash.Caller_id
						i += 1
						MTRI.CallerID = AnSplit(i)
					Case MTRI_Hash.Remote_Address
						i += 1
						MTRI.IP = AnSplit(i)
						MTRI.remote_address = AnSplit(i)
						' The same text is stored both as IP and as remote_address.
						MTRI.remote_address2 = ConvertIPtoINT(MTRI.remote_address)
					Case MTRI_Hash.Disabled
						i += 1
						Dim Packet_Loss As Boolean = False
						' Quotes are trimmed first. Only "true" or "false", in any case, parse, so
						' a value such as "yes" leaves Disabled False.
						Boolean.TryParse(AnSplit(i).Trim("'"), Packet_Loss)
						MTRI.Disabled = Packet_Loss
					Case MTRI_Hash.Comment
						i += 1
						MTRI.Comment = AnSplit(i)
					Case MTRI_Hash.Chain
						i += 1
						MTRI.Chain = AnSplit(i)
					Case MTRI_Hash.Address
						i += 1
						MTRI.address = AnSplit(i)
						MTRI.address2 = ConvertIPtoINT(MTRI.address)
						MTRI.address3 = ConvertIPtoUINT(MTRI.address)
						MTRI.Address4.AddRange(GetIpList3(AnSplit(i)))
					Case MTRI_Hash.ActiveAddress 'DHCP
						i += 1
						MTRI.active_address = AnSplit(i)
					Case MTRI_Hash.Local_Address
						i += 1
						MTRI.local_address = AnSplit(i)
					Case MTRI_Hash.Passthrough
						i += 1
						Dim Packet_Loss As Boolean = False
						' Passthrough accepts "yes" as well as "true", compared case-sensitively.
						' Every other value gives False.
						If AnSplit(i) = "yes" Or AnSplit(i) = "true" Then Packet_Loss = True
						MTRI.Passthrough = Packet_Loss
					Case MTRI_Hash.Parent ' Queue
						i += 1
						MTRI.Parent = AnSplit(i)
					Case MTRI_Hash.Network
						i += 1
						MTRI.Network = AnSplit(i)
					Case MTRI_Hash.Src_Address
						i += 1
						MTRI.src_address = AnSplit(i)
					Case MTRI_Hash.Dst_Address
						i += 1
						MTRI.dst_address = AnSplit(i)
					Case MTRI_Hash.Src_Mac_Address
						i += 1
						MTRI.MAC = AnSplit(i)
MacParse:
						Dim n1 As Long = 0
						Try
							Dim A As String = MTRI.MAC.Replace(":", "")
							' Only a MAC that has exactly 12 characters after removing colons is
							' parsed as hex; anything else leaves 0 in both fields. Example:
							' "00:00:00:00:01:00" gives 256.
							If A.Length = 12 Then n1 = Long.Parse(MTRI.MAC.Replace(":", ""), Globalization.NumberStyles.HexNumber)
						Catch ex As Exception
							Core_Base.ErrorToLog(ex, , False)
						End Try
						MTRI.MAC2 = n1
						MTRI.MAC_address2 = n1
					Case MTRI_Hash.Mac_Address
						i += 1
						MTRI.MAC = AnSplit(i)
						Dim n1 As Long = 0
						Try
							Dim A As String = MTRI.MAC.Replace(":", "")
							If A.Length = 12 Then n1 = Long.Parse(A, Globalization.NumberStyles.HexNumber)
						Catch ex As Exception
							Core_Base.ErrorToLog(ex, , False)
						End Try
						MTRI.MAC2 = n1
						MTRI.MAC_address2 = n1
						' Jumps into the src-mac-address branch, which parses MAC again and sets
						' the same two fields.
						GoTo MacParse
					Case MTRI_Hash.Dst_Address_List
						i += 1
						MTRI.dst_address_list = AnSplit(i)
					Case MTRI_Hash.InterfaceH
						i += 1
						MTRI.InterfaceName = AnSplit(i)
					Case MTRI_Hash.Src_Port
						i += 1
						MTRI.src_port = AnSplit(i)
					Case MTRI_Hash.Kind   'leasing queueType
						i += 1
						MTRI.Kind = AnSplit(i)
					Case MTRI_Hash.Sfq_Perturb   'leasing queueType
						i += 1
						MTRI.Perturb = AnSplit(i)
					Case MTRI_Hash.Dst_Port
						i += 1
						MTRI.dst_port = AnSplit(i)
					Case MTRI_Hash.To_Ports
						i += 1
						MTRI.to_ports = AnSplit(i)
					Case MTRI_Hash.Src_Address_List
						i += 1
						MTRI.src_address_list = AnSplit(i)
					Case MTRI_Hash.New_Routing_Mark, MTRI_Hash.Routing_Table
						i += 1
						MTRI.Routing_Mark = AnSplit(i)
					Case MTRI_Hash.Protocol
						i += 1
						MTRI.Protocol = AnSplit(i)
					Case MTRI_Hash.Priority
						i += 1
						' Only the first part of "8/8" is kept, giving 8. A first part that is not
						' numeric leaves Priority unchanged.
						Dim a1 As String() = AnSplit(i).Split("/"c)
						If a1.Length > 0 Then
							If IsNumeric(a1(0)) Then MTRI.Priority = CInt(a1(0))
						End If
					Case MTRI_Hash.Service
						i += 1
						MTRI.service = AnSplit(i)
					Case MTRI_Hash.Tcp_State
						i += 1
						MTRI.TCP_State = AnSplit(i)
					Case MTRI_Hash.Port
						i += 1
						MTRI.Port = AnSplit(i)
					Case MTRI_Hash.Time
						i += 1
						MTRI.Time = AnSplit(i)
					Case MTRI_Hash.Timeout
						i += 1
						MTRI.Timeout = AnSplit(i)
					Case MTRI_Hash.Size
						i += 1
						MTRI.size = AnSplit(i)
					Case MTRI_Hash.Sent
						i += 1
						MTRI.sent = AnSplit(i)
					Case MTRI_Hash.Server
						i += 1
						MTRI.Server = AnSplit(i)
					Case MTRI_Hash.Received
						i += 1
						MTRI.received = AnSplit(i)
					Case MTRI_Hash.Packet_Loss
						i += 1
						MTRI.packet_loss = AnSplit(i)
					Case MTRI_Hash.DateH
						i += 1
						MTRI.date = AnSplit(i)
					Case MTRI_Hash.Started
						i += 1
						MTRI.started = AnSplit(i)
					Case MTRI_Hash.New_Packet_Mark
						i += 1
						MTRI.NewPacketMark = AnSplit(i)
					Case MTRI_Hash.Packet_Mark
						i += 1
						MTRI.PacketMark = AnSplit(i)
					Case MTRI_Hash.Pcq_Burst_Rate
						i += 1
						MTRI.PCQ_Burst_Rate = GetTrafficRate2(AnSplit(i))
					Case MTRI_Hash.Pcq_Burst_Threshold
						i += 1
						MTRI.PCQ_Burst_Threshold = GetTrafficRate2(AnSplit(i))
					Case MTRI_Hash.Pcq_Burst_Time
						i += 1
						' Only the time before "/" is parsed.
						Dim A As String() = AnSplit(i).Split("/"c)
						MTRI.PCQ_Burst_Time = ParseMikroTikTimeString(A(0))
					Case MTRI_Hash.Pcq_Classifier
						i += 1
						MTRI.PCQ_Classifier = AnSplit(i)
					Case MTRI_Hash.Pcq_Rate
						i += 1
						MTRI.PCQ_Rate = GetTrafficRate(AnSplit(i))
					Case MTRI_Hash.GroupH
						i += 1
						MTRI.Group = AnSplit(i)
					Case MTRI_Hash.Policy
						i += 1
						' Commas are tried first. With no comma the value is split on semicolons,
						' so a single name becomes a one-item list. Items are appended to whatever
						' Policy already holds.
						MTRI.Policy.AddRange(If(InStr(AnSplit(i), ",") > 0, AnSplit(i).Split(","c), AnSplit(i).Split(";"c)))
					Case MTRI_Hash.Gateway
						i += 1
						MTRI.Gateway = AnSplit(i)
					Case MTRI_Hash.Gateway_Status
						i += 1
						' The separator has two spaces after "via" and must match exactly. When it
						' is not found, the whole value becomes Gateway and GatewayInterface is
						' left unset.
						Dim AN() As String = Split(AnSplit(i), " reachable via  ")
						MTRI.Gateway = AN(0)
						If AN.Length > 1 Then MTRI.GatewayInterface = AN(1)
					Case MTRI_Hash.Cpu_Count
						i += 1
						If IsNumeric(AnSplit(i)) Then MTRI.CpuCount = CInt(AnSplit(i))
					Case MTRI_Hash.Customer
						i += 1
						MTRI.Customer = AnSplit(i)
					Case MTRI_Hash.Username
						i += 1
						MTRI.UserName = AnSplit(i)
					Case MTRI_Hash.Queue
						i += 1
						MTRI.Queue = AnSplit(i)
					Case MTRI_Hash.TotalQueue
						i += 1
						MTRI.TotalQueue = AnSplit(i)
					Case MTRI_Hash.Pcq_Limit
						i += 1
						If IsNumeric(AnSplit(i)) Then MTRI.PCQ_Limit = CLng(AnSplit(i))
					Case MTRI_Hash.Pcq_Total_Limit
						i += 1
						If IsNumeric(AnSplit(i)) Then MTRI.PCQ_Total_Limit = CLng(AnSplit(i))
					Case MTRI_Hash.TypeH
						i += 1
						MTRI.Type = AnSplit(i)
					Case MTRI_Hash.Uptime
						i += 1
						MTRI.Uptime = ParseMikroTikTimeString(AnSplit(i))
					Case MTRI_Hash.Service_Name
						i += 1
						MTRI.Service_Name = AnSplit(i)
					Case MTRI_Hash.Bytes
						i += 1
						Try
							Dim Bytes As String() = AnSplit(i).Split("/"c)
							If Bytes.Length < 2 Then
								ReDim Preserve Bytes(1)
								Bytes(1) = 0
							End If
							If Not IsNumeric(Bytes(1)) Then
								Dim df As String = Mid(Bytes(1), 1, Bytes(1).Length - 1)
								If IsNumeric(df) Then Bytes(1) = df
							End If
							' The first part is bytes out and the second bytes in: "1200/3400"
							' gives BytesOUT 1200 and BytesIN 3400. A missing second part counts
							' as 0. A second part with one trailing character that is not a digit
							' has it dropped, so "3400x" reads 3400.
							MTRI.BytesIN = CDec(Bytes(1))
							MTRI.BytesOUT = CDec(Bytes(0))
						Catch ex As Exception
							Core_Base.ErrorToLog(ex, , False)
						End Try
					Case MTRI_Hash.Bytes_In
						i += 1
						If IsNumeric(AnSplit(i)) Then MTRI.BytesIN = CDec(AnSplit(i))
					Case MTRI_Hash.Bytes_Out
						i += 1
						If IsNumeric(AnSplit(i)) Then MTRI.BytesOUT = CDec(AnSplit(i))
					Case MTRI_Hash.Target_Addresses
TA:
						i += 1
						MTRI.target_addresses2 = AnSplit(i).Split(","c)
						' Each comma-separated target is kept as text in target_addresses2 and as
						' a number in target_addresses at the same index.
						ReDim MTRI.target_addresses(MTRI.target_addresses2.Length - 1)
						For i1 As Integer = 0 To MTRI.target_addresses2.Length - 1
							If MTRI.target_addresses2(i1).Length > 3 Then
								If MTRI.target_addresses2(i1).Substring(MTRI.target_addresses2(i1).Length - 3) = "/32" Then MTRI.target_addresses2(i1) = MTRI.target_addresses2(i1).Remove(MTRI.target_addresses2(i1).Length - 3)
							End If
							MTRI.target_addresses(i1) = ConvertIPtoINT(MTRI.target_addresses2(i1))
						Next
					Case MTRI_Hash.Target
						' Reads the value without advancing i. The jump to TA does the advance, so
						' Target and target_addresses both come from this same piece.
						MTRI.Target = AnSplit(i + 1)
						GoTo TA
					Case MTRI_Hash.Ranges
						i += 1
						MTRI.Ranges = AnSplit(i)
					Case MTRI_Hash.to_addresses
						i += 1
						MTRI.to_addresses = AnSplit(i)
					Case MTRI_Hash.Client_id
						i += 1
						MTRI.ClientID = AnSplit(i)
					Case MTRI_Hash.Profile
						i += 1
						MTRI.PPPprofile = AnSplit(i)
					Case MTRI_Hash.ActualProfile
						i += 1
						MTRI.ActualProfile = AnSplit(i)
					Case MTRI_Hash.Parent_Proxy
						i += 1
						MTRI.Parent_proxy = AnSplit(i)
					Case MTRI_Hash.Redirect_To
						i += 1
						MTRI.Redirect_to = AnSplit(i)
					Case MTRI_Hash.Serial_Number
						i += 1
						MTRI.serial_number = AnSplit(i)
					Case MTRI_Hash.Model
						i += 1
						MTRI.model = AnSplit(i)
					Case MTRI_Hash.Rate
						i += 1
						Dim Rate_str As String = AnSplit(i)
						Dim a1 As String() = Rate_str.Split("/"c)
						Try

							If a1.Length > 0 Then
								' With no Parent the router version is unknown, so this part is
								' not converted and Rate.RX stays unset.
								If IsNothing(Parent) Then
									GoTo 7

								End If

								If IsNothing(Parent.MTik) = False Then

									If IsNothing(Parent.MTik.Ver) = False Then
										' A unit suffix is stripped and scaled only when Ver_INT
										' is from 501 to 617 and the part is longer than 3
										' characters. Otherwise the part must already be a plain
										' number for CSng.
										If a1(0).Length > 3 And Parent.MTik.Ver.Ver_INT > 500 And Parent.MTik.Ver.Ver_INT < 618 Then
											Dim A3 As String = Microsoft.VisualBasic.Right(a1(0), 4)
											If IsNothing(A3) Then A3 = ""
											Dim Ed As Integer = 1
											' Example: "12kbps" gives 12 * Kbit_Size and "2Mbps"
											' gives 2 * Kbit_Size * Kbit_Size. Any other ending
											' that is not a digit loses its last three characters,
											' and then "bps", "b" and "k" are removed.
											Select Case A3
												Case "kbps"
													Ed = MyParams.Kbit_Size
													Dim d As Integer = a1(0).Length - 4
													If d < 0 Then d = 0
													a1(0) = Mid(a1(0), 1, d)
												Case "Mbps"
													Ed = MyParams.Kbit_Size * MyParams.Kbit_Size
													Dim d As Integer = a1(0).Length - 4
													If d < 0 Then d = 0
													a1(0) = Mid(a1(0), 1, d)
												Case Else
													If a1(0).Length > 0 Then
														If Not IsNumeric(Right(a1(0), 1)) Then
															a1(0) = Mid(a1(0), 1, a1(0).Length - 3)
															a1(0) = a1(0).Replace("bps", "").Replace("b", "").Replace("k", "").Replace(BadDecimalSeparator, GoodDecimalSeparator)
														End If
													End If
											End Select
											' An empty result after stripping counts as 0 so that
											' CLng gets a number.
											If a1(0).Length = 0 Then a1(0) = "0"
											MTRI.Rate.RX = CLng(a1(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)) * Ed
										Else
											MTRI.Rate.RX = CSng(a1(0).Replace(BadDecimalSeparator, GoodDecimalSeparator))
										End If
									End If
								End If
7:
							End If
							If a1.Length > 1 Then
								' Same rule as for the first part: with no Parent, Rate.TX stays
								' unset.
								If IsNothing(Parent) Then
									GoTo 11

								End If

								If IsNothing(Parent.MTik) = False Then
									If IsNothing(Parent.MTik.Ver) = False Then
										If a1(1).Length > 3 And Parent.MTik.Ver.Ver_INT > 500 And Parent.MTik.Ver.Ver_INT < 618 Then

											Dim A3 As String = Microsoft.VisualBasic.Right(a1(1), 4)
											If IsNothing(A3) Then A3 = ""
											Dim Ed As Integer = 1
											Select Case A3
												Case "kbps"
													Ed = MyParams.Kbit_Size
													Dim d As Integer = a1(1).Length - 4
													If d < 0 Then d = 0
													a1(1) = Mid(a1(1), 1, d)
												Case "Mbps"
													Ed = MyParams.Kbit_Size * MyParams.Kbit_Size
													Dim d As Integer = a1(1).Length - 4
													If d < 0 Then d = 0
													a1(1) = Mid(a1(1), 1, d)
												Case Else
													If a1(1).Length > 0 Then
														If Not IsNumeric(Right(a1(1), 1)) Then
															a1(1) = Mid(a1(1), 1, a1(1).Length - 3)
															a1(1) = a1(1).Replace("bps", "").Replace("b", "").Replace("k", "").Replace(BadDecimalSeparator, GoodDecimalSeparator)
														End If
													End If
											End Select
											If a1(1).Length = 0 Then a1(1) = "0"
											MTRI.Rate.TX = CLng(a1(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)) * Ed
										Else
											MTRI.Rate.TX = CSng(a1(1).Replace(BadDecimalSeparator, GoodDecimalSeparator))
										End If
									End If
								End If
11:
							End If
						Catch ex As Exception
							Core_Base.ErrorToLog(ex, , True)
						End Try
					Case MTRI_Hash.Rx_Bits_Per_Second
						i += 1
						Try
							' rx-bits-per-second feeds Rate.TX and tx-bits-per-second feeds
							' Rate.RX. Each is divided by Kbit_Size with integer division, so with
							' Kbit_Size 1000, 2500999 becomes 2500.
							If IsNumeric(AnSplit(i)) Then MTRI.Rate.TX = CLng(AnSplit(i)) \ MyParams.Kbit_Size
						Catch ex As Exception
							Core_Base.ErrorToLog(ex)
						End Try
					Case MTRI_Hash.Tx_Bits_Per_Second
						i += 1
						Try
							If IsNumeric(AnSplit(i)) Then MTRI.Rate.RX = CLng(AnSplit(i)) \ MyParams.Kbit_Size
						Catch ex As Exception
							Core_Base.ErrorToLog(ex)
						End Try
					Case MTRI_Hash.Version
						i += 1
						MTRI.Version = AnSplit(i)
					Case MTRI_Hash.Dynamic
						i += 1
						' CBool is tried only on values of five characters or fewer, such as
						' "true" or "false". Longer text is ignored without logging.
						If AnSplit(i).Length <= 5 Then
							Try
								MTRI.Dynamic = CBool(AnSplit(i))
							Catch ex As Exception
								Core_Base.ErrorToLog(ex)
							End Try
						End If
					Case MTRI_Hash.Burst_Limit
						i += 1
						If IsNumeric(AnSplit(i)) Then MTRI.Burst_Limit = AnSplit(i)
					Case MTRI_Hash.Ret
						i += 1
						MTRI.Ret = AnSplit(i)
					Case MTRI_Hash.Total_Limit_At
						i += 1
						If IsNumeric(AnSplit(i)) Then MTRI.TotalLimitAt = CLng(AnSplit(i))
					Case MTRI_Hash.Total_Max_Limit
						i += 1
						If IsNumeric(AnSplit(i)) Then MTRI.TotalMaxLimit = CLng(AnSplit(i))
					Case MTRI_Hash.LimitAt
						i += 1
						' limit-at is read with DivFactor, so numbers without a suffix stay as
						' written. Its two parts go to MaxRX and MaxTX in the opposite order from
						' max-limit below.
						Dim Lmt As Long() = GetSpeedLimits(AnSplit(i), True)
						MTRI.LimitsAt.MaxRX = Lmt(1)
						MTRI.LimitsAt.MaxTX = Lmt(0)
					Case MTRI_Hash.Max_Limit
						i += 1
						' NoZero keeps a value of 1000000, for example from "1G", instead of
						' turning it into 0. The max-limit branch in FindParams_SimpleQueue does
						' not pass it.
						Dim Lmt As Long() = GetSpeedLimits(AnSplit(i), , True)
						MTRI.MaxLimits.MaxRX = Lmt(0)
						MTRI.MaxLimits.MaxTX = Lmt(1)
					Case MTRI_Hash.Burst_Time
						i += 1
						' Only the time before "/" is parsed, as for pcq-burst-time.
						Dim A As String() = AnSplit(i).Split("/"c)
						MTRI.burst_time = ParseMikroTikTimeString(A(0))
					Case MTRI_Hash.Login
						i += 1
						MTRI.Login = AnSplit(i)
					Case MTRI_Hash.Ip_Address
						i += 1
						MTRI.IP_Address = AnSplit(i)
					Case MTRI_Hash.First_Name
						i += 1
						MTRI.first_name = AnSplit(i)
					Case MTRI_Hash.Last_Name
						i += 1
						MTRI.last_name = AnSplit(i)
					Case MTRI_Hash.Phone
						i += 1
						MTRI.phone = AnSplit(i)
					Case MTRI_Hash.Email
						i += 1
						MTRI.email = AnSplit(i)
					Case MTRI_Hash.Dst
						i += 1
						MTRI.Dst = AnSplit(i)
					Case MTRI_Hash.Last_Logged_Out
						i += 1
						Try
							Dim dv As Date = Nothing
							' Expected as month/day/year, a space, then hour:minute:second, with a
							' three-letter lower-case month name.
							Dim AC As String() = AnSplit(i).Split(" "c)
							ReDim Preserve AC(1)
							Dim S1 As String() = AC(0).Split("/"c)
							Dim S2 As String() = AC(1).Split(":"c)
							Dim mnth As Integer = 0
							Select Case S1(0)
								Case "jan"
									mnth = 1
								Case "feb"
									mnth = 2
								Case "mar"
									mnth = 3
								Case "apr"
									mnth = 4
								Case "may"
									mnth = 5
								Case "jun"
									mnth = 6
								Case "jul"
									mnth = 7
								Case "aug"
									mnth = 8
								Case "sep"
									mnth = 9
								Case "oct"
									mnth = 10
								Case "nov"
									mnth = 11
								Case "dec"
									mnth = 12
							End Select
							' The date is built only when both the date and the time have three
							' parts; otherwise Last_Logged_Out gets the default Date. An unknown
							' month leaves mnth at 0, so New DateTime throws and the field keeps
							' its earlier value.
							If S1.Length = 3 And S2.Length = 3 Then dv = New DateTime(CInt(Int(S1(2))), mnth, CInt(Int(S1(1))), CInt(Int(S2(0))), CInt(Int(S2(1))), CInt(Int(S2(2))))
							MTRI.Last_Logged_Out = dv
						Catch ex As Exception
							Core_Base.ErrorToLog(ex)
						End Try
					Case MTRI_Hash.Software_Id
						i += 1
						MTRI.SoftwareID = AnSplit(i)
					Case MTRI_Hash.InInterface
						i += 1
						MTRI.InInterface = AnSplit(i)
					Case MTRI_Hash.ConnectionMark
						i += 1
						MTRI.ConnectionMark = AnSplit(i)
					Case MTRI_Hash.Contents
						i += 1
						MTRI.Contents = AnSplit(i)
					Case MTRI_Hash.WriteSectSinceReboot
						i += 1
						If IsNumeric(AnSplit(i)) Then MTRI.WriteSectSinceReboot = CLng(AnSplit(i))
					Case MTRI_Hash.CakeBandwidth
						i += 1
						MTRI.CakeBandwidth = GetTrafficRate2(AnSplit(i))
					Case MTRI_Hash.Table
						i += 1
						MTRI.Table = AnSplit(i)
				End Select
			Catch ex As Exception
				' An exception inside one key is logged with the whole line and parsing goes on
				' with the next piece. The record can therefore come back only partly filled.
				ErrorToLog(Information.Err.GetException, "Base string: " & MTAnswer)
			End Try
		Next
		Return MTRI
	End Function
	''' <summary>
	''' Queue parser that compares plain key text instead of hash codes. It reads a smaller set of
	''' keys than FindParams.
	''' </summary>
	Public Function FindParams_SimpleQueue(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing) As MTRI
		Dim MTRI As New MTRI With {.OrigString = MTAnswer}
		Dim AnSplit As String() = MTAnswer.Split("="c)
		For i As Integer = 1 To AnSplit.Length - 1
			Try
				Select Case AnSplit(i)
					Case "name"
						i += 1
						MTRI.Name = AnSplit(i)
					Case ".id"
						i += 1
						MTRI.ID = AnSplit(i)
					Case "disabled"
						i += 1
						Dim ds As Boolean = False
						Boolean.TryParse(AnSplit(i).Trim("'"), ds)
						MTRI.Disabled = ds
					Case "comment"
						i += 1
						MTRI.Comment = AnSplit(i)
					Case "bytes"
						i += 1
						Try
							Dim Bytes As String() = AnSplit(i).Split("/"c)
							If Bytes.Length < 2 Then ReDim Preserve Bytes(1) : Bytes(1) = 0
							If Not IsNumeric(Bytes(1)) Then
								Dim df As String = Mid(Bytes(1), 1, Bytes(1).Length - 1)
								If IsNumeric(df) Then Bytes(1) = df
							End If
							MTRI.BytesIN = CDec(Bytes(1))
							MTRI.BytesOUT = CDec(Bytes(0))
						Catch ex As Exception
							Core_Base.ErrorToLog(ex, , False)
						End Try
					Case "target"
						i += 1
						MTRI.Target = AnSplit(i)
						' Here i is already advanced and TA sits below the advance in this
						' function, so the value is not skipped twice.
						GoTo TA
					Case "interface"
						i += 1
						MTRI.InterfaceName = AnSplit(i)
					Case "target-addresses"
						i += 1
TA:
						MTRI.target_addresses2 = AnSplit(i).Split(","c)
						ReDim MTRI.target_addresses(MTRI.target_addresses2.Length - 1)
						For i1 As Integer = 0 To MTRI.target_addresses2.Length - 1
							If MTRI.target_addresses2(i1).Length > 3 Then If MTRI.target_addresses2(i1).Substring(MTRI.target_addresses2(i1).Length - 3) = "/32" Then MTRI.target_addresses2(i1) = MTRI.target_addresses2(i1).Remove(MTRI.target_addresses2(i1).Length - 3)
							MTRI.target_addresses(i1) = ConvertIPtoINT(MTRI.target_addresses2(i1))
						Next
					Case "priority"
						i += 1
						Dim a1 As String() = AnSplit(i).Split("/"c)
						If a1.Length > 0 Then
							If IsNumeric(a1(0)) Then MTRI.Priority = CInt(a1(0))
						End If
					Case "dst"
						i += 1
						MTRI.Dst = AnSplit(i)
					Case "limit-at"
						i += 1
						Dim Lmt As Long() = GetSpeedLimits(AnSplit(i), True)
						MTRI.LimitsAt.MaxRX = Lmt(1)
						MTRI.LimitsAt.MaxTX = Lmt(0)
					Case "max-limit"
						i += 1
						' Default flags: numbers without a suffix are scaled by 0.001, and a
						' result of exactly 1000000 becomes 0.
						Dim Lmt As Long() = GetSpeedLimits(AnSplit(i))
						MTRI.MaxLimits.MaxRX = Lmt(0)
						MTRI.MaxLimits.MaxTX = Lmt(1)
					Case "total-limit-at"
						i += 1
						' Unlike total-max-limit, this value is converted without an IsNumeric
						' test, so text that is not numeric is logged by the outer Catch.
						MTRI.TotalLimitAt = CLng(AnSplit(i))
					Case "total-max-limit"
						i += 1
						If IsNumeric(AnSplit(i)) Then MTRI.TotalMaxLimit = CLng(AnSplit(i))
					Case "queue"
						i += 1
						MTRI.Queue = AnSplit(i)
					Case "parent"
						i += 1
						MTRI.Parent = AnSplit(i)
					Case "total-queue"
						i += 1
						MTRI.TotalQueue = AnSplit(i)
					Case "burst-time"
						i += 1
						Dim A As String() = AnSplit(i).Split("/"c)
						MTRI.burst_time = ParseMikroTikTimeString(A(0))
					Case "rate"
						i += 1
						'1 Гбит = 1 000 000 000 Бит.
						'1 Гбит = 1000 Мбит.
						'1 Мбит = 1000 Кбит.
						'1 Кбит = 1000 бит.
						Try
							Dim Rate_str As String = AnSplit(i)
							Dim a1 As String() = Rate_str.Split("/"c)
							If a1.Length > 0 Then
								' Expects Parent to be set. With Nothing, reading Parent.MTik
								' throws, the Catch logs and both rates stay unset.
								If IsNothing(Parent.MTik) Then
									GoTo 7
								Else
									If IsNothing(Parent.MTik.Ver) = False Then
										If a1(0).Length > 3 And Parent.MTik.Ver.Ver_INT > 500 And Parent.MTik.Ver.Ver_INT < 618 Then
											Dim A3 As String = Microsoft.VisualBasic.Right(a1(0), 4)
											If IsNothing(A3) Then A3 = ""
											Dim Ed As Integer = 1
											Select Case A3
												Case "kbps"
													Ed = MyParams.Kbit_Size
													Dim d As Integer = a1(0).Length - 4
													If d < 0 Then d = 0
													a1(0) = Mid(a1(0), 1, d)
												Case "Mbps"
													Ed = MyParams.Kbit_Size * MyParams.Kbit_Size
													Dim d As Integer = a1(0).Length - 4
													If d < 0 Then d = 0
													a1(0) = Mid(a1(0), 1, d)
												Case Else
													If a1(0).Length > 0 Then
														If Not IsNumeric(Right(a1(0), 1)) Then
															a1(0) = Mid(a1(0), 1, a1(0).Length - 3)
															a1(0) = a1(0).Replace("bps", "").Replace("b", "").Replace("k", "").Replace(BadDecimalSeparator, GoodDecimalSeparator)
														End If
													End If
											End Select
											If a1(0).Length = 0 Then a1(0) = "0"
											MTRI.Rate.RX = CLng(a1(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)) * Ed
										Else
											MTRI.Rate.RX = CSng(a1(0).Replace(BadDecimalSeparator, GoodDecimalSeparator))
										End If
									End If
								End If
7:
							End If
							If a1.Length > 1 Then
								If IsNothing(Parent.MTik) Then
									GoTo 11
								Else
									If IsNothing(Parent.MTik.Ver) = False Then
										If a1(1).Length > 3 And Parent.MTik.Ver.Ver_INT > 500 And Parent.MTik.Ver.Ver_INT < 618 Then
											Dim A3 As String = Microsoft.VisualBasic.Right(a1(1), 4)
											If IsNothing(A3) Then A3 = ""
											Dim Ed As Integer = 1
											Select Case A3
												Case "kbps"
													Ed = MyParams.Kbit_Size
													Dim d As Integer = a1(1).Length - 4
													If d < 0 Then d = 0
													a1(1) = Mid(a1(1), 1, d)
												Case "Mbps"
													Ed = MyParams.Kbit_Size * MyParams.Kbit_Size
													Dim d As Integer = a1(1).Length - 4
													If d < 0 Then d = 0
													a1(1) = Mid(a1(1), 1, d)
												Case Else
													If a1(1).Length > 0 Then
														If Not IsNumeric(Right(a1(1), 1)) Then
															a1(1) = Mid(a1(1), 1, a1(1).Length - 3)
															a1(1) = a1(1).Replace("bps", "").Replace("b", "").Replace("k", "").Replace(BadDecimalSeparator, GoodDecimalSeparator)
														End If
													End If
											End Select
											If a1(1).Length = 0 Then a1(1) = "0"
											MTRI.Rate.TX = CLng(a1(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)) * Ed
										Else
											MTRI.Rate.TX = CSng(a1(1).Replace(BadDecimalSeparator, GoodDecimalSeparator))
										End If
									End If
								End If
11:
							End If
						Catch ex As Exception
							Core_Base.ErrorToLog(ex, , False)
						End Try
				End Select
			Catch ex As Exception
				ErrorToLog(Information.Err.GetException, "Base string: " & MTAnswer)
			End Try
		Next
		Return MTRI
	End Function
	''' <summary>
	''' IsError is only ever set to True here, never reset, so callers must clear it before each
	''' call if they reuse the variable.
	''' </summary>
	Public Function FindParams_SimpleQueue_Compact(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing, Optional ByRef IsError As Boolean = False) As MTRI
		Dim MTRI As New MTRI
		Dim AnSplit As String() = MTAnswer.Split("="c)
		' With exactly nine pieces, values are taken by position: 2, 4, 6 and 8 are read as .id,
		' bytes, rate and comment. The key names are not checked.
		If AnSplit.Length = 9 Then
			Try
				MTRI.ID = AnSplit(2)
			Catch ex As Exception
				IsError = True
				Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
			End Try
			Try
				Dim Bytes As String() = AnSplit(4).Split("/"c)
				If Bytes.Length < 2 Then ReDim Preserve Bytes(1) : Bytes(1) = 0
				If Not IsNumeric(Bytes(1)) Then
					Dim df As String = Mid(Bytes(1), 1, Bytes(1).Length - 1)
					If IsNumeric(df) Then Bytes(1) = df
				End If
				MTRI.BytesIN = CDec(Bytes(1))
				MTRI.BytesOUT = CDec(Bytes(0))
			Catch ex As Exception
				IsError = True
				Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
			End Try
			Try
				Dim a1 As String() = AnSplit(6).Split("/"c)
				If a1.Length > 0 Then
					' As in FindParams_SimpleQueue, Parent must be set; otherwise this Try logs
					' and sets IsError.
					If IsNothing(Parent.MTik) Then
						GoTo 1
					Else
						If IsNothing(Parent.MTik.Ver) = False Then
							If a1(0).Length > 3 And Parent.MTik.Ver.Ver_INT > 500 And Parent.MTik.Ver.Ver_INT < 618 Then
								Dim A3 As String = Microsoft.VisualBasic.Right(a1(0), 4)
								If IsNothing(A3) Then A3 = ""
								Dim Ed As Integer = 1
								Select Case A3
									Case "kbps"
										Ed = MyParams.Kbit_Size
										Dim d As Integer = a1(0).Length - 4
										If d < 0 Then d = 0
										a1(0) = Mid(a1(0), 1, d)
									Case "Mbps"
										Ed = MyParams.Kbit_Size * MyParams.Kbit_Size
										Dim d As Integer = a1(0).Length - 4
										If d < 0 Then d = 0
										a1(0) = Mid(a1(0), 1, d)
									Case Else
										If a1(0).Length > 0 Then
											If Not IsNumeric(Right(a1(0), 1)) Then
												a1(0) = Mid(a1(0), 1, a1(0).Length - 3)
												a1(0) = a1(0).Replace("bps", "").Replace("b", "").Replace("k", "").Replace(BadDecimalSeparator, GoodDecimalSeparator)
											End If
										End If
								End Select
								If a1(0).Length = 0 Then a1(0) = "0"
								MTRI.Rate.RX = CLng(a1(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)) * Ed
							Else
								MTRI.Rate.RX = CSng(a1(0).Replace(BadDecimalSeparator, GoodDecimalSeparator))
							End If
						End If
					End If
1:
				End If
				If a1.Length > 1 Then
					If IsNothing(Parent.MTik) Then
						GoTo 2
					Else
						If IsNothing(Parent.MTik.Ver) = False Then
							If a1(1).Length > 3 And Parent.MTik.Ver.Ver_INT > 500 And Parent.MTik.Ver.Ver_INT < 618 Then
								Dim A3 As String = Microsoft.VisualBasic.Right(a1(1), 4)
								If IsNothing(A3) Then A3 = ""
								Dim Ed As Integer = 1
								Select Case A3
									Case "kbps"
										Ed = MyParams.Kbit_Size
										Dim d As Integer = a1(1).Length - 4
										If d < 0 Then d = 0
										a1(1) = Mid(a1(1), 1, d)
									Case "Mbps"
										Ed = MyParams.Kbit_Size * MyParams.Kbit_Size
										Dim d As Integer = a1(1).Length - 4
										If d < 0 Then d = 0
										a1(1) = Mid(a1(1), 1, d)
									Case Else
										If a1(1).Length > 0 Then
											If Not IsNumeric(Right(a1(1), 1)) Then
												a1(1) = Mid(a1(1), 1, a1(1).Length - 3)
												a1(1) = a1(1).Replace("bps", "").Replace("b", "").Replace("k", "").Replace(BadDecimalSeparator, GoodDecimalSeparator)
											End If
										End If
								End Select
								If a1(1).Length = 0 Then a1(1) = "0"
								MTRI.Rate.TX = CLng(a1(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)) * Ed
							Else
								MTRI.Rate.TX = CSng(a1(1).Replace(BadDecimalSeparator, GoodDecimalSeparator))
							End If
						End If
					End If
2:
				End If
			Catch ex As Exception
				IsError = True
				Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
			End Try
			Try
				MTRI.Comment = AnSplit(8)
			Catch ex As Exception
				IsError = True
				Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
			End Try
		Else
			' Any other shape falls back to a key scan. Here IsError is set only by the outer
			' Catch, not by failures inside the bytes or rate branches.
			For i As Integer = 1 To AnSplit.Length - 1
				Try
					Select Case AnSplit(i)
						Case ".id"
							i += 1
							MTRI.ID = AnSplit(i)
						Case "bytes"
							i += 1
							Try
								Dim Bytes As String() = AnSplit(i).Split("/"c)
								If Bytes.Length < 2 Then ReDim Preserve Bytes(1) : Bytes(1) = 0
								If Not IsNumeric(Bytes(1)) Then
									Dim df As String = Mid(Bytes(1), 1, Bytes(1).Length - 1)
									If IsNumeric(df) Then Bytes(1) = df
								End If
								MTRI.BytesIN = CDec(Bytes(1))
								MTRI.BytesOUT = CDec(Bytes(0))
							Catch ex As Exception
								Core_Base.ErrorToLog(ex, , False)
							End Try
						Case "rate"
							i += 1
							Try
								Dim Rate_str As String = AnSplit(i)
								Dim a1 As String() = Rate_str.Split("/"c)
								If a1.Length > 0 Then
									If IsNothing(Parent.MTik) Then
										GoTo 3
									Else
										If IsNothing(Parent.MTik.Ver) = False Then
											If a1(0).Length > 3 And Parent.MTik.Ver.Ver_INT > 500 And Parent.MTik.Ver.Ver_INT < 618 Then
												Dim A3 As String = Microsoft.VisualBasic.Right(a1(0), 4)
												If IsNothing(A3) Then A3 = ""
												Dim Ed As Integer = 1
												Select Case A3
													Case "kbps"
														Ed = MyParams.Kbit_Size
														Dim d As Integer = a1(0).Length - 4
														If d < 0 Then d = 0
														a1(0) = Mid(a1(0), 1, d)
													Case "Mbps"
														Ed = MyParams.Kbit_Size * MyParams.Kbit_Size
														Dim d As Integer = a1(0).Length - 4
														If d < 0 Then d = 0
														a1(0) = Mid(a1(0), 1, d)
													Case Else
														If a1(0).Length > 0 Then
															If Not IsNumeric(Right(a1(0), 1)) Then
																a1(0) = Mid(a1(0), 1, a1(0).Length - 3)
																a1(0) = a1(0).Replace("bps", "").Replace("b", "").Replace("k", "").Replace(BadDecimalSeparator, GoodDecimalSeparator)
															End If
														End If
												End Select
												If a1(0).Length = 0 Then a1(0) = "0"
												MTRI.Rate.RX = CLng(a1(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)) * Ed
											Else
												MTRI.Rate.RX = CSng(a1(0).Replace(BadDecimalSeparator, GoodDecimalSeparator))
											End If
										End If
									End If
3:
								End If
								If a1.Length > 1 Then
									If IsNothing(Parent.MTik) Then
										GoTo 4
									Else
										If IsNothing(Parent.MTik.Ver) = False Then
											If a1(1).Length > 3 And Parent.MTik.Ver.Ver_INT > 500 And Parent.MTik.Ver.Ver_INT < 618 Then
												Dim A3 As String = Microsoft.VisualBasic.Right(a1(1), 4)
												If IsNothing(A3) Then A3 = ""
												Dim Ed As Integer = 1
												Select Case A3
													Case "kbps"
														Ed = MyParams.Kbit_Size
														Dim d As Integer = a1(1).Length - 4
														If d < 0 Then d = 0
														a1(1) = Mid(a1(1), 1, d)
													Case "Mbps"
														Ed = MyParams.Kbit_Size * MyParams.Kbit_Size
														Dim d As Integer = a1(1).Length - 4
														If d < 0 Then d = 0
														a1(1) = Mid(a1(1), 1, d)
													Case Else
														If a1(1).Length > 0 Then
															If Not IsNumeric(Right(a1(1), 1)) Then
																a1(1) = Mid(a1(1), 1, a1(1).Length - 3)
																a1(1) = a1(1).Replace("bps", "").Replace("b", "").Replace("k", "").Replace(BadDecimalSeparator, GoodDecimalSeparator)
															End If
														End If
												End Select
												If a1(1).Length = 0 Then a1(1) = "0"
												MTRI.Rate.TX = CLng(a1(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)) * Ed
											Else
												MTRI.Rate.TX = CSng(a1(1).Replace(BadDecimalSeparator, GoodDecimalSeparator))
											End If
										End If
									End If
4:
								End If
							Catch ex As Exception
								Core_Base.ErrorToLog(ex)
							End Try
						Case "comment"
							i += 1
							MTRI.Comment = AnSplit(i)
					End Select
				Catch ex As Exception
					IsError = True
					Core_Base.ErrorToLog(ex)
				End Try
			Next
		End If
		Return MTRI
	End Function
	''' <summary>
	''' Reads only .id, address and mac-address; every other key is skipped.
	''' </summary>
	Public Function FindParams_ARP_Compact(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing) As MTRI
		Dim MTRI As New MTRI
		Dim AnSplit As String() = MTAnswer.Split("="c)
		For i As Integer = 1 To AnSplit.Length - 1
			Try
				Select Case AnSplit(i)
					Case ".id"
						i += 1
						MTRI.ID = AnSplit(i)
					Case "address"
						i += 1
						MTRI.address = AnSplit(i)
						MTRI.address2 = ConvertIPtoINT(MTRI.address)
						MTRI.address3 = ConvertIPtoUINT(MTRI.address)
						MTRI.Address4.AddRange(GetIpList3(AnSplit(i)))
					Case "mac-address"
						i += 1
						MTRI.MAC = AnSplit(i)
						Dim n1 As Long
						' No length check here: any hex text that fits a Long is accepted, and a
						' failure gives 0 without logging.
						Long.TryParse(MTRI.MAC.Replace(":", ""), Globalization.NumberStyles.HexNumber, Nothing, n1)
						MTRI.MAC2 = n1
						MTRI.MAC_address2 = n1
				End Select
			Catch ex As Exception
				Core_Base.ErrorToLog(ex)
			End Try
		Next
		Return MTRI
	End Function
	''' <summary>
	''' Reads name and data at positions 2 and 4. The key names are not checked.
	''' </summary>
	Public Function FindParams_DNS_Compact(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing) As MTRI
		Dim MTRI As New MTRI
		Dim AnSplit As String() = MTAnswer.Split("="c)
		Try
			MTRI.Name = AnSplit(2)
			MTRI.Data = AnSplit(4)
		Catch ex As Exception
			Core_Base.ErrorToLog(ex)
		End Try
		Return MTRI
	End Function
	''' <summary>
	''' Same keys as FindParams_ARP_Compact plus interface, dynamic and comment.
	''' </summary>
	Public Function FindParams_ARP_Full(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing) As MTRI
		Dim MTRI As New MTRI
		Dim AnSplit As String() = MTAnswer.Split("="c)
		For i As Integer = 1 To AnSplit.Length - 1
			Try
				Select Case AnSplit(i)
					Case ".id"
						i += 1
						MTRI.ID = AnSplit(i)
					Case "address"
						i += 1
						MTRI.address = AnSplit(i)
						MTRI.address2 = ConvertIPtoINT(MTRI.address)
						MTRI.address3 = ConvertIPtoUINT(MTRI.address)
						MTRI.Address4.AddRange(GetIpList3(AnSplit(i)))
					Case "mac-address"
						i += 1
						MTRI.MAC = AnSplit(i)
						Dim n1 As Long
						Long.TryParse(MTRI.MAC.Replace(":", ""), Globalization.NumberStyles.HexNumber, Nothing, n1)
						MTRI.MAC2 = n1
						MTRI.MAC_address2 = n1
					Case "interface"
						i += 1
						MTRI.InterfaceName = AnSplit(i)
					Case "dynamic"
						i += 1
						Try
							' No length test here, unlike FindParams_DHCP2. Text that CBool
							' rejects is logged and Dynamic keeps its default.
							MTRI.Dynamic = CBool(AnSplit(i))
						Catch ex As Exception
							Core_Base.ErrorToLog(ex)
						End Try
					Case "comment"
						i += 1
						MTRI.Comment = AnSplit(i)
				End Select
			Catch ex As Exception
				Core_Base.ErrorToLog(ex)
			End Try
		Next
		Return MTRI
	End Function
	Public Function FindParams_ActivePPP(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing) As MTRI
		Dim MTRI As New MTRI
		Dim AnSplit As String() = MTAnswer.Split("="c)
		' Eleven or thirteen pieces are read by position as .id, name, address, caller-id and
		' uptime. Comment is read at position 12 when there are thirteen pieces.
		If AnSplit.Length = 11 Or AnSplit.Length = 13 Then
			Try
				MTRI.ID = AnSplit(2)
			Catch ex As Exception
				Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
			End Try
			Try
				MTRI.Name = AnSplit(4)
			Catch ex As Exception
				Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
			End Try
			Try
				MTRI.address = AnSplit(6)
				MTRI.address2 = ConvertIPtoINT(MTRI.address)
				MTRI.address3 = ConvertIPtoUINT(MTRI.address)
				MTRI.Address4.AddRange(GetIpList3(AnSplit(6)))
			Catch ex As Exception
				Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
			End Try
			Try
				MTRI.CallerID = AnSplit(8)
			Catch ex As Exception
				Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
			End Try
			Try
				MTRI.Uptime = ParseMikroTikTimeString(AnSplit(10))
			Catch ex As Exception
				Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
			End Try
			Try
				If AnSplit.Length > 11 Then MTRI.Comment = AnSplit(12)
			Catch ex As Exception
				Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
			End Try
		Else
			' Other shapes are scanned by key. Uptime goes through ParseMikroTikTimeString in both
			' paths.
			For i As Integer = 1 To AnSplit.Length - 1
				Try
					Select Case AnSplit(i)
						Case ".id"
							i += 1
							MTRI.ID = AnSplit(i)
						Case "name"
							i += 1
							MTRI.Name = AnSplit(i)
						Case "address"
							i += 1
							MTRI.address = AnSplit(i)
							MTRI.address2 = ConvertIPtoINT(MTRI.address)
							MTRI.address3 = ConvertIPtoUINT(MTRI.address)
							MTRI.Address4.AddRange(GetIpList3(AnSplit(i)))
						Case "caller-id"
							i += 1
							MTRI.CallerID = AnSplit(i)
						Case "comment"
							i += 1
							MTRI.Comment = AnSplit(i)
						Case "uptime"
							i += 1
							MTRI.Uptime = ParseMikroTikTimeString(AnSplit(i))
					End Select
				Catch ex As Exception
					Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
				End Try
			Next
		End If
		Return MTRI
	End Function
	Public Function FindParams_DHCP(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing) As MTRI
		Dim MTRI As New MTRI
		Dim AnSplit As String() = MTAnswer.Split("="c)
		For i As Integer = 1 To AnSplit.Length - 1
			Try
				Select Case AnSplit(i)
					Case ".id"
						i += 1
						MTRI.ID = AnSplit(i)
					Case "address"
						i += 1
						MTRI.address = AnSplit(i)
						MTRI.address2 = ConvertIPtoINT(MTRI.address)
						MTRI.address3 = ConvertIPtoUINT(MTRI.address)
						MTRI.Address4.AddRange(GetIpList3(AnSplit(i)))
					Case "mac-address"
						i += 1
						MTRI.MAC = AnSplit(i)
						Dim n1 As Long = 0
						Try
							Dim A As String = MTRI.MAC.Replace(":", "")
							If A.Length = 12 Then n1 = Long.Parse(A, Globalization.NumberStyles.HexNumber)
						Catch ex As Exception
							Core_Base.ErrorToLog(ex, , False)
						End Try
						MTRI.MAC2 = n1
						MTRI.MAC_address2 = n1
					Case "active-address"
						i += 1
						MTRI.active_address = AnSplit(i)
					Case "client-id"
						i += 1
						MTRI.ClientID = AnSplit(i)
					Case "server"
						i += 1
						MTRI.Server = AnSplit(i)
					Case "host-name"
						i += 1
						MTRI.HostName = AnSplit(i)
					Case "comment"
						i += 1
						MTRI.Comment = AnSplit(i)
				End Select
			Catch ex As Exception
				ErrorToLog(Information.Err.GetException, "Base string: " & MTAnswer)
			End Try
		Next
		Return MTRI
	End Function
	''' <summary>
	''' Same keys as FindParams_DHCP plus dynamic.
	''' </summary>
	Public Function FindParams_DHCP2(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing) As MTRI
		Dim MTRI As New MTRI
		Dim AnSplit As String() = MTAnswer.Split("="c)
		For i As Integer = 1 To AnSplit.Length - 1
			Try
				Select Case AnSplit(i)
					Case ".id"
						i += 1
						MTRI.ID = AnSplit(i)
					Case "address"
						i += 1
						MTRI.address = AnSplit(i)
						MTRI.address2 = ConvertIPtoINT(MTRI.address)
						MTRI.address3 = ConvertIPtoUINT(MTRI.address)
						MTRI.Address4.AddRange(GetIpList3(AnSplit(i)))
					Case "mac-address"
						i += 1
						MTRI.MAC = AnSplit(i)
						Dim n1 As Long = 0
						Try
							Dim A As String = MTRI.MAC.Replace(":", "")
							If A.Length = 12 Then n1 = Long.Parse(A, Globalization.NumberStyles.HexNumber)
						Catch ex As Exception
							Core_Base.ErrorToLog(ex, , False)
						End Try
						MTRI.MAC2 = n1
						MTRI.MAC_address2 = n1
					Case "active-address"
						i += 1
						MTRI.active_address = AnSplit(i)
					Case "client-id"
						i += 1
						MTRI.ClientID = AnSplit(i)
					Case "server"
						i += 1
						MTRI.Server = AnSplit(i)
					Case "host-name"
						i += 1
						MTRI.HostName = AnSplit(i)
					Case "comment"
						i += 1
						MTRI.Comment = AnSplit(i)
					Case "dynamic"
						i += 1
						If AnSplit(i).Length <= 5 Then
							Try
								MTRI.Dynamic = CBool(AnSplit(i))
							Catch ex As Exception
								Core_Base.ErrorToLog(ex)
							End Try
						End If
				End Select
			Catch ex As Exception
				ErrorToLog(Information.Err.GetException, "Base string: " & MTAnswer)
			End Try
		Next
		Return MTRI
	End Function
	''' <summary>
	''' Lines for active hotspot sessions. Byte counters are taken only when numeric; otherwise they
	''' keep their defaults.
	''' </summary>
	Public Function FindParams_HotSpotActive(MTAnswer As String) As MTRI
		Dim MTRI As New MTRI With {.OrigString = MTAnswer}
		Dim AnSplit As String() = MTAnswer.Split("="c)
		For i As Integer = 1 To AnSplit.Length - 1
			Try
				Select Case AnSplit(i)
					Case ".id"
						i += 1
						MTRI.ID = AnSplit(i)
					Case "user"
						i += 1
						MTRI.User = AnSplit(i)
					Case "address"
						i += 1
						MTRI.address = AnSplit(i)
						MTRI.address2 = ConvertIPtoINT(MTRI.address)
						MTRI.address3 = ConvertIPtoUINT(MTRI.address)
						MTRI.Address4.AddRange(GetIpList3(AnSplit(i)))
					Case "mac-address"
						i += 1
						MTRI.MAC = AnSplit(i)
						Dim n1 As Long = 0
						Try
							Dim A As String = MTRI.MAC.Replace(":", "")
							If A.Length = 12 Then n1 = Long.Parse(A, Globalization.NumberStyles.HexNumber)
						Catch ex As Exception
							Core_Base.ErrorToLog(ex)
						End Try
						MTRI.MAC2 = n1
						MTRI.MAC_address2 = n1
						' Jumps into the src-mac-address branch, which parses MAC again and sets
						' the same two fields.
						GoTo Label0001
					Case "src-mac-address"
						i += 1
						MTRI.MAC = AnSplit(i)
Label0001:
						Dim n1 As Long = 0
						Try
							Dim A As String = MTRI.MAC.Replace(":", "")
							If A.Length = 12 Then n1 = Long.Parse(A, Globalization.NumberStyles.HexNumber)
						Catch ex As Exception
							Core_Base.ErrorToLog(ex)
						End Try
						MTRI.MAC2 = n1
						MTRI.MAC_address2 = n1
					Case "comment"
						i += 1
						MTRI.Comment = AnSplit(i)
					Case "bytes-in"
						i += 1
						If IsNumeric(AnSplit(i)) Then MTRI.BytesIN = CDec(AnSplit(i))
					Case "bytes-out"
						i += 1
						If IsNumeric(AnSplit(i)) Then MTRI.BytesOUT = CDec(AnSplit(i))
				End Select
			Catch ex As Exception
				ErrorToLog(Information.Err.GetException, "Base string: " & MTAnswer)
			End Try
		Next
		Return MTRI
	End Function
	Public Function FindParams_HotSpot(MTAnswer As String) As MTRI
		Dim MTRI As New MTRI With {.OrigString = MTAnswer}
		Dim AnSplit As String() = MTAnswer.Split("="c)
		For i As Integer = 1 To AnSplit.Length - 1
			Try
				Select Case AnSplit(i)
					Case "name"
						i += 1
						MTRI.Name = AnSplit(i)
					Case ".id"
						i += 1
						MTRI.ID = AnSplit(i)
					Case "disabled"
						i += 1
						Dim ds As Boolean = False
						Boolean.TryParse(AnSplit(i).Trim("'"), ds)
						MTRI.Disabled = ds
					Case "comment"
						i += 1
						MTRI.Comment = AnSplit(i)
					Case "user"
						i += 1
						MTRI.User = AnSplit(i)
					Case "password"
						i += 1
						MTRI.Pass = AnSplit(i)
					Case "address"
						i += 1
						MTRI.address = AnSplit(i)
						MTRI.address2 = ConvertIPtoINT(MTRI.address)
						MTRI.address3 = ConvertIPtoUINT(MTRI.address)
						MTRI.Address4.AddRange(GetIpList3(AnSplit(i)))
					Case "src-mac-address"
						i += 1
						MTRI.MAC = AnSplit(i)
Label0001:
						Dim n1 As Long = 0
						Try
							Dim A As String = MTRI.MAC.Replace(":", "")
							If A.Length = 12 Then n1 = Long.Parse(A, Globalization.NumberStyles.HexNumber)
						Catch ex As Exception
							Core_Base.ErrorToLog(ex)
						End Try
						MTRI.MAC2 = n1
						MTRI.MAC_address2 = n1
					Case "mac-address"
						i += 1
						MTRI.MAC = AnSplit(i)
						Dim n1 As Long = 0
						Try
							Dim A As String = MTRI.MAC.Replace(":", "")
							If A.Length = 12 Then n1 = Long.Parse(A, Globalization.NumberStyles.HexNumber)
						Catch ex As Exception
							Core_Base.ErrorToLog(ex)
						End Try
						MTRI.MAC2 = n1
						MTRI.MAC_address2 = n1
						' Jumps back up into the src-mac-address branch, which parses MAC again
						' and sets the same two fields.
						GoTo Label0001
					Case "interface"
						i += 1
						MTRI.InterfaceName = AnSplit(i)
				End Select
			Catch ex As Exception
				ErrorToLog(Information.Err.GetException, "Base string: " & MTAnswer)
			End Try
		Next
		Return MTRI
	End Function
	''' <summary>
	''' Takes the value at position 2, which is the first value in the line.
	''' </summary>
	Public Function FindParams_ID(MTAnswer As String) As MTRI
		Dim MTRI As New MTRI
		Dim AnSplit As String() = MTAnswer.Split("="c)
		Try
			MTRI.ID = AnSplit(2)
		Catch ex As Exception
			Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
		End Try
		Return MTRI
	End Function
	Public Function FindParams_Ret(MTAnswer As String) As MTRI
		Dim MTRI As New MTRI
		Dim AnSplit As String() = MTAnswer.Split("="c)
		Try
			' Same as FindParams_ID, but a line with no value leaves Ret unset without logging.
			If AnSplit.Length > 2 Then MTRI.Ret = AnSplit(2)
		Catch ex As Exception
			Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
		End Try
		Return MTRI
	End Function
	Public Function FindParams_AddressList(MTAnswer As String) As MTRI
		Dim MTRI As New MTRI
		Dim AnSplit As String() = MTAnswer.Split("="c)
		' Replies with fewer than ten pieces go to the general parser. Longer ones are read by
		' position as .id, address, list, disabled and comment.
		If AnSplit.Length < 10 Then Return FindParams(MTAnswer)
		Try
			MTRI.ID = AnSplit(2)
		Catch ex As Exception
			Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
		End Try
		Try
			MTRI.address = AnSplit(4)
			MTRI.address2 = ConvertIPtoINT(MTRI.address)
			MTRI.address3 = ConvertIPtoUINT(MTRI.address)
			MTRI.Address4.AddRange(GetIpList3(AnSplit(4)))
		Catch ex As Exception
			Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
		End Try
		Try
			MTRI.list = AnSplit(6)
			MTRI.listUP = MTRI.list.ToUpper
		Catch ex As Exception
			Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
		End Try
		Try
			Dim ds As Boolean = False
			' TryParse accepts only "true" or "false", in any case. Anything else leaves Disabled
			' False.
			Boolean.TryParse(AnSplit(8), ds)
			MTRI.Disabled = ds
		Catch ex As Exception
			Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
		End Try
		Try
			If AnSplit.Length > 9 Then MTRI.Comment = AnSplit(10)
		Catch ex As Exception
			Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
		End Try
		Return MTRI
	End Function
	''' <summary>
	''' Read by position as .id and name. Address and comment are read only when the line has enough
	''' pieces.
	''' </summary>
	Public Function FindParams_DNS(MTAnswer As String) As MTRI
		Dim MTRI As New MTRI
		Dim AnSplit As String() = MTAnswer.Split("="c)
		Try
			MTRI.ID = AnSplit(2)
		Catch ex As Exception
			Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
		End Try
		Try
			MTRI.Name = AnSplit(4)
		Catch ex As Exception
			Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
		End Try
		Try
			If AnSplit.Length > 6 Then
				' Address4 is not filled here, unlike the other address readers.
				MTRI.address = AnSplit(6)
				MTRI.address2 = ConvertIPtoINT(MTRI.address)
				MTRI.address3 = ConvertIPtoUINT(MTRI.address)
			End If
		Catch ex As Exception
			Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
		End Try
		Try
			If AnSplit.Length > 8 Then MTRI.Comment = AnSplit(8)
		Catch ex As Exception
			Core_Base.ErrorToLog(ex, "Base string: " & MTAnswer, False)
		End Try
		Return MTRI
	End Function
	''' <summary>
	''' Parses a "first/second" limit into two numbers in k units. Suffix k counts 1, M counts 1000
	''' and G counts 1000000. No suffix counts 0.001, or 1 when DivFactor is set. Example:
	''' "10M/512k" gives {10000, 512}, and "2000000/1000000" without DivFactor gives {2000, 1000}.
	''' </summary>
	Public Function GetSpeedLimits(Lim As String, Optional DivFactor As Boolean = False, Optional NoZero As Boolean = False) As Long()
		Dim Rt1 As Long() = {0, 0}
		Try
			Dim A As String() = Lim.Split("/"c)
			' Pads to two parts, so a single value like "5M" gets a second part of Nothing, which
			' becomes 0 below.
			ReDim Preserve A(1)
			Dim Result_VALUE As String = A(0)
			Dim Result_VALUE2 As String = A(1)
			'K
			Dim ValueK As Single = 0.001
			Dim ValueK1 As Single = 0.001
			Select Case Right(A(0), 1)
				Case "k"
					ValueK = 1
				Case "M"
					ValueK = 1000
				Case "G"
					ValueK = 1000000
				Case Else
					If DivFactor Then ValueK = 1
			End Select
			Select Case Right(A(1), 1)
				Case "k"
					ValueK1 = 1
				Case "M"
					ValueK1 = 1000
				Case "G"
					ValueK1 = 1000000
				Case Else
					If DivFactor Then ValueK1 = 1
			End Select
			Dim Rt As String = Right(Result_VALUE, 1)
			Dim CK() As String = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}
			' Removes at most one trailing character that is not a digit. The digit list holds
			' strings because Right returns a string.
			If Array.IndexOf(CK, Rt) = -1 Then If Result_VALUE.Length > 0 Then Result_VALUE = Mid(Result_VALUE, 1, Result_VALUE.Length - 1)

			If IsNothing(Result_VALUE2) Then Result_VALUE2 = ""
			Dim Rt2 As String = Right(Result_VALUE2, 1)
			If Array.IndexOf(CK, Rt2) = -1 Then
				If Result_VALUE2.Length > 0 Then Result_VALUE2 = Mid(Result_VALUE2, 1, Result_VALUE2.Length - 1)
			End If
			' An empty part, such as the one left from a lone "M", counts as 0.
			If Result_VALUE.Length = 0 Then Result_VALUE = 0
			If Result_VALUE2.Length = 0 Then Result_VALUE2 = 0
			' The text is converted implicitly and the product is rounded to the nearest whole
			' Long, so "1500" with no suffix gives 2.
			Rt1(0) = Result_VALUE * ValueK
			Rt1(1) = Result_VALUE2 * ValueK1
			' Unless NoZero is set, a part equal to 1000000 is stored as 0.
			If NoZero = False Then
				If Rt1(0) = 1000000 Then Rt1(0) = 0
				If Rt1(1) = 1000000 Then Rt1(1) = 0
			End If
		Catch ex As Exception
			' On failure the result holds {0, 0}, or whatever parts were computed before the
			' exception.
			Core_Base.ErrorToLog(ex)
		End Try
		Return Rt1
	End Function
	''' <summary>
	''' Converts a rate with an optional K or M suffix, in either case, to k units: "8M" gives 8000,
	''' "64k" gives 64 and "64000" gives 64. There is no Try here, so non-numeric text throws to the
	''' caller.
	''' </summary>
	Friend Function GetTrafficRate(Traf As String) As Long

		Dim Result_VALUE As String = Traf
		Dim ValueK As Single = 0.001
		Select Case Right(Result_VALUE, 1).ToUpper
			Case "K"
				ValueK = 1
			Case "M"
				ValueK = 1000
		End Select
		If Not IsNumeric(Microsoft.VisualBasic.Right(Result_VALUE, 1)) Then Result_VALUE = Result_VALUE.Remove(Result_VALUE.Length - 1)
		Dim A As Double = CDbl(Result_VALUE) * ValueK
		Return CLng(CDbl(Result_VALUE) * ValueK)
	End Function
	''' <summary>
	''' Like GetTrafficRate, but a plain number keeps factor 1: "64000" stays 64000 and "8M" gives
	''' 8000. Failures are logged and 0 is returned.
	''' </summary>
	Friend Function GetTrafficRate2(Traf As String) As Long
		Try
			Dim Result_VALUE As String = Traf
			Dim ValueK As Single = 1
			Select Case Right(Result_VALUE, 1).ToUpper
				Case "K"
					ValueK = 1
				Case "M"
					ValueK = 1000
			End Select
			If Not IsNumeric(Right(Result_VALUE, 1)) Then Result_VALUE = Result_VALUE.Remove(Result_VALUE.Length - 1)
			' The Double result is rounded to the nearest whole number on return as Long.
			Return (CDbl(Result_VALUE) * ValueK)
		Catch ex As Exception
			Core_Base.ErrorToLog(ex)
		End Try
		Return 0
	End Function

	''' <summary>
	''' Hash codes for every key that FindParams recognises, computed once when the module is first
	''' used. Limit_At and LimitAt hold the same value. Routing_Table holds the hash of
	''' "routing-mark", so both routing keys fill Routing_Mark.
	''' </summary>
	Friend Class MTRI_HashClass
		Friend Name As Integer = "name".GetHashCode
		Friend ID As Integer = ".id".GetHashCode
		Friend Disabled As Integer = "disabled".GetHashCode
		Friend Comment As Integer = "comment".GetHashCode
		Friend Password As Integer = "password".GetHashCode
		Friend Address As Integer = "address".GetHashCode
		Friend Src_Mac_Address As Integer = "src-mac-address".GetHashCode
		Friend Mac_Address As Integer = "mac-address".GetHashCode
		Friend InterfaceH As Integer = "interface".GetHashCode
		Friend Caller_id As Integer = "caller-id".GetHashCode
		Friend Uptime As Integer = "uptime".GetHashCode
		Friend ActiveAddress As Integer = "active-address".GetHashCode
		Friend Client_id As Integer = "client-id".GetHashCode
		Friend Server As Integer = "server".GetHashCode
		Friend HostName As Integer = "host-name".GetHashCode
		Friend Dynamic As Integer = "dynamic".GetHashCode
		Friend Rate As Integer = "rate".GetHashCode
		Friend Bytes As Integer = "bytes".GetHashCode
		Friend kbps As Integer = "kbps".GetHashCode
		Friend Mbps As Integer = "Mbps".GetHashCode
		Friend TotalQueue As Integer = "total-queue".GetHashCode
		Friend Queue As Integer = "queue".GetHashCode
		Friend Total_Max_Limit As Integer = "total-max-limit".GetHashCode
		Friend Total_Limit_At As Integer = "total-limit-at".GetHashCode
		Friend Max_Limit As Integer = "max-limit".GetHashCode
		Friend LimitAt As Integer = "limit-at".GetHashCode
		Friend Dst As Integer = "dst".GetHashCode
		Friend Priority As Integer = "priority".GetHashCode
		Friend Target_Addresses As Integer = "target-addresses".GetHashCode
		Friend Target As Integer = "target".GetHashCode
		Friend List As Integer = "list".GetHashCode
		Friend User As Integer = "user".GetHashCode
		Friend Action As Integer = "action".GetHashCode
		Friend Vendor As Integer = "vendor".GetHashCode
		Friend Chain As Integer = "chain".GetHashCode
		Friend Local_Address As Integer = "local-address".GetHashCode
		Friend Passthrough As Integer = "passthrough".GetHashCode
		Friend Parent As Integer = "parent".GetHashCode
		Friend Network As Integer = "network".GetHashCode
		Friend Src_Address As Integer = "src-address".GetHashCode
		Friend Dst_Address As Integer = "dst-address".GetHashCode
		Friend Remote_Address As Integer = "remote-address".GetHashCode
		Friend Dst_Address_List As Integer = "dst-address-list".GetHashCode
		Friend Src_Port As Integer = "src-port".GetHashCode
		Friend Kind As Integer = "kind".GetHashCode
		Friend Sfq_Perturb As Integer = "sfq-perturb".GetHashCode
		Friend Dst_Port As Integer = "dst-port".GetHashCode
		Friend To_Ports As Integer = "to-ports".GetHashCode
		Friend Src_Address_List As Integer = "src-address-list".GetHashCode
		Friend New_Routing_Mark As Integer = "new-routing-mark".GetHashCode
		Friend Routing_Table As Integer = "routing-mark".GetHashCode
		Friend Protocol As Integer = "protocol".GetHashCode
		Friend Service As Integer = "service".GetHashCode
		Friend Tcp_State As Integer = "tcp-state".GetHashCode
		Friend Port As Integer = "port".GetHashCode
		Friend Time As Integer = "time".GetHashCode
		Friend Timeout As Integer = "timeout".GetHashCode
		Friend Size As Integer = "size".GetHashCode
		Friend Sent As Integer = "sent".GetHashCode
		Friend Received As Integer = "received".GetHashCode
		Friend Packet_Loss As Integer = "packet-loss".GetHashCode
		Friend DateH As Integer = "date".GetHashCode
		Friend Started As Integer = "started".GetHashCode
		Friend New_Packet_Mark As Integer = "new-packet-mark".GetHashCode
		Friend Packet_Mark As Integer = "packet-mark".GetHashCode
		Friend Pcq_Burst_Rate As Integer = "pcq-burst-rate".GetHashCode
		Friend Pcq_Burst_Threshold As Integer = "pcq-burst-threshold".GetHashCode
		Friend Pcq_Burst_Time As Integer = "pcq-burst-time".GetHashCode
		Friend Pcq_Rate As Integer = "pcq-rate".GetHashCode
		Friend Pcq_Classifier As Integer = "pcq-classifier".GetHashCode
		Friend GroupH As Integer = "group".GetHashCode
		Friend Policy As Integer = "policy".GetHashCode
		Friend Gateway As Integer = "gateway".GetHashCode
		Friend Gateway_Status As Integer = "gateway-status".GetHashCode
		Friend Cpu_Count As Integer = "cpu-count".GetHashCode
		Friend Customer As Integer = "customer".GetHashCode
		Friend Username As Integer = "username".GetHashCode
		Friend Pcq_Limit As Integer = "pcq-limit".GetHashCode
		Friend Pcq_Total_Limit As Integer = "pcq-total-limit".GetHashCode
		Friend TypeH As Integer = "type".GetHashCode
		Friend Service_Name As Integer = "service-name".GetHashCode
		Friend Bytes_In As Integer = "bytes-in".GetHashCode
		Friend Bytes_Out As Integer = "bytes-out".GetHashCode
		Friend Ranges As Integer = "ranges".GetHashCode
		Friend Rx_Bits_Per_Second As Integer = "rx-bits-per-second".GetHashCode
		Friend Tx_Bits_Per_Second As Integer = "tx-bits-per-second".GetHashCode
		Friend Version As Integer = "version".GetHashCode
		Friend Burst_Limit As Integer = "burst-limit".GetHashCode
		Friend Ret As Integer = "ret".GetHashCode
		Friend Limit_At As Integer = "limit-at".GetHashCode
		Friend Burst_Time As Integer = "burst-time".GetHashCode
		Friend Login As Integer = "login".GetHashCode
		Friend Ip_Address As Integer = "ip-address".GetHashCode
		Friend First_Name As Integer = "first-name".GetHashCode
		Friend Last_Name As Integer = "last-name".GetHashCode
		Friend Phone As Integer = "phone".GetHashCode
		Friend Email As Integer = "email".GetHashCode
		Friend Last_Logged_Out As Integer = "last-logged-out".GetHashCode
		Friend Software_Id As Integer = "software-id".GetHashCode
		Friend jan As Integer = "jan".GetHashCode
		Friend feb As Integer = "feb".GetHashCode
		Friend mar As Integer = "mar".GetHashCode
		Friend apr As Integer = "apr".GetHashCode
		Friend may As Integer = "may".GetHashCode
		Friend jun As Integer = "jun".GetHashCode
		Friend jul As Integer = "jul".GetHashCode
		Friend aug As Integer = "aug".GetHashCode
		Friend sep As Integer = "sep".GetHashCode
		Friend oct As Integer = "oct".GetHashCode
		Friend nov As Integer = "nov".GetHashCode
		Friend dec As Integer = "dec".GetHashCode
		Friend To_Addresses As Integer = "to-addresses".GetHashCode
		Friend Profile As Integer = "profile".GetHashCode
		Friend Parent_Proxy As Integer = "parent-proxy".GetHashCode
		Friend Redirect_To As Integer = "redirect-to".GetHashCode
		Friend Serial_Number As Integer = "serial-number".GetHashCode
		Friend Model As Integer = "model".GetHashCode
		Friend InInterface As Integer = "in-interface".GetHashCode
		Friend ConnectionMark As Integer = "connection-mark".GetHashCode
		Friend Contents As Integer = "contents".GetHashCode
		Friend ActualProfile As Integer = "actual-profile".GetHashCode
		Friend WriteSectSinceReboot As Integer = "write-sect-since-reboot".GetHashCode
		Friend CakeBandwidth As Integer = "cake-bandwidth".GetHashCode
		Friend Table As Integer = "table".GetHashCode
	End Class
#End Region

End Module
End Namespace
