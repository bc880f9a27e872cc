Imports System.Configuration
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Text.RegularExpressions

Namespace Utilities
''' <summary>
''' Every member is Shared, so calls need no instance and the only state lives in the Shared fields
''' below.
''' </summary>
Public Class clsSettings
    Private Const C_CLASSNAME As String = "ApplicationSettings"
    ''' <summary>
    ''' Format text that a string getter returns in place of a value when the key is missing, no
    ''' default was given and the caller asked for errors; {0} receives "ApplicationSettings/" plus
    ''' the key, e.g. "The key &lt;ApplicationSettings/Timeout&gt; is not present in the application
    ''' config".
    ''' </summary>
    Private Const _strKeyNotPresent As String = "The key <{0}> is not present in the application config"
    ''' <summary>
    ''' {0} is the exception message and {1} the "ApplicationSettings/"-prefixed key; getters return
    ''' this text as their result, so a caller that passes no default gets it back through the same
    ''' return value as a stored setting.
    ''' </summary>
    Private Const _strKeyError As String = "Error {0} retrieving key <{1}> from the application config"
    ' Passed as the default of a file lookup, so a missing or unreadable value can be told apart from a stored one.
    Private Shared ReadOnly _strNotFound As String = Guid.NewGuid().ToString()
    ''' <summary>
    ''' Filled on first use by getParentAssembly and kept for the life of the process;
    ''' getApplicationPath reads it on every call to choose how the path is built.
    ''' </summary>
    Private Shared _objParentAssembly As Assembly = Nothing
    ''' <summary>
    ''' Picks which section group of the config file the file-based overloads read or write; Both
    ''' tries applicationSettings first and moves to userSettings only on a miss, and any other
    ''' numeric value falls to the Case Else branches, which use applicationSettings.
    ''' </summary>
    Public Enum ESettingsSectionGroup
#Region "Enumerators"

        ApplicationSettings = 0
        UserSettings = 1
        Both = 2

#End Region
    End Enum

#Region "Constructor"
#End Region

#Region "Private routines"
    ''' <summary>
    ''' Builds the application's config path without its final "config", which every caller appends.
    ''' With bDot True the result ends in a dot, e.g. base directory "C:\Tools\" and friendly name
    ''' "Tool.exe" give "C:\Tools\Tool.exe." and, once a caller appends, "C:\Tools\Tool.exe.config".
    ''' bDot False leaves the trailing dot off.
    ''' </summary>
    Private Shared Function getApplicationPath(Optional ByVal bDot As Boolean = True) As String
#Region "Locals"

        Dim strAppPath As String = ""
        Dim strPreFix As String = ""

#End Region

        If (bDot) Then
            strPreFix = "."
        End If

        If getParentAssembly.CodeBase.StartsWith("http://") Then
            strAppPath = "c:\" & Regex.Replace(getParentAssembly.CodeBase, "[\/\\\:\*\?\""\<\>\|]", "_") & strPreFix
        Else
            ' The parent assembly only chooses the branch; the path itself comes from the current
            ' AppDomain's base directory and friendly name.
            strAppPath = AppDomain.CurrentDomain.BaseDirectory & AppDomain.CurrentDomain.FriendlyName & strPreFix
        End If

        Return strAppPath
    End Function

    ''' <summary>
    ''' Resolves the parent assembly once per process: the entry assembly when there is one,
    ''' otherwise Assembly.GetCallingAssembly as seen from this method's caller. Later calls return
    ''' the cached value, even when the first resolution came from the fallback.
    ''' </summary>
    Private Shared Function getParentAssembly() As Assembly
#Region "Locals"
#End Region
        If _objParentAssembly Is Nothing Then
            If Assembly.GetEntryAssembly Is Nothing Then
                _objParentAssembly = Assembly.GetCallingAssembly
            Else
                _objParentAssembly = Assembly.GetEntryAssembly
            End If
        End If
        Return _objParentAssembly
    End Function

    ''' <summary>
    ''' Opens the configuration belonging to an exe or DLL path through
    ''' ConfigurationManager.OpenExeConfiguration and returns Nothing on any failure. The
    ''' Configuration-based getters and setters catch the null reference this leads to and return
    ''' their default or False.
    ''' </summary>
    Public Shared Function getConfigurationForFile(ByVal strAppOrDLLPath As String) As Configuration
#Region "Locals"

        Dim objConfig As Configuration = Nothing

#End Region

        Try
            objConfig = ConfigurationManager.OpenExeConfiguration(strAppOrDLLPath)
            ' Reading AppSettings.Settings inside the Try means an exception raised while loading
            ' the appSettings list also ends in Nothing here, rather than surfacing later in a
            ' caller.
            Dim _AppSettings As KeyValueConfigurationCollection = objConfig.AppSettings.Settings

        Catch ex As Exception
            objConfig = Nothing
        End Try

        Return objConfig
    End Function

#End Region

#Region "String Section"
    ''' <summary>
    ''' Reads a string through the settings object's indexer. With bDeepsearch, an empty or missing
    ''' result is looked up again in the main application's config file across both section groups.
    ''' The result is the stored value if non-empty, else strDefault, except that an empty
    ''' strDefault with bIgnoreValueNotSetError False returns the formatted message instead. With
    ''' the default arguments a missing key returns Nothing.
    ''' </summary>
    Public Shared Function getConfigString(ByVal oSettings As ApplicationSettingsBase, ByVal strKey As String, Optional ByVal strDefault As String = Nothing, Optional ByVal bDeepsearch As Boolean = False, Optional ByVal bIgnoreValueNotSetError As Boolean = True) As String
#Region "Locals"

        Dim sTemp As String = String.Empty


