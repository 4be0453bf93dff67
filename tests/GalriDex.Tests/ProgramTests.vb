Imports System.IO
Imports System.IO.Compression
Imports System.Xml.Linq
Imports GalriDex.Core
Imports Xunit

Public Class ProgramTests
    <Fact>
    Public Sub AppOperIsInstall_NeedsTheInstallTagAndAnExistingTarget()
        Dim app As New Client_App With {.AppCode = "GalriDexPrint"}
        Dim regPath As String = "Software\TorraNex\GalriDexPrint"
        ' Clearing the key leaves no InstallTag, so isInstall starts out False.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(regPath, False)
        Assert.False(AppOper.isInstall(app))

        ' GetTempFileName creates an empty file, so TargetDir names a path that exists; a file
        ' path is enough for isInstall to return True.
        Dim target As String = Path.GetTempFileName()
        RegOper.SetRegValue(regPath, "InstallTag", "GalriDexPrint")
        RegOper.SetRegValue(regPath, "TargetDir", target)
        Assert.True(AppOper.isInstall(app))
        ' A tag that differs from AppCode makes isInstall False even though the target is present.
        RegOper.SetRegValue(regPath, "InstallTag", "GalriDexOther")
        Assert.False(AppOper.isInstall(app))
        RegOper.SetRegValue(regPath, "InstallTag", "GalriDexPrint")
        ' With the tag correct again, deleting the target alone turns the result False.
        File.Delete(target)
        Assert.False(AppOper.isInstall(app))

        ' No registry values are written for these codes: NorreLix_WebC counts as installed
        ' anyway, and OtherApp does not.
        Assert.True(AppOper.isInstall(New Client_App With {.AppCode = "NorreLix_WebC"}))
        Assert.False(AppOper.isInstall(New Client_App With {.AppCode = "OtherApp"}))
    End Sub

    <Fact>
    Public Sub ZipOperUnZipFile_ExtractsTheWholeZipIntoANewFolder()
        ' A fresh GUID folder keeps each run apart from files left by earlier runs.
        Dim work As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(Path.Combine(work, "src", "sub"))
        File.WriteAllText(Path.Combine(work, "src", "setup.msi"), "package")
        File.WriteAllText(Path.Combine(work, "src", "sub", "readme.txt"), "notes")
        ' CreateFromDirectory stores entries relative to src, so setup.msi sits at the zip root
        ' and readme.txt stays under sub.
        ZipFile.CreateFromDirectory(Path.Combine(work, "src"), Path.Combine(work, "app.zip"))

        ' Neither out nor out\new exists yet, so UnZipFile must create the whole path and rebuild
        ' the subfolders.
        ZipOper.UnZipFile(Path.Combine(work, "app.zip"), Path.Combine(work, "out", "new"))
        Assert.Equal("package", File.ReadAllText(Path.Combine(work, "out", "new", "setup.msi")))
        Assert.Equal("notes", File.ReadAllText(Path.Combine(work, "out", "new", "sub", "readme.txt")))
    End Sub

    <Fact>
    Public Sub BannerButtonDataGetMe_ReadsTheAttributesAndOnlyExactTrueShowsCustom()
        Dim data As BannerButtonData = BannerButtonData.GetMe(
            XElement.Parse("<Button Title=""Print"" imgKey=""print.png"" tag=""GalriDexPrint"" isCustomShow=""True""/>"))
        Assert.Equal("Print", data.Title)
        Assert.Equal("print.png", data.imgKey)
        Assert.Equal("GalriDexPrint", data.tag)
        Assert.True(data.isCustomShow)

        ' The match is case-sensitive, so lowercase true gives False, and a missing attribute also
        ' gives False instead of failing.
        Assert.False(BannerButtonData.GetMe(XElement.Parse("<Button Title=""a"" imgKey=""b"" tag=""c"" isCustomShow=""true""/>")).isCustomShow)
        Assert.False(BannerButtonData.GetMe(XElement.Parse("<Button Title=""a"" imgKey=""b"" tag=""c""/>")).isCustomShow)
    End Sub
End Class
