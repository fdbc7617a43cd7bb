''' <summary>
''' Exercises IniFileHelper on a file in the temp folder, plus its password decoding against the
''' stored settings. The INI path keeps a "\" before the file name, while the tests write and delete
''' the file with "\" turned into "/", so both name the same file. Reads check a section matched
''' regardless of case, an empty value that yields the default, and a missing key. Writes check
''' replacing a value, adding a key and a folder that does not exist. Decoding and encoding go
''' through the same ShiftAsciiHalf call.
''' </summary>
Public Class IniFileHelperTests
    ''' <summary>
    ''' Written with "\" before the file name, as the program writes the path of FWSettings.ini.
    ''' </summary>
    Private ReadOnly iniPath As String = IO.Path.GetTempPath().TrimEnd("/"c) & "\IniFileHelperTests.ini"

    <Fact>
    Public Sub ReadIniValueGivesTheKeyElseTheDefault()
        ' The spaces around "=" must be trimmed for "localhost" to match.
        IO.File.WriteAllLines(iniPath.Replace("\"c, "/"c), {"[Algemeen]", "MySQLServerNaam = localhost", "Voorbeeld="})

        Assert.Equal("localhost", IniFileHelper.ReadIniValue(iniPath, "algemeen", "MySQLServerNaam", "fwbi"))
        Assert.Equal("Nee", IniFileHelper.ReadIniValue(iniPath, "Algemeen", "Voorbeeld", "Nee"))
        Assert.Equal("10", IniFileHelper.ReadIniValue(iniPath, "Algemeen", "TimeoutWaarde", "10"))
    End Sub

    <Fact>
    Public Sub TryWriteIniValueWritesWhatIsReadBackElseGivesFalse()
        ' Deleting the file first makes the first write create it.
        IO.File.Delete(iniPath.Replace("\"c, "/"c))

        Assert.True(IniFileHelper.TryWriteIniValue(iniPath, "Algemeen", "TimeoutWaarde", "20"))
        Assert.True(IniFileHelper.TryWriteIniValue(iniPath, "Algemeen", "TimeoutWaarde", "30"))
        Assert.True(IniFileHelper.TryWriteIniValue(iniPath, "Algemeen", "Voorbeeld", "Ja"))

        Assert.Equal("30", IniFileHelper.ReadIniValue(iniPath, "Algemeen", "TimeoutWaarde", "10"))
        Assert.Equal("Ja", IniFileHelper.ReadIniValue(iniPath, "Algemeen", "Voorbeeld", "Nee"))
        ' The folder "ontbreekt" does not exist, so the write fails and gives False instead of
        ' throwing.
        Assert.False(IniFileHelper.TryWriteIniValue(IO.Path.GetTempPath().TrimEnd("/"c) & "\ontbreekt\FWSettings.ini", "Algemeen", "TimeoutWaarde", "20"))
    End Sub

    <Fact>
    Public Sub ShiftAsciiHalfDecodesTheStoredPasswords()
        Assert.Equal("welkom01", IniFileHelper.ShiftAsciiHalf(My.MySettings.Default.Password))
        ' The same function maps in both directions: it decodes the stored Password and encodes
        ' "welkom02" to the stored Password2.
        Assert.Equal(My.MySettings.Default.Password2, IniFileHelper.ShiftAsciiHalf("welkom02"))
    End Sub
End Class
