' Collects unrelated Windows helpers in one module: a seconds clock, Active Directory sign-in
' checks and listings, event log reads, performance counters, services, WMI disk space, local
' drives and ping. The nested classes share no state; the helpers in clsEvents and clsWMI are
' instance methods, the rest are Shared. Several lookups scan a list with a case-insensitive name
' match and throw a plain Exception with an Italian message when nothing matches. A machine name
' of "." stands for the local computer in the event-log, counter, service and WMI helpers.
Imports System.IO
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Management
Imports System.Net.NetworkInformation
Imports System.Security.Principal
Imports System.ServiceProcess

Public Module ndSystem
    Public Declare Function QueryPerformanceCounter Lib "Kernel32" (ByRef X As Long) As Short
    Public Declare Function QueryPerformanceFrequency Lib "Kernel32" (ByRef X As Long) As Short

    ''' <summary>
    ''' Divides the Stopwatch timestamp by ticks per second, so a timestamp of 25,000,000 at a
    ''' frequency of 10,000,000 gives 2.5; the origin is arbitrary, so only the difference between
    ''' two calls means anything.
    ''' </summary>
    Function ndCurrentSecond() As Decimal
        Dim counterQp As Long
        Dim counterQf As Long

        counterQp = Stopwatch.GetTimestamp
        counterQf = Stopwatch.Frequency
        ' The division is done in Double before the conversion, so the Decimal is only as precise
        ' as a Double.
        Return CType(counterQp / counterQf, Decimal)
    End Function

    ''' <summary>
    ''' Picks the display language of the localized performance counter names; only italiano is
    ''' handled by ndGetCounter_HardDiskFreeSpacePerc.
    ''' </summary>
    Public Enum enLanguage
        italiano = 1
        inglese = 2
    End Enum
    Public Enum enDomainType
        user = 1
        computer = 2
    End Enum

    Public Class clsSystem
        Public Class clsActiveDirectory
            ''' <summary>
            ''' Arguments for LogonUser: the default logon provider and the network logon type.
            ''' </summary>
            Private Const LOGON32_PROVIDER_DEFAULT As Integer = 0
            Private Const LOGON32_LOGON_NETWORK As Integer = 3

            Private Declare Auto Function LogonUser Lib "advapi32.dll" (ByVal lpszUsername As String,
                                                                       ByVal lpszDomain As String,
                                                                       ByVal lpszPassword As String,
                                                                       ByVal dwLogonType As Integer,
                                                                       ByVal dwLogonProvider As Integer,
                                                                       ByRef phToken As IntPtr) As Boolean
            ''' <summary>
            ''' Releases the token handle that a successful LogonUser returns.
            ''' </summary>
            Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As IntPtr) As Long

            Public Shared Function ndGetAccount(sid As SecurityIdentifier) As NTAccount
                ' Translate throws IdentityNotMappedException when the SID cannot be mapped to an
                ' account name.
                Return sid.Translate(GetType(NTAccount))
            End Function

            ''' <summary>
            ''' verifica se in un dominio esiste un utente con lo username e pwd indicati
            ''' NO in caso di computer, generici o non appartenenti ad un dominio (stand-alone)
            ''' </summary>
            ''' <param name="userName">nome dell'utente di cui verificare esistenza e validità password</param>
            ''' <param name="domain">nome del dominio</param>
            ''' <param name="pwd">password dell'utente</param>
            ''' <returns>true se utente esiste e pwd corretta; false altrimenti</returns>
            ''' <remarks>
            ''' verifica senza oggetto path LDAP  (ldap://DOMINIO/OPERATIONAL_ATTRIBUTE_VALUES)
            ''' </remarks>
            Public Overloads Shared Function ndCheckWindowsUser(userName As String,
                                                                domain As String,
                                                                pwd As String) As Boolean
                Dim usrToken As IntPtr
                Const LOGIN_METHODO_1 = 1

                ' LOGIN_METHODO_1 is the nonzero constant 1, so this branch is always taken and
                ' every call goes through LogonUser.
                If LOGIN_METHODO_1 Then
                    usrToken = IntPtr.Zero

                    ' Only the success of the logon matters, so the token is closed at once; False
                    ' does not tell a wrong password apart from an unknown or locked account.
                    If LogonUser(userName, domain, pwd, LOGON32_LOGON_NETWORK, LOGON32_PROVIDER_DEFAULT, usrToken) Then
                        CloseHandle(usrToken)
                        Return True
                    Else
                        Return False
                    End If
                End If
            End Function

            ''' <summary>
            ''' verifica se in un dominio esiste un utente con lo username e pwd indicati e con oggetto path LDAP
            ''' valido su computer, generici e NON appartenenti ad un dominio (workgroup)
            ''' </summary>
            ''' <param name="path">LDAP://DominioName/OraganizationalUnit</param>
            ''' <returns>true se utente esiste e pwd corretta; false altrimenti</returns>
            Public Overloads Shared Function ndCheckWindowsUser(userName As String,
                                                                domain As String,
                                                                pwd As String,
                                                                path As String) As Boolean
                Dim objDSE As DirectoryEntry
                Dim userAndDomain As String

                userAndDomain = domain & "\" & userName
                ' Creating a DirectoryEntry does not contact the server; reading NativeObject
                ' forces the bind with these credentials, any failure becomes False, and Finally
                ' disposes the entry in both cases.
                objDSE = New DirectoryEntry(path, userAndDomain, pwd)
                Try
                    Dim objObj As Object = objDSE.NativeObject
                    Return True
                Catch ex As System.Exception
                    Return False
                Finally
                    objDSE.Dispose()
                End Try
            End Function

            Public Shared Function ndGetComputerList(domainName As String) As SearchResultCollection
                Dim entry As DirectoryEntry
                Dim search As DirectorySearcher
                Dim collection As SearchResultCollection

                ' Searches the whole domain from its root; the caller receives the
                ' SearchResultCollection and has to dispose it.
                entry = New DirectoryEntry(String.Concat("LDAP://", domainName))
                search = New DirectorySearcher(entry)
                search.Filter = "(objectClass=computer)"
                collection = search.FindAll

                Return collection
            End Function
            Public Shared Function ndGetComputerNameList(domainName As String) As List(Of String)
                Dim entry As DirectoryEntry
                Dim search As DirectorySearcher
                Dim collection As SearchResultCollection
                Dim list As New List(Of String)

                entry = New DirectoryEntry(String.Concat("LDAP://", domainName))
                Try
                    search = New DirectorySearcher(entry)
                    search.Filter = "(objectClass=computer)"
                    collection = search.FindAll
                    For i = 0 To collection.Count - 1
                        ' Takes the first value of each result's "name" attribute, in the order
                        ' the search returns.
                        list.Add(collection(i).Properties("name")(0))
                    Next
                Finally
                    ' The Nothing checks cover a throw from the DirectorySearcher constructor or
                    ' from FindAll before these variables are assigned.
                    If collection IsNot Nothing Then collection.Dispose()
                    If search IsNot Nothing Then search.Dispose()
                    entry.Dispose()
                End Try

                Return list
            End Function
            Public Shared Function ndGetUserNameList(domainName As String) As List(Of String)
                Dim entry As DirectoryEntry
                Dim search As DirectorySearcher
                Dim collection As SearchResultCollection
                Dim list As New List(Of String)

                entry = New DirectoryEntry(String.Concat("LDAP://", domainName))
                Try
                    search = New DirectorySearcher(entry)
                    ' In Active Directory, computer objects also carry objectClass user, so this
                    ' filter can return computer names as well.
                    search.Filter = "(objectClass=user)"
                    collection = search.FindAll
                    For i = 0 To collection.Count - 1
                        list.Add(collection(i).Properties("name")(0))
                    Next
                Finally
                    If collection IsNot Nothing Then collection.Dispose()
                    If search IsNot Nothing Then search.Dispose()
                    entry.Dispose()
                End Try

                Return list
            End Function

            Public Shared Function ndGetDomain(en As enDomainType) As Domain
                ' computer gives the domain the local machine is joined to, user gives the domain
                ' of the current user context, and any other value throws a plain Exception.
                If en = enDomainType.computer Then
                    Return Domain.GetComputerDomain
                ElseIf en = enDomainType.user Then
                    Return Domain.GetCurrentDomain
                Else
                    Throw New Exception
                End If
            End Function
            Public Shared Function ndGetDomain(context As DirectoryContext) As Domain
                Return Domain.GetDomain(context)
            End Function

            Public Shared Function ndGetSid(domain As Domain) As SecurityIdentifier
                Dim o As Object
                Dim ret As SecurityIdentifier

                ' A Nothing domain returns Nothing; otherwise objectSid holds the SID as a byte
                ' array, read from offset 0.
                If IsNothing(domain) Then Return Nothing
                o = domain.GetDirectoryEntry.Properties("objectSid").Value
                ret = New SecurityIdentifier(o, 0)

                Return ret
            End Function
            Public Shared Function ndGetSid(userOrGroup As String) As SecurityIdentifier
                Dim ac As New NTAccount(userOrGroup)
                ' Accepts "DOMAIN\name" or a bare name and throws IdentityNotMappedException when
                ' no account matches.
                Return ac.Translate(GetType(SecurityIdentifier))
            End Function
        End Class

        Public Class clsEvents
            Public Function ndGetEventLogs(Optional machineName As String = ".") As EventLog()
                ' "." calls the overload without a machine name, which reads the local computer.
                If machineName = "." Then
                    Return EventLog.GetEventLogs()
                Else
                    Return EventLog.GetEventLogs(machineName)
                End If
            End Function

            Public Function ndGetEvents(eventLog As EventLog) As EventLogEntryCollection
                Return eventLog.Entries
            End Function
            Public Function ndGetEvents(eventLogName As String,
                                        Optional machineName As String = ".") As EventLogEntryCollection
                Dim arrEvLog() As EventLog
                Dim evLogName As EventLog

                arrEvLog = ndGetEventLogs(machineName)
                For Each evLogName In arrEvLog
                    ' The log name is compared ignoring case, so "application" finds
                    ' "Application"; the first match wins and no match throws.
                    If evLogName.Log.Equals(eventLogName, StringComparison.OrdinalIgnoreCase) Then
                        Return evLogName.Entries
                    End If
                Next
                Throw New Exception("Nome del log degli eventi " & eventLogName & " non trovato")
            End Function

            Public Function ndGetEvents(evLog As EventLogEntryCollection,
                                        Optional fltEntryType As EventLogEntryType = -1,
                                        Optional fltTimeWritten As DateTime = #1/1/1000#) As List(Of EventLogEntry)
                Dim evlRet As New List(Of EventLogEntry)

                ' Walks from the highest index down, so the result usually lists the newest
                ' entries first.
                For i = evLog.Count - 1 To 0 Step -1
                    ' Only entries written strictly after fltTimeWritten are kept; the default
                    ' date keeps them all, and a limit of 10:00 against entries from 9:00, 10:00
                    ' and 11:00 keeps only the 11:00 one.
                    If evLog(i).TimeWritten <= fltTimeWritten Then Continue For
                    ' An fltEntryType of -1 turns off the type filter; any other value keeps only
                    ' entries of exactly that type.
                    If fltEntryType <> -1 AndAlso
                        evLog(i).EntryType <> fltEntryType Then Continue For

                    evlRet.Add(evLog(i))
                Next
                Return evlRet
            End Function
        End Class

        Public Class clsMonitor
            ''' <summary>
            ''' Legge tutti gli oggetti del monitor
            ''' </summary>
            ''' <param name="machineName">se non indicato prende tutti quelli del computer dove è eseguita l'istruzione 
            ''' questo include anche servizi disattivati e fermi</param>
            Public Shared Function ndGetCategories(Optional machineName As String = ".") As PerformanceCounterCategory()
                ' Same "." rule as for event logs: no machine name means the local computer.
                If machineName = "." Then
                    Return PerformanceCounterCategory.GetCategories()
                Else
                    Return PerformanceCounterCategory.GetCategories(machineName)
                End If
            End Function

            Public Shared Function ndGetCounters(categories() As PerformanceCounterCategory, category As String) As PerformanceCounter()
                For Each cat In categories
                    ' The first category whose name matches ignoring case wins; its counters are
                    ' read then, and no match throws.
                    If cat.CategoryName.Equals(category, StringComparison.OrdinalIgnoreCase) Then
                        Return cat.GetCounters()
                    End If
                Next
                Throw New Exception("Category " & category & " non trovata nell'elenco")
            End Function

            Public Shared Function ndGetCounter(categoria As String,
                                                contatore As String,
                                                istanza As String,
                                                computer As String) As Single
                Dim perform As PerformanceCounter

                perform = New PerformanceCounter(categoria, contatore, istanza, computer)
                ' A fresh counter returns one sample, and for counters computed from two samples
                ' the first NextValue is 0.
                Return perform.NextValue
            End Function
            Public Shared Function ndGetCounter_HardDiskFreeSpacePerc(computer As String, disco As String, lingua As enLanguage) As Single
                Select Case lingua
                    Case enLanguage.italiano
                        ' Counter names are localized, so these are the Italian names of the
                        ' logical-disk free-space counter; disco is the instance name, such as
                        ' "C:".
                        Return ndGetCounter("Disco Logico",
                                            "% Spazio disponibile",
                                            disco,
                                            computer)
                    Case Else
                        ' Every language other than italiano ends here.
                        Throw New Exception("getHardDiskFreeSpacePerc non implementata per la lingua indicata")
                End Select
            End Function
        End Class

        Public Class clsServices
            Public Shared Function ndGetServices(Optional machineName As String = ".") As ServiceController()
                ' ServiceController treats "." as the local computer.
                Return ServiceController.GetServices(machineName)
            End Function
            Public Shared Function ndGetService(name As String,
                                                Optional machineName As String = ".") As ServiceController
                Return ndGetService(name,
                                    ndGetServices(machineName))
            End Function
            Public Shared Function ndGetService(name As String,
                                                lstService() As ServiceController) As ServiceController
                For Each srv In lstService
                    ' Compares ServiceName, the short name, not DisplayName, ignoring case.
                    If srv.ServiceName.Equals(name, StringComparison.OrdinalIgnoreCase) Then
                        Return srv
                    End If
                Next
                Throw New Exception("Servizio con nome " & name & " non trovato")
            End Function
        End Class

        Public Class clsWMI
            ''' <summary>
            ''' nome disco https://msdn.microsoft.com/it-it/library/aa394173(v=vs.85).aspx
            ''' </summary>
            Public Function ndGet_HardDiskFreeSpace(computer As String,
                                                    disco As String) As ULong
                Dim searchCapDisco As ManagementObjectSearcher
                Dim searchMgmtScp As ManagementScope
                Dim searchObjQry As ObjectQuery
                ' Escapes the WQL string literal: each backslash is doubled and each single quote
                ' gets a backslash, so "C:" passes unchanged and Nothing becomes "".
                Dim discoWql As String = If(disco, "").Replace("\", "\\").Replace("'", "\'")

                ' "." uses the default local namespace; another name builds the scope
                ' \\computer\root\cimv2, which connects with the current credentials.
                If computer = "." Then
                    searchCapDisco = New ManagementObjectSearcher("select * from Win32_LogicalDisk where Caption='" & discoWql & "'")
                Else
                    searchMgmtScp = New ManagementScope("\\" & computer & "\" & "root\cimv2")
                    searchObjQry = New ObjectQuery("select * from Win32_LogicalDisk where Caption='" & discoWql & "'")
                    searchCapDisco = New ManagementObjectSearcher(searchMgmtScp, searchObjQry)
                End If

                Try
                    Using risultatiDisco As ManagementObjectCollection = searchCapDisco.Get
                        For Each objManagDisco As ManagementBaseObject In risultatiDisco
                            ' Returns the FreeSpace in bytes of the first matching disk; WMI
                            ' property names ignore case, so "freeSpace" finds FreeSpace.
                            Return CULng(objManagDisco("freeSpace"))
                        Next
                    End Using
                Finally
                    ' Runs whether the loop returned or the query threw; the Using block has
                    ' already released the result collection.
                    searchCapDisco.Dispose()
                End Try

                ' Reached only when the query returned no disk with that caption.
                Throw New Exception("Lettura spazio libero sul disco " & disco & " appartenente al computer " & computer & " non riuscita; disco non trovato")
            End Function
        End Class

        Public Class clsMyComputer
            Public Shared Function ndGetDriveInfo(nome As String) As DriveInfo
                For Each drv In My.Computer.FileSystem.Drives
                    ' DriveInfo.Name ends with a backslash, so "C:\" matches while "C:" does not.
                    If drv.Name.Equals(nome, StringComparison.OrdinalIgnoreCase) Then
                        Return drv
                    End If
                Next

                Throw New Exception("Drive " & nome & " non trovato tra i drive del computer locale")
            End Function
        End Class

        Public Class clsNetwork
            ''' <summary>
            ''' controlla lo stato di un computer sulla rete
            ''' </summary>
            ''' <see cref="https://support.microsoft.com/it-it/kb/811851"/>
            Public Shared Function ndPing(host As String,
                                           Optional timeOut As Integer = -1,
                                           Optional buffer As Byte() = Nothing) As Boolean
                Dim ris As Boolean = False
                Dim pngSender As Ping = New Ping()
                Dim pngReply As PingReply

                Try
                    ' The overload is picked by the optional arguments: neither given uses the
                    ' default Ping timeout; a buffer passes timeOut unchanged, so callers giving a
                    ' buffer must also give a non-negative timeout.
                    If timeOut = -1 AndAlso IsNothing(buffer) Then
                        pngReply = pngSender.Send(host)
                    ElseIf IsNothing(buffer) Then
                        pngReply = pngSender.Send(host, timeOut)
                    Else
                        pngReply = pngSender.Send(host, timeOut, buffer)
                    End If
                    If pngReply.Status = IPStatus.Success Then ris = True
                Catch ex As Exception
                Finally
                    pngSender.Dispose()
                End Try
                Return ris
            End Function
        End Class
    End Class
End Module
