Public Class ConfigTool
    ''' <summary>
    ''' 读取Web.Config的Key(当前程式)
    ''' </summary>
    ''' <param name="parKeyName">Key名称</param>
    ''' <returns>值</returns>
    ''' <remarks></remarks>
    Public Shared Function GetAppSettingVal(ByVal parKeyName As String) As String
        ' Reads appSettings of the running application; an absent key gives Nothing.
        Return System.Configuration.ConfigurationManager.AppSettings(parKeyName)
    End Function

    ''' <summary>
    ''' 读取Web.Config的Key
    ''' </summary>
    ''' <param name="parKeyName">Key名称</param>
    ''' <returns>值</returns>
    ''' <remarks></remarks>
    Public Shared Function GetAppSettingVal(ByVal parKeyName As String, ByVal parConfigPath As String) As String
        ' Reads appSettings of the Web.config at parConfigPath; an absent key gives Nothing.
        Dim FileMap As New System.Configuration.ExeConfigurationFileMap With {.ExeConfigFilename = parConfigPath}
        Dim Setting As System.Configuration.KeyValueConfigurationElement = System.Configuration.ConfigurationManager.OpenMappedExeConfiguration(FileMap, System.Configuration.ConfigurationUserLevel.None).AppSettings.Settings(parKeyName)
        If Setting Is Nothing Then Return Nothing
        Return Setting.Value
    End Function

    ''' <summary>
    ''' 获取所有Key
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetAllAppSettings() As Collections.Specialized.NameValueCollection
        ' Same source as GetAppSettingVal; an empty collection when no appSettings entries exist.
        Return System.Configuration.ConfigurationManager.AppSettings
    End Function

End Class
