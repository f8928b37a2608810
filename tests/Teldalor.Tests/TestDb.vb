''' <summary>Gives each test class a database file of its own and the program's start-up state, whatever user.config holds.</summary>
Public Class TestDb
    Implements IDisposable

    Public ReadOnly Path As String = IO.Path.Combine(IO.Path.GetTempPath(), "teldalor-test-" & Guid.NewGuid.ToString("N") & ".db3")

    Public Sub New()
        GetDBData.DBPath = Path
        PublicFunction.dt_SoftSetting = PublicFunction.getSoftwareSetting_ALL()
        PublicFunction.dt_Lang = PublicFunction.getLanguageName_ALL()
        PublicFunction.dt_AllMeter = PublicFunction.getMeterInfo_ALL()
        PublicFunction.update_Now_UserProfile("1")
        LoadUserSettings()
        MainForm.rm = New Resources.ResourceManager("Teldalor.Lang.English", GetType(MainForm).Assembly)
    End Sub

    ''' <summary>Puts the current profile's units into My.Settings, as the main window does at start.</summary>
    Public Shared Sub LoadUserSettings()
        GetType(MainForm).GetMethod("loadUserSettings", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(MainForm.Default, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(Path)
    End Sub
End Class
