' Collects facts about the Windows machine, the current user and the running application. It runs
' WMI queries for adapters, autostart entries, updates, shortcuts, serial ports, boot time and
' processor width, and reads registry and OS version values. It also evaluates folder access rules
' against the user's groups, reads assembly metadata and locale separators, builds short
' anonymising hashes and reads or writes clipboard text. Nearly every member is Shared and
' stateless; the only shared state is the assembly cached by getParentAssembly. Many members catch
' exceptions and return a fallback such as "", -2, DateTime.MaxValue or an empty array. The
' COM-port functions share one technique: they match port names against Plug and Play device names
' ending in "(COMn)" and can fill an optional ByRef SortedList with port-name-to-PNPDeviceID
' pairs.
Imports System.Runtime.InteropServices
Imports System.DirectoryServices.AccountManagement
Imports System.IO.Ports
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Timers

Namespace Utilities

    Public Class clsSysInfo


        ''' <summary>
        ''' Native call that returns the milliseconds elapsed since the system started, as an
        ''' unsigned 64-bit value; getUptime(Boolean) and getUpTimeApi are its only callers here.
        ''' </summary>
        Private Declare Function GetTickCount64 Lib "kernel32" () As ULong


        ''' <summary>
        ''' Holds one network adapter configuration; its field names match the properties of the WMI
        ''' class Win32_NetworkAdapterConfiguration. Because it implements both IComparable and
        ''' IComparer, Array.Sort or List.Sort can order instances by Caption without a separate
        ''' comparer.
        ''' </summary>
        Public Structure SGetNetworkAdapterConfiguration
            Implements IComparer(Of SGetNetworkAdapterConfiguration), IComparable(Of SGetNetworkAdapterConfiguration)

            Public IPEnabled As Boolean
            Public Caption As String
            Public Description As String
            Public DHCPServer As String
            Public DNSDomain As String
            Public DNSHostName As String
            ''' <summary>
            ''' IPAddress and IPSubnet are arrays because one adapter can carry several addresses
            ''' and subnet masks.
            ''' </summary>
            Public IPAddress() As String
            Public IPSubnet() As String
            Public MACAddress As String
            Public ServiceName As String

            ''' <summary>
            ''' CompareTo passes Me as the left operand, so a.CompareTo(b) and a.Compare(a, b)
            ''' always agree, and sorting without a comparer uses the same order.
            ''' </summary>
            Public Function CompareTo(other As SGetNetworkAdapterConfiguration) As Integer Implements IComparable(Of SGetNetworkAdapterConfiguration).CompareTo
                Return Compare(Me, other)
            End Function

            Public Function Compare(x As SGetNetworkAdapterConfiguration, y As SGetNetworkAdapterConfiguration) As Integer Implements IComparer(Of SGetNetworkAdapterConfiguration).Compare
                ' String.Compare here is culture-sensitive and case-aware; a Nothing Caption sorts
                ' before any non-Nothing one, and two Nothing captions compare equal.
                Return String.Compare(x.Caption, y.Caption)
            End Function

        End Structure


        ''' <summary>
        ''' One autostart entry; the ordering groups entries by Location and, within one location,
        ''' by Caption.
        ''' </summary>
        Public Structure SStartupCommand
            Implements IComparer(Of SStartupCommand), IComparable(Of SStartupCommand)

            Public Caption As String
            Public Command As String
            Public User As String
            Public Location As String

            Public Function CompareTo(other As SStartupCommand) As Integer Implements IComparable(Of SStartupCommand).CompareTo
                Return Compare(Me, other)
            End Function

            Public Function Compare(x As SStartupCommand, y As SStartupCommand) As Integer Implements IComparer(Of SStartupCommand).Compare
                ' Example: two entries with the same Location give iResult 0, so "Alpha" sorts
                ' before "Beta" by Caption; entries in different locations never reach the Caption
                ' comparison.
                Dim iResult As Integer = String.Compare(x.Location, y.Location)

                If iResult = 0 Then
                    Return String.Compare(x.Caption, y.Caption)
                Else
                    Return iResult
                End If
            End Function

        End Structure


        ''' <summary>
        ''' One installed update; the ordering is by install date and then by HotFixID, and a pair
        ''' whose dates cannot both be parsed is ordered by HotFixID alone.
        ''' </summary>
        Public Structure SHotFix
            Implements IComparer(Of SHotFix), IComparable(Of SHotFix)

            Public Caption As String
            Public Description As String
            Public HotFixID As String
            Public InstalledBy As String
            Public InstalledOn As String
            Public InstallDate As String

            Public Function CompareTo(other As SHotFix) As Integer Implements IComparable(Of SHotFix).CompareTo
                Return Compare(Me, other)
            End Function

            Public Function Compare(x As SHotFix, y As SHotFix) As Integer Implements IComparer(Of SHotFix).Compare
                Try
                    Dim x1 As DateTime
                    Dim x2 As DateTime
                    ' InstalledOn is parsed with en-US rules, so month-first text is read the same
                    ' way whatever the machine's culture; if either side fails to parse, dates are
                    ' ignored for this pair. A new CultureInfo is created for each side of every
                    ' comparison.
                    If DateTime.TryParse(x.InstalledOn, New Globalization.CultureInfo("en-US"), Globalization.DateTimeStyles.None, x1) AndAlso DateTime.TryParse(y.InstalledOn, New Globalization.CultureInfo("en-US"), Globalization.DateTimeStyles.None, x2) Then
                        Dim iResult As Integer = DateTime.Compare(x1, x2)
                        If iResult = 0 Then
                            ' On equal install dates, the HotFixID text breaks the tie, giving
                            ' updates from the same day a definite order.
                            Return String.Compare(x.HotFixID, y.HotFixID)
                        Else
                            Return iResult
                        End If
                    Else
                        Return String.Compare(x.HotFixID, y.HotFixID)
                    End If
                Catch ex As Exception
                    ' An exception during parsing or comparison falls back to the HotFixID
                    ' comparison rather than breaking the sort.
                    Return String.Compare(x.HotFixID, y.HotFixID)
                End Try
            End Function

        End Structure

        ''' <summary>
        ''' One shortcut file; ordering is by FileName and then by Path, so shortcuts with the same
        ''' name in different folders sort by folder.
        ''' </summary>
        Public Structure SShortCut
            Implements IComparer(Of SShortCut), IComparable(Of SShortCut)

            Public Caption As String
            Public Name As String
            Public Target As String
            Public FileName As String
            Public Path As String
            Public InstallDate As String
            Public LastAccessed As String
            Public LastModified As String
            Public Status As String

            Public Function CompareTo(other As SShortCut) As Integer Implements IComparable(Of SShortCut).CompareTo
                Return Compare(Me, other)
            End Function

            Public Function Compare(x As SShortCut, y As SShortCut) As Integer Implements IComparer(Of SShortCut).Compare
                Dim iResult As Integer = String.Compare(x.FileName, y.FileName)

                If iResult = 0 Then
                    Return String.Compare(x.Path, y.Path)
                Else
                    Return iResult
                End If
            End Function

        End Structure


        ''' <summary>
        ''' Cache for getParentAssembly. It stays Nothing until that method first runs and is never
        ''' reset, so the assembly chosen on the first call is returned for the rest of the process.
        ''' </summary>
        Private Shared _objParentAssembly As System.Reflection.Assembly = Nothing

        ''' <summary>
        ''' Each of these four functions passes a WMI class name and the target structure type to
        ''' clsWMI.GetWMIElementList and returns its array unchanged; the structures' CompareTo
        ''' makes those arrays sortable.
        ''' </summary>
        Public Shared Function GetNetworkAdapterConfigurationList() As SGetNetworkAdapterConfiguration()
            Return clsWMI.GetWMIElementList(Of SGetNetworkAdapterConfiguration)("Win32_NetworkAdapterConfiguration")
        End Function

        Public Shared Function GetStartupCommandList() As SStartupCommand()
            Return clsWMI.GetWMIElementList(Of SStartupCommand)("Win32_StartupCommand")
        End Function

        Public Shared Function GetHotFixList() As SHotFix()
            Return clsWMI.GetWMIElementList(Of SHotFix)("Win32_QuickFixEngineering")
        End Function

        Public Shared Function GetAllShortcuts() As SShortCut()
            Return clsWMI.GetWMIElementList(Of SShortCut)("Win32_ShortcutFile")
        End Function

        ''' <summary>
        ''' Prüft, ob im Gerätemanager COM-Ports mehrfach vergeben sind.
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function CheckInvalidComPortsConfiguration() As (valid As Boolean, badEntries As List(Of String))
            Dim ret As Boolean = True
            Dim lstInvalidEntries As New List(Of String)
            Dim addedPorts As New Dictionary(Of String, String)

            ' Only Plug and Play devices whose ConfigManagerErrorCode is 0 (devices reported as
            ' working) are examined, so disabled or faulted ports never count as duplicates.
            Dim searcher As New Management.ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_PnPEntity WHERE ConfigManagerErrorCode = 0")

            For Each device As Management.ManagementObject In searcher.Get()
                Dim caption As Object = device("Caption")

                If caption IsNot Nothing Then
                    Dim captionStr As String = caption.ToString()
                    ' The port name is cut from the caption, from the "C" of "(COM" up to the next
                    ' ")". Example: "USB Serial Port (COM3)" puts startIndex at "C" and endIndex
                    ' at ")", giving comPort "COM3".
                    If captionStr.IndexOf("(COM", StringComparison.OrdinalIgnoreCase) >= 0 Then
                        Dim startIndex As Integer = captionStr.IndexOf("(COM") + 1
                        Dim endIndex As Integer = captionStr.IndexOf(")", startIndex)

                        If endIndex > startIndex Then
                            Dim comPort As String = captionStr.Substring(startIndex, endIndex - startIndex)

                            ' The first device seen with a port name is recorded. Each later
                            ' device with the same name sets the result to False and appends the
                            ' name again, so three devices on COM3 put "COM3" twice into
                            ' badEntries.
                            If addedPorts.ContainsKey(comPort) Then
                                ret = False
                                lstInvalidEntries.Add(comPort)
                            Else
                                addedPorts.Add(comPort, caption.ToString)
                            End If
                        End If
                    End If
                End If
            Next

            Return (ret, lstInvalidEntries)
        End Function

        ''' <summary>
        ''' Merges two sources into one list sorted by port number: ports from Win32_SerialPort and,
        ''' when bIncludeUSBToSerialConverter is True, USB serial converters from
        ''' getAvailableUSBToSerialCOMPorts. A passed SortedList receives port-name-to-PNPDeviceID
        ''' pairs from both sources; when a port appears in both, the Win32_SerialPort entry is
        ''' kept.
        ''' </summary>
        Public Shared Function getAvailableCOMPorts(Optional ByRef slCOMPortHandler As SortedList(Of String, String) = Nothing, Optional bIncludeUSBToSerialConverter As Boolean = True) As String()
            Dim dtmStarted As DateTime = DateTime.Now
            Dim slCom As New SortedList(Of Integer, String)
            Dim strCOMPort As String = ""

            Try
                Dim objManagementObjectSearcher As New Management.ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_SerialPort")
                For Each objManagementObject As Management.ManagementObject In objManagementObjectSearcher.Get()
                    strCOMPort = objManagementObject("DeviceID").ToString()
                    ' The key is the text after "COM", implicitly converted to Integer, so
                    ' ordering is numeric: COM2 comes before COM10, which a string key would
                    ' reverse. A DeviceID that is already present throws, and the catch below ends
                    ' enumeration, keeping the ports gathered so far.
                    slCom.Add(strCOMPort.Remove(0, 3), strCOMPort)
                    If slCOMPortHandler IsNot Nothing Then
                        slCOMPortHandler.Add(strCOMPort, objManagementObject("PNPDeviceID").ToString)
                    End If
                Next
            Catch ex As Management.ManagementException
            Catch ex As Exception
            End Try

            If bIncludeUSBToSerialConverter Then
                Dim sl As New SortedList(Of String, String)
                Dim aryPorts As String() = getAvailableUSBToSerialCOMPorts(sl)
                Dim intPort As Integer
                For Each strPort As String In aryPorts
                    ' USB port names come from SerialPort.GetPortNames, so "COM7" becomes key 7; a
                    ' port already listed by WMI is not added a second time.
                    intPort = CType(strPort.Remove(0, 3), Integer)
                    If Not slCom.ContainsKey(intPort) Then slCom.Add(intPort, strPort)
                Next
                If slCOMPortHandler IsNot Nothing Then
                    For Each strKey As String In sl.Keys
                        ' Entries from the first query take precedence; a USB mapping is copied
                        ' only for a port name the handler does not yet contain.
                        If Not slCOMPortHandler.ContainsKey(strKey) Then
                            slCOMPortHandler.Add(strKey, sl(strKey))
                        End If
                    Next
                End If
            End If
            Dim aryAvailableCOMPorts As New List(Of String)

            ' slCom.Values are already in ascending port-number order, so the returned array is
            ' sorted numerically.
            For Each strCom In slCom.Values
                aryAvailableCOMPorts.Add(strCom)
            Next

            Return aryAvailableCOMPorts.ToArray()
        End Function

        ''' <summary>
        ''' Finds serial ports that belong to USB devices. Each Plug and Play device in the
        ''' ClassGuid filter's class whose upper-cased Name contains "USB" is matched to the port
        ''' name its Name ends with in parentheses. Results are ordered by port number, and the
        ''' optional SortedList receives port-name-to-PNPDeviceID pairs.
        ''' </summary>
        Public Shared Function getAvailableUSBToSerialCOMPorts(Optional ByRef slCOMPortHandler As SortedList(Of String, String) = Nothing) As String()
            Dim slCom As New SortedList(Of Integer, String)
            Try
                Dim myPorts As String() = SerialPort.GetPortNames() ' Get a list of serial port names.
                Dim objManagementObjectSearcher As New Management.ManagementObjectSearcher("Select * from Win32_PnPEntity Where ClassGuid='{4D36E978-E325-11CE-BFC1-08002BE10318}'")
                For Each objManagementObject As Management.ManagementObject In objManagementObjectSearcher.Get()

                    Dim strElement As String = CType(objManagementObject("Name"), String)
                    strElement = strElement.ToUpper
                    If strElement.Contains("USB") Then
                        For Each strCOMPort In myPorts
                            ' Example: a device named "USB SERIAL DEVICE (COM4)" ends with
                            ' "(COM4)" for the port "COM4", so COM4 is kept under key 4. Exit For
                            ' stops after the first match, since a name can end with only one
                            ' port.
                            If strElement.EndsWith(String.Format("({0})", strCOMPort.ToUpper)) Then
                                slCom.Add(strCOMPort.Remove(0, 3), strCOMPort)
                                If slCOMPortHandler IsNot Nothing Then
                                    slCOMPortHandler.Add(strCOMPort, objManagementObject("PNPDeviceID").ToString)
                                End If
                                Exit For
                            End If
                        Next
                    End If

                Next
            Catch ex As Management.ManagementException
            Catch ex As Exception
            End Try
            Dim aryAvailableCOMPorts As New List(Of String)

            For Each strCom In slCom.Values
                aryAvailableCOMPorts.Add(strCom)
            Next

            Return aryAvailableCOMPorts.ToArray()
        End Function

        ''' <summary>
        ''' Has two modes, chosen by whether a SortedList is passed. Without one, it returns
        ''' SerialPort.GetPortNames directly. With one, it returns the same names and also fills the
        ''' list with port-name-to-PNPDeviceID pairs for every device in the ClassGuid class whose
        ''' name ends in "(COMn)", with no USB filter. Ports keep the order GetPortNames gives,
        ''' without sorting.
        ''' </summary>
        Public Shared Function getAvailableCOMPortsSerialPortMethod(Optional ByRef slCOMPortHandler As SortedList(Of String, String) = Nothing) As String()
            Dim myPorts As String() = {}
            Dim dtmStarted As DateTime = DateTime.Now

            If slCOMPortHandler IsNot Nothing Then
                Try
                    myPorts = SerialPort.GetPortNames() ' Get a list of serial port names.
                    Dim objManagementObjectSearcher As New Management.ManagementObjectSearcher("Select * from Win32_PnPEntity Where ClassGuid='{4D36E978-E325-11CE-BFC1-08002BE10318}'")
                    For Each objManagementObject As Management.ManagementObject In objManagementObjectSearcher.Get()

                        Dim strElement As String = CType(objManagementObject("Name"), String)
                        strElement = strElement.ToUpper
                        For Each strCOMPort In myPorts
                            ' Both sides are upper-cased, so the ending comparison ignores case.
                            If strElement.EndsWith(String.Format("({0})", strCOMPort.ToUpper)) Then
                                slCOMPortHandler.Add(strCOMPort, objManagementObject("PNPDeviceID").ToString)
                                Exit For
                            End If
                        Next
                    Next
                Catch ex As Management.ManagementException
                Catch ex2 As Exception
                End Try
                ' After an exception, the names already read are still returned, with the list
                ' filled only up to the failure; if GetPortNames itself failed, the empty array
                ' from the start is returned.
                Return myPorts
            Else
                Return SerialPort.GetPortNames()
            End If
        End Function

        ''' <summary>
        ''' Dictionary.Key: Kurzname, RS232, COMx; Dictionary.Value: Vollname, RS232, Halbduplex, RTS, DSR00000012345.
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function getSerialFriendlyNamesForSerialPortMethod() As Dictionary(Of String, String)
            ' Keys are port names as GetPortNames returns them; values are the upper-cased device
            ' names. A second device ending with the same "(COMn)" makes Add throw, and the catch
            ' returns whatever was collected before.
            Dim dic As New Dictionary(Of String, String)
            Try
                Dim myPorts As String() = SerialPort.GetPortNames() ' Get a list of serial port names.
                Dim objManagementObjectSearcher As New Management.ManagementObjectSearcher("Select * from Win32_PnPEntity Where ClassGuid='{4D36E978-E325-11CE-BFC1-08002BE10318}'")
                For Each objManagementObject As Management.ManagementObject In objManagementObjectSearcher.Get()

                    Dim strElement As String = CType(objManagementObject("Name"), String)
                    strElement = strElement.ToUpper
                    For Each strCOMPort In myPorts
                        If strElement.EndsWith(String.Format("({0})", strCOMPort.ToUpper)) Then
                            dic.Add(strCOMPort, strElement)
                        End If
                    Next

                Next
            Catch ex As Management.ManagementException
            Catch ex2 As Exception
            End Try

            Return dic
        End Function

        Public Shared Function getShortAppVersionString() As String
            Dim iPCMajorVersion As Integer = getPCMajorVersion()
            Dim iPCMinorVersion As Integer = getPCMinorVersion()
            Dim iPCBuildVersion As Integer = getPCBuildVersion()

            Return iPCMajorVersion & "." & iPCMinorVersion & "." & iPCBuildVersion
        End Function

        Public Shared Function getFullAppVersionString() As String
            ' Normalises the application version through clsConvert.getParsedVersion with 4 as its
            ' argument and formats it with four components.
            Return clsConvert.getParsedVersion(My.Application.Info.Version.ToString(), 4).ToString(4)
        End Function


        Public Shared Function getAppVersionString() As String
            Return String.Format("{0}.{1:0}.{2:0}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build, My.Application.Info.Version.Revision)
        End Function

        Public Shared Function getPCMajorVersion() As Integer
            Return My.Application.Info.Version.Major
        End Function

        Public Shared Function getPCMinorVersion() As Integer
            Return My.Application.Info.Version.Minor
        End Function

        Public Shared Function getPCBuildVersion() As Integer
            Return My.Application.Info.Version.Build
        End Function


        Public Shared Function getDateSeparator() As String
            ' The separators in these four functions come from the current culture, so they follow
            ' the regional settings; under de-DE the decimal separator is "," and the group
            ' separator is ".".
            Return Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator
        End Function

        Public Shared Function getTimeSeparator() As String
            Return Globalization.DateTimeFormatInfo.CurrentInfo.TimeSeparator
        End Function

        Public Shared Function getDecimalSeperator() As String
            Return Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        End Function

        Public Shared Function getGroupSeperator() As String
            Return Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator
        End Function

        Public Shared Function isStartedOnVistaOrHigher() As Boolean
            ' Only the major number is compared, so every minor release and build within that
            ' major passes the test.
            Return (Environment.OSVersion.Version.Major >= 6)
        End Function

        Public Shared Function isStartedOnWindows10OrHigher() As Boolean
            Return (Environment.OSVersion.Version.Major >= 10)
        End Function

        Public Shared Function isStartedOnWindows10() As Boolean
            ' A missing registry key or ProductName value throws, and nothing here catches it.
            ' Windows 11 still reports a Windows 10 product name, but a build of 22000 or higher.
            Using oKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
                ' Example: ProductName "Windows 10 Pro" with CurrentBuildNumber 19045 gives True;
                ' the same name with build 22631 gives False. CInt converts the string registry
                ' value to a number.
                Return oKey.GetValue("ProductName").ToString().StartsWith("Windows 10") AndAlso CInt(oKey.GetValue("CurrentBuildNumber")) < 22000
            End Using
        End Function

        Public Shared Function isAdmin() As Boolean
            Dim identity As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent
            Dim principal As New System.Security.Principal.WindowsPrincipal(identity)

            ' Checks membership in the built-in Administrators role for the current token; under
            ' UAC, a non-elevated process gets False even for an administrator account.
            Return principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)
        End Function

        Public Shared Function isAdminOrAppLocationWriteable() As Boolean
            ' True when the executable sits under a Program Files folder or the common desktop and
            ' the process is an administrator, or when its folder is writable regardless of
            ' rights. OrElse runs the writability test only when the first part is False.
            Return (isAssemblyInKnownAdminDirectory() AndAlso isAdmin()) OrElse isAssemblyDirectoryWriteable()
        End Function

        ''' <summary>
        ''' Despite the name, decides whether the current user may write data into the folder. It
        ''' scans the explicit and inherited access rules for ones naming the user's SID or a
        ''' group's SID that include WriteData. A matching Allow rule sets the result to True; a
        ''' matching Deny returns False at once, even if an Allow was seen earlier. A missing
        ''' folder, or no matching rule, yields False.
        ''' </summary>
        Public Shared Function IsDirectoryAdmin(ByVal path As String) As Boolean
            Dim dirInfo As New DirectoryInfo(path)

            If Not dirInfo.Exists Then
                Return False
            End If

            Dim indentety = Security.Principal.WindowsIdentity.GetCurrent()
            Dim winPrincipal As New Security.Principal.WindowsPrincipal(indentety)

            dirInfo.GetAccessControl().GetAccessRules(True, True, GetType(Security.Principal.SecurityIdentifier))
            Dim myRules As Security.AccessControl.AuthorizationRuleCollection = dirInfo.GetAccessControl().GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            ' Group lookup goes through a domain PrincipalContext, or the local machine context on a
            ' machine that is not in a domain.
            Dim userGroups = GetACLUserGroups(indentety)
            Dim accessAllowed As Boolean = False

            ' Each rule is tested against every group SID and then against the user's own SID;
            ' both branches apply the same WriteData and Deny test.
            For Each rule As Security.AccessControl.AuthorizationRule In myRules

                For Each g In userGroups
                    If rule.IdentityReference.Value.ToString.Equals(g.Sid.ToString, StringComparison.CurrentCultureIgnoreCase) Then
                        ' The cast holds because rules read from DirectoryInfo.GetAccessControl
                        ' are FileSystemAccessRule instances.
                        Dim folderRight As Security.AccessControl.FileSystemAccessRule = CType(rule, Security.AccessControl.FileSystemAccessRule)

                        ' For a directory, WriteData is the flag for creating files; rules
                        ' granting only other rights are skipped rather than counted as denials.
                        If (folderRight.FileSystemRights And Security.AccessControl.FileSystemRights.WriteData) > 0 Then

                            If folderRight.AccessControlType <> Security.AccessControl.AccessControlType.Deny Then
                                accessAllowed = True
                            Else
                                Return False
                            End If
                        End If
                    End If
                Next

                If rule.IdentityReference.Value.ToString.Equals(indentety.User.Value.ToString, StringComparison.CurrentCultureIgnoreCase) Then
                    Dim folderRight As Security.AccessControl.FileSystemAccessRule = CType(rule, Security.AccessControl.FileSystemAccessRule)

                    If (folderRight.FileSystemRights And Security.AccessControl.FileSystemRights.WriteData) > 0 Then

                        If folderRight.AccessControlType <> Security.AccessControl.AccessControlType.Deny Then
                            accessAllowed = True
                        Else
                            Return False
                        End If
                    End If
                End If
            Next

            Return accessAllowed
        End Function

        Public Shared Function GetACLUserGroups(identity As System.Security.Principal.WindowsIdentity) As List(Of GroupPrincipal)
            Return GetACLUserGroups(identity.Name)
        End Function

        Public Shared Function GetACLUserGroups(userName As String) As List(Of GroupPrincipal)
            Dim groups As New List(Of GroupPrincipal)

            Dim oContext As PrincipalContext
            Try
                ' The exception from the domain context is the only signal used to pick the local
                ' account store.
                oContext = New PrincipalContext(ContextType.Domain)
            Catch ex As PrincipalException
                oContext = New PrincipalContext(ContextType.Machine)
            End Try
            ' If the name is not found in the chosen store, FindByIdentity returns Nothing and an
            ' empty list comes back.
            Dim oPrincipal = UserPrincipal.FindByIdentity(oContext, userName)

            If oPrincipal IsNot Nothing Then

                ' GetAuthorizationGroups resolves security groups transitively, including nested
                ' memberships; only results that are GroupPrincipal are kept.
                Dim authorized As PrincipalSearchResult(Of Principal) = oPrincipal.GetAuthorizationGroups()

                For Each p In authorized
                    If TypeOf p Is GroupPrincipal Then
                        groups.Add(CType(p, GroupPrincipal))
                    End If
                Next
            End If

            Return groups
        End Function

        Public Shared Function isAssemblyInKnownAdminDirectory() As Boolean
            ' Tests the folder that contains the entry executable.
            Return isAssemblyInKnownAdminDirectory(Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location))
        End Function

        ''' <summary>
        ''' Runs a case-insensitive prefix test against Program Files (x86), Program Files and the
        ''' public desktop. Example: "c:\program files\Tool\bin" becomes "C:\PROGRAM
        ''' FILES\TOOL\BIN", which starts with "C:\PROGRAM FILES", so the result is True. Any
        ''' exception, such as an invalid path, also gives True.
        ''' </summary>
        Public Shared Function isAssemblyInKnownAdminDirectory(folderPath As String) As Boolean
            Try
                ' GetFullPath normalises both sides first, so "C:\Program Files\App\..\Other" is
                ' compared as "C:\Program Files\Other".
                If Path.GetFullPath(folderPath).ToUpperInvariant().StartsWith(Path.GetFullPath(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86)).ToUpperInvariant()) Then
                    Return True
                End If
                If Path.GetFullPath(folderPath).ToUpperInvariant().StartsWith(Path.GetFullPath(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)).ToUpperInvariant()) Then
                    Return True
                End If
                If Path.GetFullPath(folderPath).ToUpperInvariant().StartsWith(Path.GetFullPath(Environment.GetFolderPath(Environment.SpecialFolder.CommonDesktopDirectory)).ToUpperInvariant()) Then
                    Return True
                End If
            Catch ex As Exception
                Return True
            End Try

            Return False
        End Function

        Public Shared Function isAssemblyDirectoryWriteable() As Boolean
            ' The writability check itself is in DirectoryUtils.IsWritable; these three helpers
            ' differ only in the folder they pass: the entry executable's folder, a subfolder of
            ' it, or any given folder made absolute.
            Return DirectoryUtils.IsWritable(Path.GetFullPath(Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location)))
        End Function

        Public Shared Function isAssemblySubDirectoryWriteable(subDirName As String) As Boolean
            ' Path.Combine returns a rooted subDirName unchanged, so an absolute path here ignores
            ' the executable's folder.
            Return DirectoryUtils.IsWritable(Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location), subDirName))
        End Function

        Public Shared Function isDirectoryWriteable(folderPath As String) As Boolean
            Return DirectoryUtils.IsWritable(Path.GetFullPath(folderPath))
        End Function

        ' Returns the GUID of the entry assembly
        Public Shared ReadOnly Property getAssemblyGuid() As String
            Get
                ' Get all Guid attributes on this assembly
                Dim attributes() As Object = System.Reflection.Assembly.GetEntryAssembly.GetCustomAttributes(GetType(GuidAttribute), False)
                ' If there is no Guid attribute
                If attributes.Length = 0 Then
                    Return String.Empty
                Else
                    ' Select the first one
                    Return (CType(attributes(0), GuidAttribute)).Value
                End If
            End Get
        End Property


        ' Returns the title of the entry assembly
        Public Shared ReadOnly Property getAssemblyTitle() As String
            Get
                ' Get all Title attributes on this assembly
                Dim attributes() As Object = System.Reflection.Assembly.GetEntryAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyTitleAttribute), False)
                ' If there is at least one Title attribute
                If attributes.Length > 0 Then
                    ' Select the first one
                    Dim titleAttribute As System.Reflection.AssemblyTitleAttribute = CType(attributes(0), System.Reflection.AssemblyTitleAttribute)
                    ' If it is not an empty string, return it
                    If titleAttribute.Title <> "" Then
                        Return titleAttribute.Title
                    End If
                End If
                ' If there was no Title attribute, or if the Title attribute was the empty string, return the .exe name
                Return System.IO.Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetEntryAssembly.CodeBase)
            End Get
        End Property


        ''' <summary>
        ''' Returns the entry assembly, or, in a process without one, the assembly that called this
        ''' method. The result is cached on the first call, so later callers from other assemblies
        ''' get that same value.
        ''' </summary>
        Public Shared Function getParentAssembly() As System.Reflection.Assembly
            If _objParentAssembly Is Nothing Then
                If System.Reflection.Assembly.GetEntryAssembly Is Nothing Then
                    _objParentAssembly = System.Reflection.Assembly.GetCallingAssembly()
                Else
                    _objParentAssembly = System.Reflection.Assembly.GetEntryAssembly()
                End If
            End If
            Return _objParentAssembly
        End Function


        Public Shared Function getPCName() As String
            Try
                Return System.Environment.MachineName
            Catch ex As Exception
                Return ""
            End Try
        End Function

        Public Shared Function getMachineIdentity() As String
            Try
                ' Joins the logon domain with the computer name, e.g. "CORP\PC01"; on a machine
                ' outside a domain, UserDomainName usually equals the computer name.
                Return System.Environment.UserDomainName & "\" & System.Environment.MachineName
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Diese Funktion versucht erst einen eindeutige Windows Identität abzurufen, sollte dies nicht gelingen, wird eine Umgebungsidentität versucht.
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function getUserIdentity() As String
            Dim strIdent As String = getCurrentWindowsIdentity()
            If strIdent = "" Then
                strIdent = getCurrentEnvironmentIdentity()
            End If
            Return strIdent
        End Function

        Public Shared Function is64BitOS() As Boolean
            Return getOSBits() = 64
        End Function

        Public Shared Function getOSBits() As Integer
            Dim iRet As Integer = -1
            Try
                ' Reads AddressWidth of the processor instance 'cpu0', which reports the operating
                ' system's width (32 or 64), not the CPU's capability. The result is that value or
                ' -2 on failure, and is64BitOS treats -2 as not 64-bit.
                Dim objMos As New Management.ManagementObject("root\CIMV2:Win32_Processor='cpu0'")
                iRet = CType(objMos("AddressWidth"), Integer)
            Catch ex As Exception
                iRet = -2
            End Try

            Return iRet
        End Function

        Public Shared Function getUptime(ByVal bShort As Boolean) As String
            Dim strRet As String = String.Empty
            Try
                ' Read once from the 64-bit count, which does not wrap after 24.9 days.
                Dim lTicks As Long = CLng(GetTickCount64())
                ' bShort selects "1d 2h 3m 4s" style over "1 days 2 hours 3 minutes 4 seconds";
                ' any exception leaves the string empty.
                If bShort Then
                    ' Example: 93,784,000 ms gives 1.0855 days, rounded to 1; 26.05 hours mod 24
                    ' gives 2; 1563.07 minutes mod 60 gives 3; 93,784 seconds mod 60 gives 4.
                    strRet &= Math.Round(lTicks / 86400000) & "d "
                    strRet &= Math.Round((lTicks / 3600000) Mod 24) & "h "
                    strRet &= Math.Round((lTicks / 60000) Mod 60) & "m "
                    strRet &= Math.Round((lTicks / 1000) Mod 60) & "s"
                Else
                    strRet &= Math.Round(lTicks / 86400000) & " days "
                    strRet &= Math.Round((lTicks / 3600000) Mod 24) & " hours "
                    strRet &= Math.Round((lTicks / 60000) Mod 60) & " minutes "
                    strRet &= Math.Round((lTicks / 1000) Mod 60) & " seconds"
                End If
            Catch ex As Exception

            End Try
            Return strRet
        End Function

        Public Shared Function GetUpTimePerformanceCounter() As TimeSpan
            Try
                ' For this counter the first NextValue yields no usable sample, so it is read
                ' twice and the second value, in seconds, is used. On failure, Return Nothing
                ' gives TimeSpan.Zero.
                Using counter As New Diagnostics.PerformanceCounter("System", "System Up Time")
                    counter.NextValue()
                    Return TimeSpan.FromSeconds(CType(counter.NextValue(), Double))
                End Using
            Catch ex As Exception

            End Try
            Return Nothing
        End Function

        Public Shared Function getUpTimeApi() As TimeSpan
            ' The ULong milliseconds are widened to Double for FromMilliseconds.
            Return TimeSpan.FromMilliseconds(GetTickCount64())
        End Function

        Public Shared Function getUptime() As TimeSpan
            Dim bootTime As DateTime = getBootTime()
            ' Both times are converted to UTC before subtracting, so a daylight-saving change
            ' since boot does not shift the result by an hour. If getBootTime returns
            ' DateTime.MinValue, the result spans the time since year 1.
            Return (DateTime.Now.ToUniversalTime() - bootTime.ToUniversalTime())
        End Function

        Public Shared Function getBootTime() As DateTime
            ' Primary='true' limits the query to the primary OS instance. The first row's
            ' LastBootUpTime, a DMTF date string, is converted to a local DateTime; a query with
            ' no rows returns MinValue.
            Dim query As New Management.SelectQuery("SELECT LastBootUpTime FROM Win32_OperatingSystem WHERE Primary='true'")
            Dim searcher As New Management.ManagementObjectSearcher(query)
            For Each mo As Management.ManagementObject In searcher.Get()
                Return Management.ManagementDateTimeConverter.ToDateTime(mo.Properties("LastBootUpTime").Value.ToString())
            Next
            Return DateTime.MinValue
        End Function

        Public Shared Function getCurrentDomain() As String
            Try
                Return System.Environment.UserDomainName
            Catch ex As Exception
                Return ""
            End Try
        End Function

        Public Shared Function getCurrentWindowsIdentity() As String
            Try
                Return System.Security.Principal.WindowsIdentity.GetCurrent.Name
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Diese Funktion ist dafür geeignet für eine anonymisierte Ausgabe zu verwenden, sie erzeugt aus dem übergebenen String einen kurzen Hash, um eine Rückbildung vom Hash auf den Originalwert unmöglich zu machen.
        ''' </summary>
        ''' <param name="input"></param>
        ''' <param name="length"></param>
        ''' <returns></returns>
        Public Shared Function GenerateShortHash(input As String, Optional length As Integer = 2) As String
            ' The result is deterministic and case-sensitive: the same UTF-8 text always yields
            ' the same hex string, so anonymised values stay comparable across runs.
            Using md5Hash As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
                ' Konvertiere den Benutzernamen in ein Byte-Array
                Dim inputBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(input)
                ' Berechnen Sie den Hash des Benutzernamens
                Dim hashBytes As Byte() = md5Hash.ComputeHash(inputBytes)

                ' Falls die Länge angepasst werden muss, nehmen wir den Anfang des Hashs
                If length <= 0 OrElse length > hashBytes.Length Then
                    ' Falls der Wert ungültig ist, setzen wir auf 2 Zeichen
                    length = 2
                End If

                ' Erzeugen Sie den Hash als String, aber nur die ersten `length` Bytes
                Dim hashString As New Text.StringBuilder()
                ' length counts bytes, and each byte becomes two uppercase hex digits. The default
                ' 2 gives four characters, the maximum 16 gives the full 32-digit MD5 hash, and 0,
                ' negative or larger values produce four characters.
                For i As Integer = 0 To length - 1
                    hashString.Append(hashBytes(i).ToString("X2")) ' Hex-Format
                Next

                ' Rückgabe des anonymisierten Benutzernamens
                Return hashString.ToString()
            End Using
        End Function


        ''' <summary>
        ''' Builds a short readable prefix and appends GenerateShortHash of the full input.
        ''' "john.smith" matches the first alternative, giving "jo" and "sm"; "administrator" has no
        ''' dot, so the second gives "ad" and "or". Input of four characters or fewer keeps the
        ''' whole input as the prefix, and a regex exception makes it "_".
        ''' </summary>
        Public Shared Function getPseudoAnonymous(input As String) As String
            Dim startSegment As String = input
            Try
                ' \w matches only letters, digits and underscore, so input whose first two
                ' characters are anything else matches neither alternative and is kept whole as
                ' the prefix.
                Dim pattern As String = "^(\w{2})(?:.*?\.)(\w{2})|^(\w{2}).*(\w{2})$"
                Dim match As Match = Regex.Match(input, pattern)

                If input.Length > 4 AndAlso match.Success Then
                    If match.Groups(2).Success Then
                        ' Eingabe mit Punkt: ersten 2 Zeichen und 2 Zeichen nach dem Punkt
                        startSegment = match.Groups(1).Value & match.Groups(2).Value
                    Else
                        ' sonst: ersten 2 und letzten 2 Zeichen
                        startSegment = match.Groups(3).Value & match.Groups(4).Value
                    End If
                End If
            Catch ex As Exception
                startSegment = "_"
            End Try

            ' The hash is taken from the original input, so two inputs with the same prefix
            ' usually still differ in the four trailing hex digits.
            input = startSegment & GenerateShortHash(input)
            Return input
        End Function

        Public Shared Function getCurrentEnvironmentUserName() As String
            Try
                Return System.Environment.UserName
            Catch ex As Exception
                Return ""
            End Try
        End Function

        Public Shared Function getCurrentEnvironmentIdentity() As String
            Try
                Return System.Environment.UserDomainName & "\" & System.Environment.UserName
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Derives a build timestamp from an auto-incremented version: Build counts days after the
        ''' base date in the code, and Revision counts half the seconds since midnight. Example:
        ''' Revision 21600 adds 43,200 seconds, i.e. 12:00. bForceFileDate, a derived date in the
        ''' future, a Build below 730 or a Revision of 0 switch to the file's last write time
        ''' instead.
        ''' </summary>
        Public Shared Function getAssemblyBuildDate(oAssembly As System.Reflection.Assembly, Optional bForceFileDate As Boolean = False) As DateTime
            Dim version As System.Version = oAssembly.GetName.Version
            Dim dte As DateTime
            If bForceFileDate Then
                dte = getAssemblyFileTime(oAssembly)
            Else
                dte = CDate("01/01/2000")
                dte = dte.AddDays(version.Build)
                dte = dte.AddSeconds(version.Revision * 2)
                ' One hour is added whenever the current moment is in daylight-saving time, judged
                ' by now rather than by the derived build date.
                If TimeZone.IsDaylightSavingTime(DateTime.Now, TimeZone.CurrentTimeZone.GetDaylightChanges(DateTime.Now.Year)) Then
                    dte = dte.AddHours(1)
                End If
                ' Or evaluates all three tests; none has side effects, so the outcome equals
                ' OrElse.
                If dte > DateTime.Now Or version.Build < 730 Or version.Revision = 0 Then ' Datum liegt in der Zukunft, Build kleiner als 730 oder Revision 0
                    dte = getAssemblyFileTime(oAssembly)
                End If
            End If
            Return dte
        End Function

        ''' <summary>
        ''' Versucht die Einstiegsassembly herauszufinden. 
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function getEntryAssembly() As System.Reflection.Assembly
            ' Makes the same choice as getParentAssembly but without caching; GetCallingAssembly
            ' here names the assembly that called getEntryAssembly.
            If System.Reflection.Assembly.GetEntryAssembly Is Nothing Then
                Return System.Reflection.Assembly.GetCallingAssembly()
            End If
            Return System.Reflection.Assembly.GetEntryAssembly()
        End Function

        Public Shared Function getAssemblyFileTime(ByVal objAssembly As System.Reflection.Assembly) As DateTime
            Try
                ' An assembly with an empty Location, such as one loaded from bytes, makes
                ' GetLastWriteTime throw, so DateTime.MaxValue is returned.
                Return System.IO.File.GetLastWriteTime(objAssembly.Location)
            Catch ex As Exception
                Return DateTime.MaxValue
            End Try
        End Function


        Private Function getMyNamespace() As String
            ' Me.GetType is clsSysInfo or a derived type, so the result is that runtime type's
            ' namespace.
            Return clsSysInfo.getNamespace(Me.GetType)
        End Function

        Public Shared Function getNamespace(ByVal oType As System.Type) As String
            Return oType.Namespace
        End Function

        Public Shared Function getExecutingAssemblyNamespace(ByVal bFullNamespace As Boolean) As String
            Dim strMyNamespace As String = ""
            ' Takes the namespace of the type holding this assembly's entry point; under the
            ' Visual Basic application framework that type lives in a "<root>.My" namespace.
            ' Example: "Tools.My" gives "Tools" when bFullNamespace is False; a namespace not
            ' ending in ".My" gives "" in that case.
            Dim strFullNamespace As String = System.Reflection.Assembly.GetExecutingAssembly().EntryPoint.ReflectedType.Namespace
            Dim strMyNamespaceString As String = ".My"
            If strFullNamespace.EndsWith(strMyNamespaceString) Then
                strMyNamespace = strFullNamespace.Substring(0, strFullNamespace.LastIndexOf(strMyNamespaceString))
            End If
            If bFullNamespace Then
                Return strFullNamespace
            Else
                Return strMyNamespace
            End If
        End Function

        Public Shared Function getCurrentIP() As String
            Try
                Return System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName).AddressList(0).ToString
            Catch ex As Exception
                Return "127.0.0.1"
            End Try
        End Function

        ' Application.StartupPath auf VS 2008
        Public Shared Function getStartupPath(ByVal bSlash As Boolean) As String
            If bSlash Then
                ' bSlash appends one backslash, turning "C:\App" into "C:\App\".
                Return System.Windows.Forms.Application.StartupPath & "\"
            Else
                Return System.Windows.Forms.Application.StartupPath
            End If
        End Function

        Public Shared Function getApplicationPath(Optional bDot As Boolean = True) As String
            Dim strDot As String = ""
            If bDot Then
                strDot = "."
            End If
            If getParentAssembly.CodeBase.StartsWith("http://") Then
                Return "c:\" & Regex.Replace(getParentAssembly.CodeBase, "[\/\\\:\*\?\""\<\>\|]", "_") & strDot
            Else
                Return System.AppDomain.CurrentDomain().BaseDirectory & System.AppDomain.CurrentDomain().FriendlyName & strDot
            End If
        End Function


        Private Function getAssemblyBuildDate() As DateTime
            ' Unlike the Shared getAssemblyBuildDate, this always reads the file time of the
            ' executing assembly, the one that contains clsSysInfo.
            Return My.Computer.FileSystem.GetFileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).LastWriteTime
        End Function


        Public Function getMimeTypeInfo(ByVal aFile As String) As String
            Dim oKey As Microsoft.Win32.RegistryKey = Nothing
            Try
                ' The extension's "Content Type" value is preferred. If reading it fails,
                ' PerceivedType is tried instead. An extension unknown to the registry gives Nothing.
                oKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(System.IO.Path.GetExtension(aFile))
                ' GetExtension keeps the leading dot, e.g. ".pdf", which is how extension subkeys
                ' are named under HKEY_CLASSES_ROOT; the value is lower-cased.
                Return oKey.GetValue("Content Type").ToString().ToLower
            Catch
                Return oKey?.GetValue("PerceivedType")?.ToString().ToLower
            End Try
        End Function

        Private Shared Sub getAllCultureInfo()
            Dim cultureInfo As Globalization.CultureInfo
            For Each cultureInfo In Globalization.CultureInfo.GetCultures(Globalization.CultureTypes.SpecificCultures)
            Next cultureInfo
        End Sub

        ''' <summary>
        ''' Stores a string into clipboard
        ''' </summary>
        ''' <param name="strText">Text to store in clipboard</param>
        ''' <returns>
        ''' <c>TRUE</c> if text can stored successfully, 
        ''' <c>FALSE</c> if text cannot be stored successfully or access to clipboard failed.
        ''' </returns>
        Public Shared Function storeTextToClipboard(ByVal strText As String) As Boolean
            Try
                ' Clipboard access needs an STA thread and can fail while another process holds
                ' the clipboard; both show up as exceptions and are mapped to False.
                System.Windows.Forms.Clipboard.SetDataObject(strText)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads a text from clipboard
        ''' </summary>
        ''' <returns>Text of clipboard or empty string if no text is stored or if clipboards data cannot be accessed.</returns>
        Public Shared Function readTextFromClipboard() As String
            Dim clipboardObject As System.Windows.Forms.IDataObject = Nothing
            Try
                ' If the clipboard cannot be opened, clipboardObject stays Nothing, and the test
                ' below turns that into "".
                clipboardObject = System.Windows.Forms.Clipboard.GetDataObject()
            Catch ex As Exception
            End Try
            If Not (clipboardObject Is Nothing) AndAlso (clipboardObject.GetDataPresent(System.Windows.Forms.DataFormats.Text)) Then
                Return CType(clipboardObject.GetData(System.Windows.Forms.DataFormats.Text), String)
            Else
                Return ""
            End If
        End Function
    End Class

End Namespace
