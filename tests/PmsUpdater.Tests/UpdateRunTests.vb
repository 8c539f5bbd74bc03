''' <summary>
''' The program run as its users run it, against the stand-in server.
''' </summary>
Public Class UpdateRunTests
    <Fact>
    Public Sub AutoInstallInstallsNewerPackageBacksUpAndStartsTheProduct()
        Using install As New InstallFolder()
            install.Write("updater.xml", Manifest("Reports.zip=1.0").ToString())
            install.Write("Reports.txt", "old reports")
            PutManifest(Source & "updater.xml", "Reports.zip=1.1")
            PutPackage(Source & "Reports.zip", "Reports.txt", "new reports")
            TakeMails()

            install.Run("/autoinstall")

            Assert.Equal("new reports", install.Read("Reports.txt"))
            Assert.Equal("old reports", install.Read("PNet" & Date.Now.ToString("ddMMyyyy") & "/Reports.txt"))
            Assert.Equal("1.1", XDocument.Load(install.FilePath("updater.xml")).Descendants("Reports.zip").Single().Value)
            Assert.False(File.Exists(install.FilePath("AUPatch/pmsdninfo.dat")))
            Dim mails = TakeMails()
            Assert.Contains(mails, Function(m) m.Contains("AutoUpdate Information (Start <"))
            Assert.Contains(mails, Function(m) m.Contains("AutoUpdate Information (Successful <"))
            Assert.True(install.ProductStarted)
        End Using
    End Sub
End Class