#End Region

        Try
            ' The indexer returns Object, converted implicitly to String; a key the settings class
            ' does not define makes it throw, and the Catch block handles that case.
            sTemp = oSettings(strKey)

            ' Only an empty or Nothing value triggers the file search; a non-empty value from the
            ' indexer is never replaced by what the file holds.
            If bDeepsearch AndAlso String.IsNullOrEmpty(sTemp) Then
                ' The trailing True is bMainApp, so the search reads the application's config
                ' file, not the DLL's. A missing or unreadable value leaves the empty result.
                sTemp = getConfigString(oSettings, ESettingsSectionGroup.Both, strKey, _strNotFound, True)
                If sTemp = _strNotFound Then sTemp = String.Empty
            End If


            ' A value that is present but empty is treated like a missing one and falls to
            ' strDefault.
            If String.IsNullOrEmpty(sTemp) Then
                ' Example: key "Path" empty, strDefault Nothing, bIgnoreValueNotSetError False
                ' returns "The key <ApplicationSettings/Path> is not present in the application
                ' config".
                If String.IsNullOrEmpty(strDefault) AndAlso Not bIgnoreValueNotSetError Then
                    Return String.Format(_strKeyNotPresent, "ApplicationSettings/" & strKey)
                Else
                    Return strDefault
                End If
            Else

                Return sTemp
            End If

        Catch ex As Exception

            ' Reached when the indexer throws, for instance for a key the settings class lacks;
            ' sTemp is still empty then, so with bDeepsearch the config file is searched even
            ' though the settings object could not supply the key.
            If bDeepsearch AndAlso String.IsNullOrEmpty(sTemp) Then
                sTemp = getConfigString(oSettings, ESettingsSectionGroup.Both, strKey, _strNotFound, True)

                ' Unlike the Try path, an empty text found in the file does not count here; it
                ' falls through to strDefault or the error text below.
                If Not String.IsNullOrEmpty(sTemp) AndAlso sTemp <> _strNotFound Then
                    Return sTemp
                End If
            End If

            ' Same precedence as the Try path, but the message carries the exception text rather
            ' than reporting absence.
            If String.IsNullOrEmpty(strDefault) AndAlso Not bIgnoreValueNotSetError Then
                Return String.Format(_strKeyError, ex.Message, "ApplicationSettings/" & strKey)
            Else
                Return strDefault
            End If
        End Try

    End Function

    ''' <summary>
    ''' Reads a plain appSettings key from an already opened Configuration, such as one from
    ''' getConfigurationForFile. A missing element, an empty value and a Nothing oConfig (whose null
    ''' reference is caught) all lead to strDefault, or to the formatted message when strDefault is
    ''' empty and bIgnoreValueNotSetError is False.
    ''' </summary>
    Public Shared Function getConfigString(ByVal oConfig As Configuration, ByVal strKey As String, Optional ByVal strDefault As String = Nothing, Optional ByVal bIgnoreValueNotSetError As Boolean = True) As String
#Region "Locals"

        Dim kvcElement As KeyValueConfigurationElement = Nothing
        Dim sTemp As String = String.Empty

#End Region

        Try
            kvcElement = oConfig.AppSettings.Settings(strKey)

            If kvcElement IsNot Nothing Then
                sTemp = kvcElement.Value
            End If

            If String.IsNullOrEmpty(sTemp) Then
                If String.IsNullOrEmpty(strDefault) AndAlso Not bIgnoreValueNotSetError Then
                    Return String.Format(_strKeyNotPresent, "ApplicationSettings/" & strKey)
                Else
                    Return strDefault
                End If
            Else

                Return sTemp
            End If

        Catch ex As Exception
            If String.IsNullOrEmpty(strDefault) AndAlso Not bIgnoreValueNotSetError Then
                Return String.Format(_strKeyError, ex.Message, "ApplicationSettings/" & strKey)
            Else
                Return strDefault
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes through the settings indexer and persists with Save. The result is True only when
    ''' both steps succeed, because a failing Save lands in the Catch, which resets bResult after it
    ''' was set.
    ''' </summary>
    Public Shared Function setConfigString(ByVal oSettings As ApplicationSettingsBase, ByVal strKey As String, ByVal strValue As String) As Boolean
#Region "Locals"

        Dim bResult As Boolean = False

#End Region

        ' VB compares Nothing equal to String.Empty, so a Nothing key is refused here as well,
        ' before the settings object is touched.
        If strKey = String.Empty Then

            Return False
        End If

        Try
            oSettings(strKey) = strValue
            bResult = True
            oSettings.Save()

        Catch ex As Exception
            bResult = False
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Writes an appSettings key in an opened Configuration and saves it to its file. The key is
    ''' removed before it is added, so afterwards a single entry holds the new value, and a key that
    ''' did not exist is simply created.
    ''' </summary>
    Public Shared Function setConfigString(ByVal oConfig As Configuration, ByVal strKey As String, ByVal strValue As String) As Boolean
#Region "Locals"

        Dim bResult As Boolean = False

#End Region

        If strKey = String.Empty Then

            Return False
        End If

        Try
            oConfig.AppSettings.Settings.Remove(strKey)
            oConfig.AppSettings.Settings.Add(strKey, strValue)
            bResult = True
            oConfig.Save()

        Catch ex As Exception
            bResult = False
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Chooses the config file, then delegates to the section-group overload. With bMainApp True
    ''' (the default) it is the running application's file from getApplicationPath; otherwise it is
    ''' the file next to the assembly that defines the settings class, e.g. "C:\Tools\Lib.dll" gives
    ''' "C:\Tools\Lib.dll.config".
    ''' </summary>
    Public Shared Function getConfigString(ByVal oSettings As ApplicationSettingsBase, ByVal oSectionGroup As ESettingsSectionGroup, ByVal strKey As String, Optional ByVal sDefault As String = Nothing, Optional bMainApp As Boolean = True) As String
#Region "Locals"

        Dim sConfigFile As String

