Imports Jalnorex.Pap05.Tool.ePapInputControl

''' <summary>
''' The settings file and the EPapInputControlData singleton are shared, so these tests stay in
''' one class and run one after another.
''' </summary>
Public Class SettingsTests
    Implements IDisposable

    ''' <summary>
    ''' Every test reads and writes the settings file at the location the class itself reports.
    ''' </summary>
    Private ReadOnly path As String = EPapInputControlData.ConfigFilePath

    Public Sub New()
        ' Cleaning up first means each test starts with no settings file and no cached instance,
        ' whatever an earlier run left behind.
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(path)
        ' Disposing the singleton drops the cache, so the next Instance call reads the file again,
        ' as the first test relies on.
        EPapInputControlData.Instance.Dispose()
    End Sub

    Private Sub WriteSettings(ByVal xml As String)
        ' The file is written in Shift_JIS to match the encoding the XML declaration names.
        File.WriteAllText(path, xml, Encoding.GetEncoding("shift_jis"))
    End Sub

    Private Shared Sub AssertDefaults(ByVal data As EPapInputControlData)
        ' A read error is expected both when the file is missing and when it is malformed; in
        ' either case every setting falls back to these values.
        Assert.True(EPapInputControlData.HasReadError)
        Assert.Equal(DateTime.MinValue, data.LicenceExpirationDate)
        Assert.Equal(EPapInputControlData.NumLockSettingStates.Windows, data.NumLockSettingState)
        Assert.Equal(EPapInputControlData.NumLockFixTypes.NotSetting, data.NumLockFixType)
        Assert.Equal(EPapInputControlData.NumLockNoticeEventTypes.NotSetting, data.NumLockNoticeEventType)
        Assert.False(data.IsUseNumLockReplace)
    End Sub

    <Fact>
    Public Sub ReadsTheFileAndKeepsThePastLicenceClosed()
        ' The licence date lies in the past, so the fix and replace options should stay
        ' unavailable even though the file turns them on.
        WriteSettings("<?xml version=""1.0"" encoding=""shift_jis""?>
<ePapInputControl>
  <LicenceExpirationDate>2020-01-31T00:00:00</LicenceExpirationDate>
  <NumLockSettingState>Fix</NumLockSettingState>
  <NumLockFixType>AlwaysOff</NumLockFixType>
  <NumLockNoticeEventType>ChangedOn</NumLockNoticeEventType>
  <IsUseNumLockReplace>true</IsUseNumLockReplace>
</ePapInputControl>")
        Dim data = EPapInputControlData.Instance

        Assert.False(EPapInputControlData.HasReadError)
        Assert.Equal(New DateTime(2020, 1, 31), data.LicenceExpirationDate)
        Assert.Equal(EPapInputControlData.NumLockSettingStates.Fix, data.NumLockSettingState)
        Assert.Equal(EPapInputControlData.NumLockFixTypes.AlwaysOff, data.NumLockFixType)
        Assert.Equal(EPapInputControlData.NumLockNoticeEventTypes.ChangedOn, data.NumLockNoticeEventType)
        Assert.True(data.IsUseNumLockReplace)
        ' The stored settings are read as written, but the expired date makes HasLicence False,
        ' which blocks CanNumLockFix and CanUseNumLockReplace.
        Assert.False(data.HasLicence)
        Assert.False(data.CanNumLockFix())
        Assert.False(data.CanUseNumLockReplace())

        'キャッシュはDisposeまで残り、その後は読み直す
        WriteSettings("<ePapInputControl><NumLockSettingState>Notice</NumLockSettingState><NumLockNoticeEventType>Both</NumLockNoticeEventType></ePapInputControl>")
        ' The file has changed, but Instance still returns the cached object until Dispose is
        ' called.
        Assert.Same(data, EPapInputControlData.Instance)
        data.Dispose()
        data = EPapInputControlData.Instance
        Assert.Equal(EPapInputControlData.NumLockSettingStates.Notice, data.NumLockSettingState)
        Assert.Equal(EPapInputControlData.NumLockNoticeEventTypes.Both, data.NumLockNoticeEventType)
        ' The rewritten file has no licence date, and the notice check still reports False even
        ' though Notice and Both are set.
        Assert.False(data.CanUseNumLockNotice())
    End Sub

    <Fact>
    Public Sub MissingFileGivesTheDefaults()
        AssertDefaults(EPapInputControlData.Instance)
    End Sub

    <Fact>
    Public Sub MalformedFileGivesTheDefaultsAndLogsAnError()
        Dim logDir = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())
        ' Setting MONO_EVENTLOG_TYPE to local:<dir> makes Mono's EventLog store entries in that
        ' folder, so the test can read them back.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & logDir)
        Try
            WriteSettings("<ePapInputControl><NumLockSettingState>Fix")
            AssertDefaults(EPapInputControlData.Instance)

            Dim entries = New EventLog("Application").Entries.Cast(Of EventLogEntry)()
            ' An error entry must come from the tool's investigation source, with a message that
            ' starts with ReadSettingFile.
            Assert.Contains(entries, Function(en) en.Source = "ePapInputControl 調査用" AndAlso
                en.EntryType = EventLogEntryType.Error AndAlso en.Message.StartsWith("ReadSettingFile"))
        Finally
            ' The variable is reset and the log folder removed even when an assertion fails, so
            ' later tests are not redirected.
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", Nothing)
            If Directory.Exists(logDir) Then Directory.Delete(logDir, True)
        End Try
    End Sub
End Class
