''' <summary>
''' Holds program-wide display text, version values and a cloud flag; when that flag is True, the
''' licence folder becomes a fixed drive rather than the library's parent folder.
''' </summary>
Module CommonSysVars
    Public COPYRIGHT = "Copyright © " & "Jane Example 2011 - " & Year(Now)
    Public WEBSITE = "https://www.plugin-vendor.example/"
    Public EMAIL = "support@plugin-vendor.example"
    Public HELP_URL = "https://www.plugin-vendor.example/authorit/help/aitextraspi/"
    Public CLOUD_VERSION = False
    Public AIT_VERSION = "20.2.1.39865"
    Public AIT_ITIL_VERSION = "2020.R2.1"
    Public BASE_VERSION = "2.11.0.0"
    Public BUILD_DATE As Date = CDate("2020-11-30")

End Module
