' Holds program-wide identity values and a routine that blanks the seven stored default settings.
' Option Strict and Infer Off require explicit declarations and conversions throughout.
Option Explicit On
Option Strict On
Option Infer Off
Imports System.Data.OleDb
Module sysvars

    ''' <summary>
    ''' Declared As Object, so under Option Strict callers must convert these explicitly before
    ''' using them as String.
    ''' </summary>
    Public APP_ID As Object = "12B2AB98-73A3-4CEB-8CB0-27CEF1E23CCD"
    Public PLUGIN_VERSION As Object = "1.12.0.0"
    Public APP_NAME As Object = "Author-it Extras Plug-in - Data Importer"
    Public APP_SHORT_NAME As Object = "aitextrapi_dataimport"
    Public APP_NAME_SHORT As Object = "Author-it Data Importer"
    Public COPYRIGHT_MESSAGE As Object = ""

    Public Sub ClearPluginSettings()
        With My.Settings 'ClearPluginSettings()
            .DefBoilerplateTopicID = ""
            .DefIDColumn = ""
            .DefImportTable = ""
            .DefObjectMappingTable = ""
            .DefSource = ""
            .DefSourceDirectory = ""
            .DefSourceType = ""
            ' Without Save the cleared values last only for the running session.
            .Save()
        End With
    End Sub

End Module
