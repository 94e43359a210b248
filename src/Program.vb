''' <summary>
''' The start of the program: reads the settings file (App.config) into the session values and
''' opens the Purchase Returns screen.
''' </summary>
Module Program
    Friend AppSettings As KeyValueConfigurationCollection

    Sub Main()
        LoadSettings()
        Application.EnableVisualStyles()
        Application.Run(New POUpdtPRT)
    End Sub

    Friend Sub LoadSettings()
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(Reflection.Assembly.GetExecutingAssembly().Location)
        Dim company As ConnectionStringSettings = config.ConnectionStrings.ConnectionStrings("Company")
        AppSettings = config.AppSettings.Settings
        dsnCompType = company.ProviderName
        dsnCompStr = company.ConnectionString
        sUserId = AppSettings("UserId").Value
        scompnameprint = AppSettings("CompanyName").Value
        sReportLimitDays = Val(AppSettings("ReportLimitDays").Value)
        sStockAcct = AppSettings("StockAccount").Value
    End Sub
End Module