#End Region

        'Detect if we manage the app configuration or the DLL configuration
        '  - if the app, add "config" at the end to find the XML file,
        '  - if the dll, we use the complete name of the configuration file
        sConfigFile = oSettings.GetType().Assembly.Location & ".config"
        ' getApplicationPath already ends with a dot, so appending "config" without one yields the
        ' usual "<exe>.config" name.
        If bMainApp Then
            sConfigFile = getApplicationPath() & "config"
        End If

        Return getConfigString(sConfigFile, oSettings, oSectionGroup, strKey, sDefault)
    End Function

    ''' <summary>
    ''' Maps the section-group choice to the XML group name and reads from the section named after
    ''' the settings class's namespace with ".MySettings" appended, e.g. namespace "Shop.My" gives
    ''' section "Shop.My.MySettings". For Both, the applicationSettings read uses _strNotFound as
    ''' its default so that a miss can be recognised; the userSettings read then uses the caller's
    ''' sDefault.
    ''' </summary>
    Public Shared Function getConfigString(ByVal sConfigFile As String, ByVal oSettings As ApplicationSettingsBase, ByVal oSectionGroup As ESettingsSectionGroup, ByVal strKey As String, Optional ByVal sDefault As String = Nothing) As String
#Region "Locals"

        Dim sSectionGroup As String = "applicationSettings"
        Dim sNameSpace As String = oSettings.GetType().Namespace

#End Region

        '('config' will be added by clsSettings.getConfigString but 
        ' if oSettings comes from the own vb file, it will fail) 
        If Not sNameSpace.ToLower.EndsWith("MySettings") Then
            sNameSpace = sNameSpace & ".MySettings"
        End If

        Select Case oSectionGroup
            Case ESettingsSectionGroup.ApplicationSettings
                sSectionGroup = "applicationSettings"

                Return getConfigString(sConfigFile, sSectionGroup, sNameSpace, strKey, sDefault)



            Case ESettingsSectionGroup.UserSettings
                sSectionGroup = "userSettings"

                Return getConfigString(sConfigFile, sSectionGroup, sNameSpace, strKey, sDefault)

            Case ESettingsSectionGroup.Both
                'Starts searching in applicationSettings and then go for userSettings
                sSectionGroup = "applicationSettings"
                ' _strNotFound is never empty, so the leaf overload returns it both after a full
                ' scan without a match and from its Catch, instead of producing the error message.
                Dim sTmp As String = getConfigString(sConfigFile, sSectionGroup, sNameSpace, strKey, _strNotFound)
                ' userSettings is read when applicationSettings had no value for the key or could
                ' not be read.
                If sTmp = _strNotFound Then
                    sSectionGroup = "userSettings"
                    ' This read falls back to the caller's sDefault, or to the error message when
                    ' sDefault is empty and the read fails.
                    sTmp = getConfigString(sConfigFile, sSectionGroup, sNameSpace, strKey, sDefault)
                End If
                ' An applicationSettings entry whose text is empty is returned as is; only the
                ' sentinel leads on to userSettings.
                Return sTmp


            ' Values outside the three members, e.g. CType(5, ESettingsSectionGroup), read
            ' applicationSettings.
            Case Else
                sSectionGroup = "applicationSettings"

                Return getConfigString(sConfigFile, sSectionGroup, sNameSpace, strKey, sDefault)

        End Select

    End Function

    ''' <summary>
    ''' Opens sConfigFile on its own as if it were the machine configuration, so only the section
    ''' groups and sections that file declares are visible. It returns the inner text of the setting
    ''' whose Name matches strKey exactly, with case counted. A missing key returns sDefault; any
    ''' exception returns sDefault when non-empty, otherwise the formatted _strKeyError text.
    ''' </summary>
    Public Shared Function getConfigString(ByVal sConfigFile As String, ByVal sSectionGroup As String, ByVal sSection As String, ByVal strKey As String, Optional ByVal sDefault As String = Nothing) As String
        Try
            Dim objCFM As New ConfigurationFileMap(sConfigFile)
            Dim objConfig As Configuration = ConfigurationManager.OpenMappedMachineConfiguration(objCFM)

            ' GetSectionGroup gives Nothing for a group the file does not declare, and the member
            ' access on the next line then throws into the Catch.
            Dim objSectionGroup As ConfigurationSectionGroup = objConfig.GetSectionGroup(sSectionGroup)
            ' Sections.Get gives Nothing for an absent section, which fails on .Settings below; a
            ' section of another type fails the DirectCast with InvalidCastException.
            Dim objSection As ClientSettingsSection = DirectCast(objSectionGroup.Sections.Get(sSection), System.Configuration.ClientSettingsSection)

            For Each objEntry As SettingElement In objSection.Settings

                If objEntry.Name.Equals(strKey) Then
                    ' ValueXml.InnerText is the text inside the setting's <value> element without
                    ' markup, e.g. <value>30</value> returns "30".
                    Return objSection.Settings.Get(strKey).Value.ValueXml.InnerText
                End If
            Next
        Catch ex As Exception
            If String.IsNullOrEmpty(sDefault) Then
                Return String.Format(_strKeyError, ex.Message, "ApplicationSettings/" & strKey)
            Else
                Return sDefault
            End If
        End Try

        ' Reached when no entry has the key; sDefault is returned as given, even when it is
        ' Nothing, and no error text is produced for this case.
        Return sDefault
    End Function

    ''' <summary>
    ''' Same file choice as the matching getConfigString overload, then delegates the write; the
    ''' result is True only when an existing entry was found and saved.
    ''' </summary>
    Public Shared Function setConfigString(ByVal oSettings As ApplicationSettingsBase, ByVal oSectionGroup As ESettingsSectionGroup, ByVal strKey As String, ByVal sValue As String, Optional bMainApp As Boolean = True) As Boolean

#Region "Locals"

        Dim sConfigFile As String

#End Region

        'Detect if we manage the app configuration or the DLL configuration
        '  - if the app, add "config" at the end to find the XML file,
        '  - if the dll, we use the complete name of the configuration file
        sConfigFile = oSettings.GetType().Assembly.Location & ".config"
        If bMainApp Then
            sConfigFile = getApplicationPath() & "config"
        End If

        Return setConfigString(sConfigFile, oSettings, oSectionGroup, strKey, sValue)
    End Function

    ''' <summary>
    ''' For Both, the value goes to applicationSettings when that group already holds the key, and
    ''' to userSettings only when the first write returns False, either because the key is absent
    ''' there or because reading or saving failed. No group gains a new entry through this path.
    ''' </summary>
    Public Shared Function setConfigString(ByVal sConfigFile As String, ByVal oSettings As ApplicationSettingsBase, ByVal oSectionGroup As ESettingsSectionGroup, ByVal strKey As String, ByVal sValue As String) As Boolean
#Region "Locals"

        Dim sSectionGroup As String = "applicationSettings"
        Dim sNameSpace As String = oSettings.GetType().Namespace

