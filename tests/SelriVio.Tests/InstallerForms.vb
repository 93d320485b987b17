Imports System.IO
Imports System.Threading
Imports Xunit

''' <summary>
''' Pieces of the jobs that end no process, run inside the test: reading the installer config and the language
''' window. They share the installer's globals, so they stay in this one class.
''' </summary>
Public Class InstallerForms

    <Fact>
    Public Sub ReadInstallConfig_TakesTheValuesOf003sFile_BrokenFileChangesNothing()
        Using R As New InstallerRun
            R.WriteConfig(New Dictionary(Of String, String) From {{"Language", "uk"}, {"ConfigPathType", "2"}, {"QUIET_START", "-1"}, {"WEB_CapPort", "8085"}})
            Using F As New NullForm
                F.ReadInstallConfig(R.ConfigFile)

                Assert.Equal("uk", MyParams.Language)
                Assert.Equal(Settings.ConfigPathTypeInfo.SFTP, MyParams.ConfigPathType)
                Assert.True(QUIET_START)
                Assert.True(MyParams.AutoUpdateWEB)
                Assert.Equal(8085, MyParams.WEB_CapPort)
                Assert.Equal(New Date(2026, 1, 1), MyParams.Magic_Date)
                Assert.Equal(R.Conf, ConfPath)
                Assert.Equal(R.Prog & "/", ExecutablePath)

                Dim Bad As String = Path.Combine(R.Root, "Bad.xml")
                File.WriteAllText(Bad, "<SelriVioConfig Language=""en"" ConfPath=""/elsewhere""")
                F.ReadInstallConfig(Bad)

                Assert.Equal("uk", MyParams.Language)
                Assert.Equal(R.Conf, ConfPath)
                Assert.Contains("ReadInstallConfig", R.InstallerLog())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub LanguageChoice_ShowsTheBuiltInAndTheShippedFlags_ClickSetsTheLanguage()
        Using R As New InstallerRun
            ' The program asks for "uk\UK.png", which is uk/UK.png here.
            Directory.CreateDirectory(Path.Combine(R.Prog, "uk"))
            Using B As New Bitmap(64, 64)
                B.Save(Path.Combine(R.Prog, "uk", "UK.png"), Imaging.ImageFormat.Png)
            End Using
            ExecutablePath = R.Prog & "/"
            ConfPath = R.Conf
            ' Without QUIET_START a failed check of the bundled parts would end this process.
            QUIET_START = True
            WinCore = New WinuxCore
            MyParams.Language = "en"
            Dim Tags As String() = {}
            Dim Closed As Boolean = False
            Dim Err As Exception = Nothing
            Dim T As New Thread(Sub()
                                    Try
                                        Using L As New LNG
                                            L.Show()
                                            Dim Until As Date = Now.AddSeconds(20)
                                            Do
                                                Application.DoEvents()
                                                Tags = L.Controls.OfType(Of PictureBox).Select(Function(p) CStr(p.Tag)).ToArray()
                                            Loop Until Tags.Length >= 2 Or Now > Until
                                            L.LNG_Click(L.Controls.OfType(Of PictureBox).First(Function(p) CStr(p.Tag) = "RU"), EventArgs.Empty)
                                            Application.DoEvents()
                                            Closed = L.IsDisposed Or Not L.Visible
                                        End Using
                                    Catch ex As Exception
                                        Err = ex
                                    End Try
                                End Sub)
            T.SetApartmentState(ApartmentState.STA)
            T.Start()
            Assert.True(T.Join(30000), "the language window did not finish")
            If Err IsNot Nothing Then Throw New Exception("language window", Err)
            Assert.Equal(2, Tags.Length)
            Assert.Equal("RU", Tags(0))
            Assert.True(Closed)
            Assert.Equal("ru", MyParams.Language)
        End Using
    End Sub
End Class
