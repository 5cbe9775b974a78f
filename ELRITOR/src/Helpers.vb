' Reads, writes and removes appSettings entries in the running assembly's .config file, and turns
' database nulls into typed empty values. ReadSetting opens the configuration through
' ConfigurationManager on each call. WriteSetting and RemoveSetting instead load the same file as
' raw XML through loadConfigDocument, edit its add elements, and save it back to the path from
' getConfigFilePath. CheckDBNull stands apart from the configuration code.
Imports System.Configuration
Imports System.Xml
Imports System.IO
Imports System.Reflection

Module Helpers
#Region "Report Layout Structure"


    ''' <summary>
    ''' Every field is a String, grouping shop, file server and send-frequency settings.
    ''' </summary>
    Structure _configSettings
        Dim _DRAREBEXShopName As String
        Dim _DRAREBEXName As String
        Dim _DRAREBEXShopID As String
        Dim _DRAREBEXVersion As String
        Dim _DRAREBEXPartnerName As String
        Dim _DRAREBEXMessage As String
        Dim _DRAREBEXDaysPriorToArrival As String
        Dim _FileServerServerName As String
        Dim _FileServerDatabaseName As String
        Dim _FileServerOutputFileLocation As String
        Dim _FileFrequencySendFileEveryXMinutes As String
        Dim _FileServerUserName As String
        Dim _FileServerUserPassword As String
    End Structure
#End Region


    ''' <summary>
    ''' As a module-level field, one instance is shared by all code in the program.
    ''' </summary>
    Public _holdConfigSettings As _configSettings

    ''' <summary>
    ''' Chooses which empty value CheckDBNull returns for a DBNull input.
    ''' </summary>
    Enum ObjectTypes
        typeString
        typeSingle
        typeDouble
        typeDate
        typeInterger
    End Enum


    Public Function ReadSetting(ByVal key As String) As String
        ' Re-reads the config file from disk, so values saved by WriteSetting are seen instead of
        ' cached ones (Mono's RefreshSection keeps the values read at start). A missing key
        ' returns Nothing.
        Dim setting As KeyValueConfigurationElement = ConfigurationManager.OpenExeConfiguration(Assembly.GetExecutingAssembly().Location).AppSettings.Settings(key)
        Return If(setting Is Nothing, Nothing, setting.Value)
    End Function

    'The following three functions has been added in orderto set configuration settings
    Public Sub WriteSetting(ByVal key As String, ByVal value As String)
        Dim doc As XmlDocument = loadConfigDocument()
        Dim nodeRoot As XmlNode = doc.SelectSingleNode("//appSettings")
        ' This check sits outside the Try, so a missing section throws InvalidOperationException
        ' directly.
        If nodeRoot Is Nothing Then
            Throw New InvalidOperationException("appSettings section not found in config file.")
        End If
        Try
            ' A matching add element has its value overwritten, and otherwise a new one is
            ' appended, so repeated writes keep one entry per key.
            Dim nodeElem As XmlElement = CType(nodeRoot.SelectSingleNode(String.Format("//add[@key='{0}']", key)), XmlElement)
            If nodeElem IsNot Nothing Then
                nodeElem.SetAttribute("value", value)
            Else
                nodeElem = doc.CreateElement("add")
                nodeElem.SetAttribute("key", key)
                nodeElem.SetAttribute("value", value)
                nodeRoot.AppendChild(nodeElem)
            End If
            doc.Save(getConfigFilePath())
        Catch
            Throw
        End Try
    End Sub

    Public Sub RemoveSetting(ByVal key As String)
        Dim doc As XmlDocument = loadConfigDocument()
        Dim nodeRoot As XmlNode = _
            doc.SelectSingleNode("//appSettings")
        Try
            If nodeRoot Is Nothing Then
                Throw New InvalidOperationException( _
                    "appSettings section not found in config file.")
            End If
            ' If no add element has this key, SelectSingleNode yields Nothing, and the catch below
            ' reports a NullReferenceException as a missing key.
            nodeRoot.RemoveChild(nodeRoot.SelectSingleNode _
                (String.Format("//add[@key='{0}']", key)))
            doc.Save(getConfigFilePath())
        Catch e As NullReferenceException
            Throw New Exception(String.Format( _
                "The key {0} does not exist.", key), e)
        End Try
    End Sub

    Private Function loadConfigDocument() As XmlDocument
        Dim doc As XmlDocument = Nothing
        Try
            doc = New XmlDocument()
            ' Only FileNotFoundException is wrapped; other load errors, such as malformed XML,
            ' propagate unchanged.
            doc.Load(getConfigFilePath())
            Return doc
        Catch e As System.IO.FileNotFoundException
            Throw New Exception("No configuration file found.", e)
        End Try
    End Function
    Private Function getConfigFilePath() As String
        ' For example, App.exe gives App.exe.config, the file ReadSetting also opens.
        Return Assembly.GetExecutingAssembly().Location + ".config"
    End Function


    ''' <summary>
    ''' With no declared return type this returns Object. Non-DBNull input, including Nothing, comes
    ''' back unchanged; CheckDBNull(DBNull.Value, typeInterger) returns 0.
    ''' </summary>
    Public Function CheckDBNull(ByVal objValue As Object, Optional ByVal objType As ObjectTypes = ObjectTypes.typeString)

        If IsDBNull(objValue) Then
            ' Return an "empty" value depending on my requested object type'
            Select Case objType
                Case ObjectTypes.typeDate : Return Nothing
                Case ObjectTypes.typeDouble : Return 0#
                Case ObjectTypes.typeInterger : Return 0
                ' The Double literal 0# is returned here, not a Single.
                Case ObjectTypes.typeSingle : Return 0#
                Case ObjectTypes.typeString : Return ""
            End Select
        Else
            'If objValue is not DBNull
            Return objValue
        End If
    End Function


End Module