#End Region

        '('config' will be added by clsSettings.getConfigString but 
        ' if oSettings comes from the own vb file, it will fail) 
        If Not sNameSpace.ToLower.EndsWith("MySettings") Then
            sNameSpace = sNameSpace & ".MySettings"
        End If

        Select Case oSectionGroup
            Case ESettingsSectionGroup.ApplicationSettings
                sSectionGroup = "applicationSettings"

                Return setConfigString(sConfigFile, sSectionGroup, sNameSpace, strKey, sValue)

            Case ESettingsSectionGroup.UserSettings
                sSectionGroup = "userSettings"

                Return setConfigString(sConfigFile, sSectionGroup, sNameSpace, strKey, sValue)

            Case ESettingsSectionGroup.Both
                'Starts searching in applicationSettings and then go for userSettings
                sSectionGroup = "applicationSettings"
                Dim bResult As Boolean = setConfigString(sConfigFile, sSectionGroup, sNameSpace, strKey, sValue)
                If Not bResult Then
                    sSectionGroup = "userSettings"
                    bResult = setConfigString(sConfigFile, sSectionGroup, sNameSpace, strKey, sValue)
                End If
                Return bResult

            Case Else
                sSectionGroup = "applicationSettings"

                Return setConfigString(sConfigFile, sSectionGroup, sNameSpace, strKey, sValue)

        End Select

    End Function

    ''' <summary>
    ''' Rewrites the inner text of an existing setting and saves the file; a key that is not in the
    ''' section leaves the file untouched and returns False. A Nothing sValue throws on ToString,
    ''' which the Catch also turns into False.
    ''' </summary>
    Public Shared Function setConfigString(ByVal sConfigFile As String, ByVal sSectionGroup As String, ByVal sSection As String, ByVal strKey As String, ByVal sValue As String) As Boolean
#Region "Locals"

        Dim bResult As Boolean = False

#End Region

        Try
            Dim objCFM As New ConfigurationFileMap(sConfigFile)
            Dim objConfig As Configuration = ConfigurationManager.OpenMappedMachineConfiguration(objCFM)

            Dim objSectionGroup As ConfigurationSectionGroup = objConfig.GetSectionGroup(sSectionGroup)
            Dim objSection As ClientSettingsSection = DirectCast(objSectionGroup.Sections.Get(sSection), ClientSettingsSection)

            For Each objEntry As SettingElement In objSection.Settings

                If objEntry.Name.Equals(strKey) Then

                    objSection.Settings.Get(strKey).Value.ValueXml.InnerText = sValue.ToString
                    ' Exit For follows, so Save runs at most once per call, and
                    ' ConfigurationSaveMode.Modified writes back only what changed.
                    objConfig.Save(ConfigurationSaveMode.Modified)
                    bResult = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            Return False
        End Try

        Return bResult
    End Function

#End Region

#Region "StringCollection section"
    ''' <summary>
    ''' Never returns Nothing: a Nothing setting, a missing key or a value that will not convert to
    ''' StringCollection all yield scDefault, or a new empty collection when scDefault is Nothing.
    ''' </summary>
    Public Shared Function getConfigStringCollection(ByVal oSettings As ApplicationSettingsBase, ByVal strKey As String, Optional ByVal scDefault As Specialized.StringCollection = Nothing) As Specialized.StringCollection
#Region "Locals"

        Dim scTemp As Specialized.StringCollection


#End Region

        Try
            ' The implicit conversion from Object throws InvalidCastException for a setting of
            ' another type, and the Catch turns that into the default.
            scTemp = oSettings(strKey)

            If scTemp Is Nothing Then
                If scDefault Is Nothing Then
                    Return New Specialized.StringCollection
                Else
                    Return scDefault
                End If
            Else
                Return scTemp
            End If

        Catch ex As Exception
            If scDefault Is Nothing Then
                Return New Specialized.StringCollection
            Else
                Return scDefault
            End If
        End Try
    End Function

    ''' <summary>
    ''' Unlike the string, boolean and integer setters there is no empty-key check here; an unknown
    ''' or empty key makes the indexer throw and the method returns False. True requires both the
    ''' assignment and Save to succeed.
    ''' </summary>
    Public Shared Function setConfigStringCollection(ByVal oSettings As ApplicationSettingsBase, ByVal strKey As String, ByVal scValue As Specialized.StringCollection) As Boolean
#Region "Locals"

        Dim bResult As Boolean = False

#End Region

        Try
            oSettings(strKey) = scValue
            bResult = True
            oSettings.Save()

        Catch ex As Exception
            bResult = False
        End Try

        Return bResult
    End Function
#End Region

#Region "Boolean section"
    ''' <summary>
    ''' Reads a boolean through the settings indexer. CBool accepts a Boolean, a number or numeric
    ''' text, or the texts "True"/"False"; the converted value is turned back into "True" or "False"
    ''' and matched below. When the indexer or CBool throws and bDeepsearch is set, the main
    ''' application's config file is searched across both groups.
    ''' </summary>
    Public Shared Function getConfigBoolean(ByVal oSettings As ApplicationSettingsBase, ByVal strKey As String, Optional ByVal bDefault As Boolean = False, Optional ByVal bDeepsearch As Boolean = False) As Boolean
#Region "Locals"

        Dim bTemp As String = String.Empty


