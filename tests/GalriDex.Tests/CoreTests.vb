Imports Microsoft.Win32
Imports GalriDex.Core
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Every test here reads and writes the real current-user registry, so the assembly turns off
''' parallel runs; otherwise one test's cleanup could delete keys another test is still using.
''' </summary>
Public Class CoreTests
    Private Const accountPath As String = "Software\TorraNex\GalriDex\AccountInfo"
    Private Const setPath As String = "Software\TorraNex\GalriDex\SetInfo"
    Private Const runPath As String = "Software\Microsoft\Windows\CurrentVersion\Run"

    <Fact>
    Public Sub AccountInfo_RoundTripsThroughRegistry_KeepingPasswordOnlyWhenRemembered()
        ' Passing False lets the delete succeed when the key is absent, so each run starts with no
        ' saved account.
        Registry.CurrentUser.DeleteSubKeyTree(accountPath, False)
        Dim acc As New AccountInfo With {.UserCode = "alice", .PWD = "secret", .isRember = True, .isAutoLogin = False}
        acc.SetRegInfo()
        ' The raw stored value must differ from the plain password, yet GetRegInfo below must
        ' still give the password back.
        Assert.NotEqual("secret", RegOper.GetRegValue(accountPath, "PWD"))
        Dim back As AccountInfo = AccountInfo.GetRegInfo()
        Assert.Equal("alice", back.UserCode)
        Assert.Equal("secret", back.PWD)
        Assert.True(back.isRember)
        Assert.False(back.isAutoLogin)

        ' Turning remember off later deletes the password saved above.
        acc = New AccountInfo With {.UserCode = "bob", .PWD = "hidden", .isRember = False, .isAutoLogin = True}
        acc.SetRegInfo()
        back = AccountInfo.GetRegInfo()
        Assert.True(String.IsNullOrEmpty(back.PWD))
        Assert.False(back.isRember)
        Assert.True(back.isAutoLogin)
    End Sub

    <Fact>
    Public Sub SetInfo_WritesDefaultsOnFreshRegistry_AndAddsOrDeletesAutoStart()
        ' With the key gone, GetRegInfo is expected to create it and save the defaults asserted
        ' below, including the Run entry.
        Registry.CurrentUser.DeleteSubKeyTree(setPath, False)
        Dim sett As SetInfo = SetInfo.GetRegInfo()
        Assert.True(RegOper.isExistPath(setPath))
        Assert.True(sett.isAutoStart)
        Assert.True(sett.isOnTaskBar)
        Assert.False(sett.isOutWhenClose)
        Assert.Equal("Default", sett.UseSkin)
        ' The Run entry must be a quoted path followed by the autostart argument.
        Assert.EndsWith(""" autostart", RegOper.GetRegValue(runPath, "GalriDex"))
        Assert.StartsWith("""", RegOper.GetRegValue(runPath, "GalriDex"))

        sett.isAutoStart = False
        sett.UseSkin = "Blue"
        sett.SetRegInfo()
        ' Turning autostart off must remove the named value, not blank it; GetValue returns
        ' Nothing for a missing name.
        Assert.Null(Registry.CurrentUser.OpenSubKey(runPath).GetValue("GalriDex"))
        Dim back As SetInfo = SetInfo.GetRegInfo()
        Assert.False(back.isAutoStart)
        Assert.Equal("Blue", back.UseSkin)
    End Sub

    <Fact>
    Public Sub JMOperEncrypt_DependsOnInputAndKeyOnly_AndDecryptGivesTheTextBack()
        Dim first As String = JMOper.encrypt("pass123", "key-one")
        Assert.Equal("pass123", JMOper.decrypt(first, "key-one"))
        ' The same text and key must always give the same string, while a different key must
        ' change it.
        Assert.Equal(first, JMOper.encrypt("pass123", "key-one"))
        Assert.NotEqual(first, JMOper.encrypt("pass123", "key-two"))
        Assert.NotEqual("pass123", first)
    End Sub
End Class
