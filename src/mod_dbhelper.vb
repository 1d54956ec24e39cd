' Points the hhhb3_model connection string at the database path that was last used, which is
' stored in the registry value db_lastused. set_db rewrites the executable's config file when that
' path has changed and tells the caller a restart is needed. set_db_constring only builds the Data
' Source fragment, for appending to another connection string.
Imports System.Configuration

Module mod_dbhelper

    Enum set_db_results
        set_new_restart 'setznewdb and restart or newest already set
        was_set 'aktuelle db war so benutzt
    End Enum

    'in: valid filepath
    Function check_db(v_filepath As String) As Boolean

        If v_filepath = "" Then Return False
        ' Only existence is checked; the file is not opened or checked to be a database.
        If System.IO.File.Exists(v_filepath) Then Return True
        Return False

    End Function

    'aus appconfig holen und setzen, config muss noch neu eingelesen werden
    'wenn config set wurde, dann restart
    Function set_db() As set_db_results

        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Dim connectionSection As ConnectionStringsSection = CType(config.GetSection("connectionStrings"), ConnectionStringsSection)

        'current db
        Dim v_db_vorstring As String = "Data Source="
        Dim v_current_db As String = mod_help.GetValueFromRegistryKey("db_lastused")
        cls_logger.v_logger.Info("db_lastused before: " & v_current_db)

        ' A registry value of D:\db\data.db yields "Data Source=D:\db\data.db", while an empty or
        ' missing value yields just "Data Source=".
        Dim connectionString As String = v_db_vorstring & v_current_db

        If Not connectionSection.ConnectionStrings("hhhb3_model").ConnectionString.Equals(connectionString) Then
            connectionSection.ConnectionStrings("hhhb3_model").ConnectionString = connectionString
            cls_logger.v_logger.Info("db_lastused after: " & connectionString)
            config.Save()
            ' RefreshSection makes later ConfigurationManager reads in this process see the value
            ' that was just saved.
            ConfigurationManager.RefreshSection("connectionStrings")

            cls_logger.v_logger.Info("set_db executed in connectionstring: " & connectionSection.ConnectionStrings("hhhb3_model").ConnectionString.ToString)
            Return set_db_results.set_new_restart
        Else
            Return set_db_results.was_set
        End If

    End Function

    Function set_db_constring() As String

        Dim v_current_db As String = mod_help.GetValueFromRegistryKey("db_lastused")
        Dim v_db_vorstring As String = "Data Source="

        ' The leading semicolon lets the fragment be appended to a connection string, for example
        ' ";Data Source=D:\db\data.db".
        Return ";" & v_db_vorstring & v_current_db

    End Function

End Module