#End Region

        Try
            ' CBool(Nothing) is False, so a Nothing setting yields "False" rather than an empty
            ' string and does not reach bDefault.
            bTemp = CBool(oSettings(strKey)).ToString

            If bDeepsearch AndAlso String.IsNullOrEmpty(bTemp) Then
                bTemp = getConfigBoolean(oSettings, ESettingsSectionGroup.Both, strKey, bDefault, True)
            End If

        Catch ex As Exception

            If bDeepsearch AndAlso String.IsNullOrEmpty(bTemp) Then
                ' Only a True from the file replaces bDefault. Example: key not defined on the
                ' settings class, bDefault False, userSettings holds "1" gives True. A False from
                ' the file with bDefault True still returns True, because anything other than True
                ' falls through to bDefault.
                Dim bTmpResult As Boolean = getConfigBoolean(oSettings, ESettingsSectionGroup.Both, strKey, bDefault, True)
                If bTmpResult = True Then
                    Return bTmpResult
                End If
            End If

            If bDefault = False Then
                Return False
            Else
                Return bDefault
            End If
        End Try

        If String.IsNullOrEmpty(bTemp) Then
            If bDefault = False Then
                Return False
            Else
                Return bDefault
            End If
        Else

            ' The text comes from Boolean.ToString, so "True" lowers to "true" and returns True,
            ' while "False" returns False.
            Select Case bTemp.ToLower()
                Case "1", "true"
                    Return True
                Case Else
                    Return False
            End Select
        End If

    End Function

    ''' <summary>
    ''' Reads an appSettings key from an opened Configuration through CBool, so "true", "False", "1"
    ''' or "0" convert, while text such as "yes" throws and yields bDefault. A missing element or a
    ''' Nothing oConfig also yields bDefault.
    ''' </summary>
    Public Shared Function getConfigBoolean(ByVal oConfig As Configuration, ByVal strKey As String, Optional ByVal bDefault As Boolean = False) As Boolean
#Region "Locals"

        Dim kvcElement As KeyValueConfigurationElement = Nothing
        Dim bTemp As String = String.Empty

#End Region

        Try
            kvcElement = oConfig.AppSettings.Settings(strKey)

            If kvcElement IsNot Nothing Then
                bTemp = CBool(kvcElement.Value).ToString
            End If

        Catch ex As Exception
            If bDefault = False Then
                Return False
            Else
                Return bDefault
            End If
        End Try

        If String.IsNullOrEmpty(bTemp) Then
            If bDefault = False Then
                Return False
            Else
                Return bDefault
            End If
        Else

            Select Case bTemp.ToLower()
                Case "1", "true"
                    Return True
                Case Else
                    Return False
            End Select
        End If

    End Function

    ''' <summary>
    ''' Assigns the Boolean to the settings property and saves; same empty-key rule, and the same
    ''' True-only-after-Save result, as setConfigString.
    ''' </summary>
    Public Shared Function setConfigBoolean(ByVal oSettings As ApplicationSettingsBase, ByVal strKey As String, ByVal bValue As Boolean) As Boolean
#Region "Locals"

        Dim bResult As Boolean = False

#End Region

        If strKey = String.Empty Then

            Return False
        End If

        Try
            oSettings(strKey) = bValue
            bResult = True
            oSettings.Save()

        Catch ex As Exception
            bResult = False
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Stores the value as "True" or "False" from Boolean.ToString, replacing any earlier entry for
    ''' the key; the Configuration getter reads either back through CBool.
    ''' </summary>
    Public Shared Function setConfigBoolean(ByVal oConfig As Configuration, ByVal strKey As String, ByVal bValue As Boolean) As Boolean
#Region "Locals"

        Dim bResult As Boolean = False

#End Region

        If strKey = String.Empty Then

            Return False
        End If

        Try
            oConfig.AppSettings.Settings.Remove(strKey)
            oConfig.AppSettings.Settings.Add(strKey, bValue.ToString())
            bResult = True
            oConfig.Save()

        Catch ex As Exception
            bResult = False
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Same file choice as the string version: the application's "&lt;exe&gt;.config" when bMainApp
    ''' is True, otherwise the settings assembly's own ".config".
    ''' </summary>
    Public Shared Function getConfigBoolean(ByVal oSettings As ApplicationSettingsBase, ByVal oSectionGroup As ESettingsSectionGroup, ByVal strKey As String, Optional ByVal bDefault As Boolean = False, Optional bMainApp As Boolean = True) As Boolean

#Region "Locals"

        Dim sConfigFile As String

#End Region

        'Detect if we manage the app configuration or the DLL configuration
        '  - if the app, add "config" at the end to find the XML file,
        '  - if the dll, we use the complete name of the configuration file
        sConfigFile = oSettings.GetType().Assembly.Location & ".config"
        If bMainApp Then
            sConfigFile = getApplicationPath() & "config"
        End If

        Return getConfigBoolean(sConfigFile, oSettings, oSectionGroup, strKey, bDefault)
    End Function

    ''' <summary>
    ''' For Both, applicationSettings is read first, and userSettings is read whenever that result
    ''' equals bDefault, whether the key was missing or stored with that same value. Example:
    ''' bDefault False, applicationSettings "false", userSettings "true" gives True, since the
    ''' second read wins whenever it runs.
    ''' </summary>
    Public Shared Function getConfigBoolean(ByVal sConfigFile As String, ByVal oSettings As ApplicationSettingsBase, ByVal oSectionGroup As ESettingsSectionGroup, ByVal strKey As String, Optional ByVal bDefault As Boolean = False) As Boolean
#Region "Locals"

        Dim sSectionGroup As String = "applicationSettings"
        Dim sNameSpace As String = oSettings.GetType().Namespace

#End Region

        '('config' will be added by clsSettings.getConfigString but 
        ' if oSettings comes from the own vb file, it will fail) 
        If Not sNameSpace.ToLower.EndsWith("MySettings") Then
            sNameSpace = sNameSpace & ".MySettings"
        End If

        Select Case oSectionGroup
            Case ESettingsSectionGroup.ApplicationSettings
                sSectionGroup = "applicationSettings"

                Return getConfigBoolean(sConfigFile, sSectionGroup, sNameSpace, strKey, bDefault)



            Case ESettingsSectionGroup.UserSettings
                sSectionGroup = "userSettings"

                Return getConfigBoolean(sConfigFile, sSectionGroup, sNameSpace, strKey, bDefault)

            Case ESettingsSectionGroup.Both
                'Starts searching in applicationSettings and then go for userSettings
                sSectionGroup = "applicationSettings"
                Dim bTmp As Boolean = getConfigBoolean(sConfigFile, sSectionGroup, sNameSpace, strKey, bDefault)
                If bTmp = bDefault Then
                    sSectionGroup = "userSettings"
                    bTmp = getConfigBoolean(sConfigFile, sSectionGroup, sNameSpace, strKey, bDefault)
                End If
                Return bTmp


            Case Else
                sSectionGroup = "applicationSettings"

                Return getConfigBoolean(sConfigFile, sSectionGroup, sNameSpace, strKey, bDefault)

        End Select

    End Function

    ''' <summary>
    ''' Reads the setting's inner text from the file and maps "1" or "true" in any case to True, any
    ''' other non-empty text (including "0" and "yes") to False, and an empty, missing or unreadable
    ''' entry to bDefault. No CBool conversion is involved, unlike the indexer-based getter.
    ''' </summary>
    Public Shared Function getConfigBoolean(ByVal sConfigFile As String, ByVal sSectionGroup As String, ByVal sSection As String, ByVal strKey As String, Optional ByVal bDefault As Boolean = False) As Boolean
#Region "Locals"

        Dim sTemp As String = ""

#End Region

        Try
            Dim objCFM As New ConfigurationFileMap(sConfigFile)
            Dim objConfig As Configuration = ConfigurationManager.OpenMappedMachineConfiguration(objCFM)

            Dim objSectionGroup As ConfigurationSectionGroup = objConfig.GetSectionGroup(sSectionGroup)
            Dim objSection As ClientSettingsSection = DirectCast(objSectionGroup.Sections.Get(sSection), System.Configuration.ClientSettingsSection)

            For Each objEntry As SettingElement In objSection.Settings

                If objEntry.Name.Equals(strKey) Then
                    ' Only the first entry with a matching Name is used.
                    sTemp = objSection.Settings.Get(strKey).Value.ValueXml.InnerText
                    Exit For
                End If
            Next
        Catch ex As Exception
            If bDefault = False Then
                Return False
            Else
                Return bDefault
            End If
        End Try

        If String.IsNullOrEmpty(sTemp) Then
            If bDefault = False Then
                Return False
            Else
                Return bDefault
            End If
        Else

            Select Case sTemp.ToLower()
                Case "1", "true"
                    Return True
                Case Else
                    Return False
            End Select
        End If
    End Function

    ''' <summary>
    ''' Picks the file as the getters do and delegates; the written text is "True" or "False" from
    ''' Boolean.ToString, which the file-based getter reads back case-insensitively.
    ''' </summary>
    Public Shared Function setConfigBoolean(ByVal oSettings As ApplicationSettingsBase, ByVal oSectionGroup As ESettingsSectionGroup, ByVal strKey As String, ByVal bValue As Boolean, Optional bMainApp As Boolean = True) As Boolean
#Region "Locals"

        Dim sConfigFile As String

#End Region

        'Detect if we manage the app configuration or the DLL configuration
        '  - if the app, add "config" at the end to find the XML file,
        '  - if the dll, we use the complete name of the configuration file
        sConfigFile = oSettings.GetType().Assembly.Location & ".config"
        If bMainApp Then
            sConfigFile = getApplicationPath() & "config"
        End If

        Return setConfigBoolean(sConfigFile, oSettings, oSectionGroup, strKey, bValue)
    End Function

    ''' <summary>
    ''' For Both, writes to applicationSettings when it already holds the key and falls to
    ''' userSettings only when that write returns False; neither group gains a new entry.
    ''' </summary>
    Public Shared Function setConfigBoolean(ByVal sConfigFile As String, ByVal oSettings As ApplicationSettingsBase, ByVal oSectionGroup As ESettingsSectionGroup, ByVal strKey As String, ByVal bValue As Boolean) As Boolean
#Region "Locals"

        Dim sSectionGroup As String = "applicationSettings"
        Dim sNameSpace As String = oSettings.GetType().Namespace

#End Region

        '('config' will be added by clsSettings.getConfigString but 
        ' if oSettings comes from the own vb file, it will fail) 
        If Not sNameSpace.ToLower.EndsWith("MySettings") Then
            sNameSpace = sNameSpace & ".MySettings"
        End If

        Select Case oSectionGroup
            Case ESettingsSectionGroup.ApplicationSettings
                sSectionGroup = "applicationSettings"

                Return setConfigBoolean(sConfigFile, sSectionGroup, sNameSpace, strKey, bValue)

            Case ESettingsSectionGroup.UserSettings
                sSectionGroup = "userSettings"

                Return setConfigBoolean(sConfigFile, sSectionGroup, sNameSpace, strKey, bValue)

            Case ESettingsSectionGroup.Both
                'Starts searching in applicationSettings and then go for userSettings
                sSectionGroup = "applicationSettings"
                Dim bResult As Boolean = setConfigBoolean(sConfigFile, sSectionGroup, sNameSpace, strKey, bValue)
                If Not bResult Then
                    sSectionGroup = "userSettings"
                    bResult = setConfigBoolean(sConfigFile, sSectionGroup, sNameSpace, strKey, bValue)
                End If
                Return bResult

            Case Else
                sSectionGroup = "applicationSettings"

                Return setConfigBoolean(sConfigFile, sSectionGroup, sNameSpace, strKey, bValue)

        End Select

    End Function

    ''' <summary>
    ''' Replaces the inner text of an existing entry with "True" or "False" and saves with Modified;
    ''' a missing key, group or section gives False, and Save is not reached, so the file is
    ''' unchanged.
    ''' </summary>
    Public Shared Function setConfigBoolean(ByVal sConfigFile As String, ByVal sSectionGroup As String, ByVal sSection As String, ByVal strKey As String, ByVal bValue As Boolean) As Boolean
#Region "Locals"

        Dim bResult As Boolean = False

#End Region

        Try
            Dim objCFM As New ConfigurationFileMap(sConfigFile)
            Dim objConfig As Configuration = ConfigurationManager.OpenMappedMachineConfiguration(objCFM)

            Dim objSectionGroup As ConfigurationSectionGroup = objConfig.GetSectionGroup(sSectionGroup)
            Dim objSection As ClientSettingsSection = DirectCast(objSectionGroup.Sections.Get(sSection), ClientSettingsSection)

            For Each objEntry As SettingElement In objSection.Settings

                If objEntry.Name.Equals(strKey) Then

                    objSection.Settings.Get(strKey).Value.ValueXml.InnerText = bValue.ToString
                    objConfig.Save(ConfigurationSaveMode.Modified)
                    bResult = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            Return False
        End Try

        Return bResult
    End Function
#End Region

#Region "Integer section"
    ''' <summary>
    ''' Reads an integer through the settings indexer with CInt, which rounds fractional values and
    ''' fails on non-numeric text. Any failure returns intDefault, unless bDeepsearch is set and the
    ''' main application's config file supplies a non-zero value. A 0 stored in the file cannot be
    ''' told apart from a miss there and also yields intDefault.
    ''' </summary>
    Public Shared Function getConfigInteger(ByVal oSettings As ApplicationSettingsBase, ByVal strKey As String, Optional ByVal intDefault As Integer = 0, Optional ByVal bDeepsearch As Boolean = False) As Integer
#Region "Locals"

        Dim iTemp As String = String.Empty


#End Region

        Try
            ' CInt(Nothing) is 0, so a Nothing setting returns 0 rather than intDefault; the text
            ' produced here is parsed back by the CInt further down.
            iTemp = CInt(oSettings(strKey)).ToString

            If bDeepsearch AndAlso String.IsNullOrEmpty(iTemp) Then
                iTemp = getConfigInteger(oSettings, ESettingsSectionGroup.Both, strKey, intDefault, True)
            End If

        Catch ex As Exception

            ' Unlike the string and boolean getters, the file search here runs on every exception,
            ' without first checking whether a value had been read.
            If bDeepsearch Then
                Dim iTmpResult As Integer = getConfigInteger(oSettings, ESettingsSectionGroup.Both, strKey, intDefault, True)
                If iTmpResult <> 0 Then
                    Return iTmpResult
                End If
            End If

            Return intDefault
        End Try

        If String.IsNullOrEmpty(iTemp) Then
            If intDefault = 0 Then
                Return 0
            Else
                Return intDefault
            End If

        Else
            Try
                Return CInt(iTemp)
            Catch ex As Exception
                Return intDefault
            End Try
        End If

    End Function

    ''' <summary>
    ''' Reads an appSettings key from an opened Configuration with CInt: "42" gives 42, a decimal
    ''' text such as "2.5" is rounded rather than refused, and text such as "abc", a missing element
    ''' or a Nothing oConfig yields intDefault.
    ''' </summary>
    Public Shared Function getConfigInteger(ByVal oConfig As Configuration, ByVal strKey As String, Optional ByVal intDefault As Integer = 0) As Integer
#Region "Locals"

        Dim kvcElement As KeyValueConfigurationElement = Nothing
        Dim iTemp As String = String.Empty

#End Region

        Try
            kvcElement = oConfig.AppSettings.Settings(strKey)

            If kvcElement IsNot Nothing Then
                iTemp = CInt(kvcElement.Value).ToString
            End If

        Catch ex As Exception
            Return intDefault
        End Try

        If String.IsNullOrEmpty(iTemp) Then
            If intDefault = 0 Then
                Return 0
            Else
                Return intDefault
            End If

        Else
            Try
                Return CInt(iTemp)
            Catch ex As Exception
                Return intDefault
            End Try
        End If

    End Function

    ''' <summary>
    ''' Assigns the Integer to the settings property and saves; a Nothing or empty key returns False
    ''' without touching the settings, and True needs Save to succeed.
    ''' </summary>
    Public Shared Function setConfigInteger(ByVal oSettings As ApplicationSettingsBase, ByVal strKey As String, ByVal intValue As Integer) As Boolean
#Region "Locals"

        Dim bResult As Boolean = False

#End Region

        If strKey = String.Empty Then

            Return False
        End If

        Try
            oSettings(strKey) = intValue
            bResult = True
            oSettings.Save()

        Catch ex As Exception
            bResult = False
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Stores the integer as its ToString text, removing any earlier entry for the key first, then
    ''' saves the Configuration.
    ''' </summary>
    Public Shared Function setConfigInteger(ByVal oConfig As Configuration, ByVal strKey As String, ByVal intValue As Integer) As Boolean
#Region "Locals"

        Dim bResult As Boolean = False

#End Region

        If strKey = String.Empty Then

            Return False
        End If

        Try
            oConfig.AppSettings.Settings.Remove(strKey)
            oConfig.AppSettings.Settings.Add(strKey, intValue.ToString())
            bResult = True
            oConfig.Save()

        Catch ex As Exception
            bResult = False
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Same file choice as the string and boolean versions, then delegates to the section-group
    ''' overload with iDefault.
    ''' </summary>
    Public Shared Function getConfigInteger(ByVal oSettings As ApplicationSettingsBase, ByVal oSectionGroup As ESettingsSectionGroup, ByVal strKey As String, Optional ByVal iDefault As Integer = 0, Optional bMainApp As Boolean = True) As Integer

#Region "Locals"

        Dim sConfigFile As String

#End Region

        'Detect if we manage the app configuration or the DLL configuration
        '  - if the app, add "config" at the end to find the XML file,
        '  - if the dll, we use the complete name of the configuration file
        sConfigFile = oSettings.GetType().Assembly.Location & ".config"
        If bMainApp Then
            sConfigFile = getApplicationPath() & "config"
        End If

        Return getConfigInteger(sConfigFile, oSettings, oSectionGroup, strKey, iDefault)
    End Function

    ''' <summary>
    ''' For Both, userSettings is read whenever the applicationSettings result equals iDefault, so a
    ''' value in applicationSettings equal to iDefault gives way to userSettings; if userSettings
    ''' lacks the key the result is still iDefault.
    ''' </summary>
    Public Shared Function getConfigInteger(ByVal sConfigFile As String, ByVal oSettings As ApplicationSettingsBase, ByVal oSectionGroup As ESettingsSectionGroup, ByVal strKey As String, Optional ByVal iDefault As Integer = 0) As Integer
#Region "Locals"

        Dim sSectionGroup As String = "applicationSettings"
        Dim sNameSpace As String = oSettings.GetType().Namespace

#End Region

        '('config' will be added by clsSettings.getConfigString but 
        ' if oSettings comes from the own vb file, it will fail) 
        If Not sNameSpace.ToLower.EndsWith("MySettings") Then
            sNameSpace = sNameSpace & ".MySettings"
        End If

        Select Case oSectionGroup
            Case ESettingsSectionGroup.ApplicationSettings
                sSectionGroup = "applicationSettings"

                Return getConfigInteger(sConfigFile, sSectionGroup, sNameSpace, strKey, iDefault)



            Case ESettingsSectionGroup.UserSettings
                sSectionGroup = "userSettings"

                Return getConfigInteger(sConfigFile, sSectionGroup, sNameSpace, strKey, iDefault)

            Case ESettingsSectionGroup.Both
                'Starts searching in applicationSettings and then go for userSettings
                sSectionGroup = "applicationSettings"
                Dim iTemp As Integer = getConfigInteger(sConfigFile, sSectionGroup, sNameSpace, strKey, iDefault)
                If iTemp = iDefault Then
                    sSectionGroup = "userSettings"
                    iTemp = getConfigInteger(sConfigFile, sSectionGroup, sNameSpace, strKey, iDefault)
                End If

                Return iTemp


            Case Else
                sSectionGroup = "applicationSettings"

                Return getConfigInteger(sConfigFile, sSectionGroup, sNameSpace, strKey, iDefault)

        End Select

    End Function

    ''' <summary>
    ''' Returns the setting's inner text converted implicitly to Integer inside the Try, so
    ''' non-numeric or empty text throws and yields iDefault, as do a missing key, group or section.
    ''' Example: &lt;value&gt;15&lt;/value&gt; returns 15, while &lt;value&gt;&lt;/value&gt; returns
    ''' iDefault.
    ''' </summary>
    Public Shared Function getConfigInteger(ByVal sConfigFile As String, ByVal sSectionGroup As String, ByVal sSection As String, ByVal strKey As String, Optional ByVal iDefault As Integer = 0) As Integer
        Try
            Dim objCFM As New ConfigurationFileMap(sConfigFile)
            Dim objConfig As Configuration = ConfigurationManager.OpenMappedMachineConfiguration(objCFM)

            Dim objSectionGroup As ConfigurationSectionGroup = objConfig.GetSectionGroup(sSectionGroup)
            Dim objSection As ClientSettingsSection = DirectCast(objSectionGroup.Sections.Get(sSection), ClientSettingsSection)

            For Each objEntry As SettingElement In objSection.Settings

                If objEntry.Name.Equals(strKey) Then
                    ' The String-to-Integer conversion of this return value happens here, within
                    ' the Try, which is why bad text ends in the Catch.
                    Return objSection.Settings.Get(strKey).Value.ValueXml.InnerText
                End If
            Next
        Catch ex As Exception
            If iDefault = 0 Then
                Return 0
            Else
                Return iDefault
            End If
        End Try

        Return iDefault

    End Function

    ''' <summary>
    ''' Picks the file as the integer getter does and delegates the write; True only when an
    ''' existing entry was updated and saved.
    ''' </summary>
    Public Shared Function setConfigInteger(ByVal oSettings As ApplicationSettingsBase, ByVal oSectionGroup As ESettingsSectionGroup, ByVal strKey As String, ByVal iValue As Integer, Optional bMainApp As Boolean = True) As Boolean

#Region "Locals"

        Dim sConfigFile As String

#End Region

        'Detect if we manage the app configuration or the DLL configuration
        '  - if the app, add "config" at the end to find the XML file,
        '  - if the dll, we use the complete name of the configuration file
        sConfigFile = oSettings.GetType().Assembly.Location & ".config"
        If bMainApp Then
            sConfigFile = getApplicationPath() & "config"
        End If

        Return setConfigInteger(sConfigFile, oSettings, oSectionGroup, strKey, iValue)
    End Function

    ''' <summary>
    ''' For Both, writes to applicationSettings when it already holds the key and to userSettings
    ''' only when that write returns False; the section name is built from the namespace as in the
    ''' getters.
    ''' </summary>
    Public Shared Function setConfigInteger(ByVal sConfigFile As String, ByVal oSettings As ApplicationSettingsBase, ByVal oSectionGroup As ESettingsSectionGroup, ByVal strKey As String, ByVal iValue As Integer) As Boolean
#Region "Locals"

        Dim sSectionGroup As String = "applicationSettings"
        Dim sNameSpace As String = oSettings.GetType().Namespace

#End Region

        '('config' will be added by clsSettings.getConfigString but 
        ' if oSettings comes from the own vb file, it will fail) 
        If Not sNameSpace.ToLower.EndsWith("MySettings") Then
            sNameSpace = sNameSpace & ".MySettings"
        End If

        Select Case oSectionGroup
            Case ESettingsSectionGroup.ApplicationSettings
                sSectionGroup = "applicationSettings"

                Return setConfigInteger(sConfigFile, sSectionGroup, sNameSpace, strKey, iValue)

            Case ESettingsSectionGroup.UserSettings
                sSectionGroup = "userSettings"

                Return setConfigInteger(sConfigFile, sSectionGroup, sNameSpace, strKey, iValue)

            Case ESettingsSectionGroup.Both
                'Starts searching in applicationSettings and then go for userSettings
                sSectionGroup = "applicationSettings"
                Dim bResult As Boolean = setConfigInteger(sConfigFile, sSectionGroup, sNameSpace, strKey, iValue)
                If Not bResult Then
                    sSectionGroup = "userSettings"
                    bResult = setConfigInteger(sConfigFile, sSectionGroup, sNameSpace, strKey, iValue)
                End If

                Return bResult


            Case Else
                sSectionGroup = "applicationSettings"

                Return setConfigInteger(sConfigFile, sSectionGroup, sNameSpace, strKey, iValue)

        End Select

    End Function

    ''' <summary>
    ''' Replaces the inner text of an existing entry with the integer's ToString text and saves with
    ''' Modified; a missing key returns False without saving, and any exception while opening,
    ''' finding or saving also returns False.
    ''' </summary>
    Public Shared Function setConfigInteger(ByVal sConfigFile As String, ByVal sSectionGroup As String, ByVal sSection As String, ByVal strKey As String, ByVal iValue As Integer) As Boolean
#Region "Locals"

        Dim bResult As Boolean = False

#End Region

        Try
            Dim objCFM As New ConfigurationFileMap(sConfigFile)
            Dim objConfig As Configuration = ConfigurationManager.OpenMappedMachineConfiguration(objCFM)

            Dim objSectionGroup As ConfigurationSectionGroup = objConfig.GetSectionGroup(sSectionGroup)
            Dim objSection As ClientSettingsSection = DirectCast(objSectionGroup.Sections.Get(sSection), ClientSettingsSection)

            For Each objEntry As SettingElement In objSection.Settings

                If objEntry.Name.Equals(strKey) Then

                    objSection.Settings.Get(strKey).Value.ValueXml.InnerText = iValue.ToString
                    objConfig.Save(ConfigurationSaveMode.Modified)
                    bResult = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            Return False
        End Try

        Return bResult
    End Function
#End Region

End Class
End Namespace
