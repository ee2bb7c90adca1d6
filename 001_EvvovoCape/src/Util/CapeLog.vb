' Exposes one shared log4net repository, named "Evvovo.Cape", through shared members that hand out
' loggers, change logger levels at runtime and forward application and session events to
' AppLoggers. Every logger lookup goes through LogRepository, which calls InitLogging. On first
' use, InitLogging creates the repository and configures it from a ".config" file next to the
' executing assembly, or falls back to basic configuration, and registers the "CAPE" alias.
' ForceLoggerRepository can replace the repository later and re-points the cached _rootLog and
' _log loggers to it. Whether the database calls run depends on the setting
' DisableApplicationStartLogging.
Imports Evvovo.Cape.Configuration
Imports Evvovo.Cape.Environment
Imports log4net
Imports log4net.Config
Imports log4net.Core
Imports log4net.Repository
Imports System.IO
Imports System.Reflection

Namespace Util

''' <summary>
''' Static front end to the log4net repository "Evvovo.Cape". The repository is created and
''' configured on first use through InitLogging.
''' </summary>
Public NotInheritable Class CapeLog

    ''' <summary>
    ''' The private constructor prevents instances, since every member is shared.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    Private Const _loggingExecutableName As String = "CapeLogging.exe"
    ''' <summary>
    ''' This name is registered as an alias of the configured repository, so the repository can also
    ''' be looked up by it through the log4net repository selector.
    ''' </summary>
    Public Const RepositoryAlias As String = "CAPE"
    Private Const _logConfigurationFileName As String = "Evvovo.Cape.log4net"
    ''' <summary>
    ''' This name is passed to LogManager.CreateRepository when no repository has been set yet.
    ''' </summary>
    Private Const _logRepositoryName As String = "Evvovo.Cape"
    ''' <summary>
    ''' The logger returned by RootLog has this name, which is the same string as the repository
    ''' name.
    ''' </summary>
    Private Const _rootLogName As String = "Evvovo.Cape"
    ''' <summary>
    ''' This is the key of the log4net global context property that holds the entry assembly name,
    ''' or the process file name without extension, so configured layouts can print it.
    ''' </summary>
    Private Const _executedFileNameGlobalPropertyName As String = "ExecutableName"
    ''' <summary>
    ''' The active repository. It stays Nothing until InitLogging runs, and ForceLoggerRepository
    ''' replaces it.
    ''' </summary>
    Private Shared _logRepository As ILoggerRepository
    ''' <summary>
    ''' RootLog fills this cache on first access. ForceLoggerRepository re-points it only if it was
    ''' already filled.
    ''' </summary>
    Private Shared _rootLog As ILog
    ''' <summary>
    ''' This initializer calls GetLogger, which goes through LogRepository, so shared initialization
    ''' of the class already creates and configures the repository.
    ''' </summary>
    Private Shared _log As ILog = GetLogger(GetType(CapeLog))

    ''' <summary>
    ''' When database logging is enabled, returns the result from AppLoggers. When it is disabled,
    ''' logs an info message and returns True, so callers treat it as success. Any exception is
    ''' logged and reported as False instead of being thrown.
    ''' </summary>
    Public Shared Function LogApplicationStarted(ByVal application As String) As Boolean
        Try
            If Not My.Settings.DisableApplicationStartLogging Then
                Return AppLoggers.Instance.LogApplicationStart(application)
            End If
            _log.InfoFormat("Not logging application start of '{0}' to database. Disabled in configuration.", application)
            Return True
        Catch ex As Exception
            _log.Error($"Failed to write to Evvovo Application Log for application '{application}'.", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the session id from AppLoggers, or 0 when database logging is disabled. Unlike
    ''' LogApplicationStarted, exceptions propagate to the caller.
    ''' </summary>
    Public Shared Function LogApplicationSessionStart(ByVal application As String) As Integer
        If Not My.Settings.DisableApplicationStartLogging Then
            Return AppLoggers.Instance.LogApplicationSessionStart(application)
        End If
        _log.InfoFormat("Not logging application start of '{0}' to database. Disabled in configuration.", application)
        Return 0
    End Function

    ''' <summary>
    ''' True means the call was forwarded. False only means database logging is disabled, not that
    ''' the call failed. Exceptions propagate.
    ''' </summary>
    Public Shared Function LogApplicationSessionKeepAlive(ByVal sessionId As Integer) As Boolean
        If Not My.Settings.DisableApplicationStartLogging Then
            AppLoggers.Instance.LogApplicationSessionKeepAlive(sessionId)
            Return True
        End If
        _log.InfoFormat("Not logging keep alive of session id '{0}' to database.", sessionId)
        Return False
    End Function

    ''' <summary>
    ''' Follows the same rules as the keep-alive call: False when disabled, and exceptions are not
    ''' caught.
    ''' </summary>
    Public Shared Function LogApplicationSessionEnd(ByVal sessionId As Integer) As Boolean
        If Not My.Settings.DisableApplicationStartLogging Then
            AppLoggers.Instance.LogApplicationSessionEnd(sessionId)
            Return True
        End If
        _log.InfoFormat("Not logging end of session id '{0}' to database.", sessionId)
        Return False
    End Function

    ''' <summary>
    ''' An empty key is rejected with ArgumentNullException as well as a null one. This call is not
    ''' gated by DisableApplicationStartLogging. Database failures are logged and returned as False.
    ''' </summary>
    Public Shared Function LogSD(ByVal key As String, ByVal text2 As String, ByVal text3 As String) As Boolean
        If String.IsNullOrEmpty(key) Then
            Throw New ArgumentNullException("key")
        End If
        Try

            Return AppLoggers.Instance.Log(key, text2, text3)
        Catch ex As Exception
            _log.Error("Failed to log entry '" & key & "' into database.", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the inverse of the same setting that gates the application and session calls.
    ''' </summary>
    Public Shared ReadOnly Property DatabaseLoggingEnabled() As Boolean
        Get
            Return Not My.Settings.DisableApplicationStartLogging
        End Get
    End Property

    <Obsolete("Create your own logger using GetLogger() instead.")>
    Public Shared ReadOnly Property Log() As ILog
        Get
            Return RootLog
        End Get
    End Property

    ''' <summary>
    ''' Reading LogRepository first makes sure the repository exists before the logger is fetched
    ''' from it by name.
    ''' </summary>
    Private Shared ReadOnly Property RootLog() As ILog
        Get
            If _rootLog Is Nothing Then
                _rootLog = LogManager.GetLogger(LogRepository.Name, _rootLogName)
            End If
            Return _rootLog
        End Get
    End Property

    ''' <summary>
    ''' Every access goes through InitLogging, so callers always get an initialized repository.
    ''' After the first call, InitLogging does nothing.
    ''' </summary>
    Private Shared ReadOnly Property LogRepository() As ILoggerRepository
        Get
            InitLogging()
            Return _logRepository
        End Get
    End Property

    ''' <summary>
    ''' Creates a repository only while none is set, so calling this after ForceLoggerRepository
    ''' keeps the forced repository.
    ''' </summary>
    Public Shared Sub InitLogging()
        If _logRepository Is Nothing Then
            ConfigureLoggerRepository()
        End If
    End Sub

    <Obsolete("Use GetLogger() instead.")>
    Public Shared Function GetCustomLog(ByVal logName As String) As ILog
        Return GetLogger(logName)
    End Function

    ''' <summary>
    ''' Loggers come from this class's repository, not the default one. Dotted names therefore form
    ''' their hierarchy inside "Evvovo.Cape".
    ''' </summary>
    Public Shared Function GetLogger(ByVal logName As String) As ILog
        Return LogManager.GetLogger(LogRepository.Name, logName)
    End Function

    <Obsolete("Use GetLogger() instead.")>
    Public Shared Function GetCustomLog(ByVal logType As Type) As ILog
        Return GetLogger(logType)
    End Function

    Public Shared Function GetLogger(ByVal logType As Type) As ILog
        Return LogManager.GetLogger(LogRepository.Name, logType)
    End Function

    ''' <summary>
    ''' Forwards to the four-argument overload with no exception attached.
    ''' </summary>
    Public Shared Sub LogByLevel(ByVal log As ILog, ByVal text As String, ByVal level As Level)
        LogByLevel(log, text, level, Nothing)
    End Sub

    ''' <summary>
    ''' Writes through the root logger of this repository.
    ''' </summary>
    <Obsolete("Create your own logger using GetLogger() and use overload with ILog instead.")>
    Public Shared Sub LogByLevel(ByVal text As String, ByVal level As Level)
        LogByLevel(Log, text, level, Nothing)
    End Sub

    ''' <summary>
    ''' The cast to Hierarchy.Logger lets the level be chosen at runtime. A logger that does not
    ''' come from a hierarchy repository fails the cast with InvalidCastException.
    ''' </summary>
    Public Shared Sub LogByLevel(ByVal log As ILog, ByVal text As String, ByVal level As Level, ByVal cause As Exception)
        If log Is Nothing Then
            Throw New ArgumentNullException("log")
        End If
        Dim logger As Hierarchy.Logger = CType(log.Logger, Hierarchy.Logger)
        logger.Log(level, text, cause)
    End Sub

    <Obsolete("Create your own logger using GetLogger() and use overload with ILog instead.")>
    Public Shared Sub LogByLevel(ByVal text As String, ByVal level As Level, ByVal cause As Exception)
        LogByLevel(Log, text, level, cause)
    End Sub

    <Obsolete("Create your own logger using GetLogger() and use overload with ILog instead.")>
    Public Shared Function GetLogFilePath() As String
        ' ILog derives from ILoggerWrapper, so this cast of the root logger cannot fail.
        Return GetLogFilePath(CType(Log, ILoggerWrapper))
    End Function

    ''' <summary>
    ''' Scans every appender in the logger's repository, not only those attached to this logger.
    ''' Returns the File of the first FileAppender found, which includes derived appenders, or
    ''' Nothing when there is none.
    ''' </summary>
    Public Shared Function GetLogFilePath(ByVal log As ILoggerWrapper) As String
        If log Is Nothing Then
            Throw New ArgumentNullException("log")
        End If
        For Each appender As log4net.Appender.IAppender In log.Logger.Repository.GetAppenders()
            Dim fileAppender As log4net.Appender.FileAppender = TryCast(appender, log4net.Appender.FileAppender)
            If fileAppender IsNot Nothing Then
                Return fileAppender.File
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The path is that of the assembly containing this class, not of the entry executable. For
    ''' example, "Evvovo.Cape.dll" gives "Evvovo.Cape.dll.config".
    ''' </summary>
    Public Shared Function GetConfigurationFileLocation() As String
        Return (Assembly.GetExecutingAssembly().Location & ".config")
    End Function

    ''' <summary>
    ''' Uses the repository that log4net associates with the given assembly.
    ''' </summary>
    Public Shared Sub ForceLoggerRepository(ByVal assembly As Assembly)
        ForceLoggerRepository(LogManager.GetRepository(assembly))
    End Sub

    ''' <summary>
    ''' If a different repository was already active, it is shut down and the cached loggers are
    ''' swapped for loggers of the same names in the new one, so later calls write there. Passing
    ''' the current repository again only re-runs configuration, which skips an already configured
    ''' repository.
    ''' </summary>
    Public Shared Sub ForceLoggerRepository(ByVal repository As ILoggerRepository)
        If repository Is Nothing Then
            Throw New ArgumentNullException("repository")
        End If
        If _logRepository IsNot Nothing AndAlso _logRepository IsNot repository Then
            _logRepository.Shutdown()
            If _rootLog IsNot Nothing Then _rootLog = LogManager.GetLogger(repository.Name, _rootLogName)
            If _log IsNot Nothing Then _log = LogManager.GetLogger(repository.Name, GetType(CapeLog))
        End If
        ConfigureLoggerRepository(repository)
    End Sub

    ''' <summary>
    ''' This is the first-use path: it creates a new repository named "Evvovo.Cape".
    ''' </summary>
    Private Shared Sub ConfigureLoggerRepository()
        ConfigureLoggerRepository(LogManager.CreateRepository(_logRepositoryName))
    End Sub

    ''' <summary>
    ''' The field is assigned before configuration, so LogRepository returns this repository even if
    ''' configuration later fails.
    ''' </summary>
    Private Shared Sub ConfigureLoggerRepository(repository As ILoggerRepository)
        _logRepository = repository

        ' GetEntryAssembly returns Nothing when the process was not started from managed code. In
        ' that case the main module file name is used instead.
        Dim entry As Assembly = Assembly.GetEntryAssembly()

        If entry IsNot Nothing Then
            GlobalContext.Properties(_executedFileNameGlobalPropertyName) = entry.GetName().Name
        Else
            GlobalContext.Properties(_executedFileNameGlobalPropertyName) = Path.GetFileNameWithoutExtension(Diagnostics.Process.GetCurrentProcess().MainModule.FileName)

        End If

        ' A repository that is already configured, such as one configured by the host before
        ' ForceLoggerRepository, is left as it is, and no alias is registered for it.
        Dim isConfigured As Boolean = repository.Configured

        If Not isConfigured Then
            Dim configLoc As String = GetConfigurationFileLocation()
            If File.Exists(configLoc) Then
                XmlConfigurator.Configure(_logRepository, New FileInfo(configLoc))
                isConfigured = True
            End If

            ' Reached when the ".config" file is missing. Basic configuration writes to the
            ' console.
            If Not isConfigured Then
                BasicConfigurator.Configure(_logRepository)
                ' The message only reaches a root logger that was fetched earlier. During the
                ' first initialization, which the _log field triggers, _rootLog is still Nothing.
                If _rootLog IsNot Nothing Then
                    _rootLog.Error("Log configuration files not found in applications settings or assembly folder.")
                End If
            End If

            'Sets up an alias for this log repository.
            Dim s As log4net.Core.DefaultRepositorySelector = CType(log4net.Core.LoggerManager.RepositorySelector, log4net.Core.DefaultRepositorySelector)

            ' AliasRepository throws InvalidOperationException when the alias already maps to
            ' another repository. The catch leaves that earlier mapping in place.
            If Not s.ExistsRepository(RepositoryAlias) Then
                Try
                    s.AliasRepository(RepositoryAlias, repository)
                Catch ex As InvalidOperationException
                    ' The alias already points to an earlier repository, which keeps it.
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' With capeOnly set, returns the logger named "Evvovo.Cape" from this repository. Otherwise,
    ''' returns the true root logger of the default log4net repository, wrapped in LogImpl.
    ''' </summary>
    Public Shared Function GetRootLogger(Optional ByVal capeOnly As Boolean = True) As ILog
        If capeOnly Then Return RootLog
        Return New LogImpl(CType(LogManager.GetRepository(), Hierarchy.Hierarchy).Root)
    End Function

    ''' <summary>
    ''' Returns only the level set on the logger itself, which is Nothing when it inherits.
    ''' GetEffectiveLogLevel resolves the inherited value instead.
    ''' </summary>
    Public Shared Function GetLogLevel(ByVal log As ILoggerWrapper) As Level
        If log Is Nothing Then
            Throw New ArgumentNullException("log")
        End If
        Return CType(log.Logger, Hierarchy.Logger).Level
    End Function

    <Obsolete("Create your own logger using GetLogger() and use overload with ILog instead.")>
    Public Shared Function GetLogLevel() As Level
        Return GetLogLevel(CType(Log, ILoggerWrapper))
    End Function

    ''' <summary>
    ''' The effective level is the first level set on the logger or on one of its ancestors.
    ''' </summary>
    Public Shared Function GetEffectiveLogLevel(ByVal log As ILoggerWrapper) As Level
        If log Is Nothing Then
            Throw New ArgumentNullException("log")
        End If
        Return CType(log.Logger, Hierarchy.Logger).EffectiveLevel
    End Function

    <Obsolete("Create your own logger using GetLogger() and use overload with ILog instead.")>
    Public Shared Function GetEffectiveLogLevel() As Level
        Return GetEffectiveLogLevel(CType(Log, ILoggerWrapper))
    End Function

    ''' <summary>
    ''' The name is resolved in this repository, and log4net creates the logger if it does not exist
    ''' yet.
    ''' </summary>
    Public Shared Sub SetLogLevel(ByVal loggerName As String, ByVal level As Level)
        SetLogLevel(LogManager.GetLogger(LogRepository.Name, loggerName), level)
    End Sub

    Public Shared Sub SetLogLevel(ByVal loggerName As String, ByVal level As Level, ByVal forceInherit As Boolean)
        SetLogLevel(LogManager.GetLogger(LogRepository.Name, loggerName), level, forceInherit)
    End Sub

    Public Shared Sub SetLogLevel(ByVal loggerName As String, ByVal level As String)
        SetLogLevel(LogManager.GetLogger(LogRepository.Name, loggerName), level)
    End Sub

    Public Shared Sub SetLogLevel(ByVal loggerName As String, ByVal level As String, ByVal forceInherit As Boolean)
        SetLogLevel(LogManager.GetLogger(LogRepository.Name, loggerName), level, forceInherit)
    End Sub

    Public Shared Sub SetLogLevel(ByVal log As ILog, ByVal level As Level)
        SetLogLevel(log, level, False)
    End Sub

    ''' <summary>
    ''' Unlike the forceInherit overload, the name is passed to LevelMap without uppercasing. An
    ''' unknown name yields no level, which the Level overload then rejects with
    ''' ArgumentNullException.
    ''' </summary>
    Public Shared Sub SetLogLevel(ByVal log As ILog, ByVal level As String)
        If log Is Nothing Then
            Throw New ArgumentNullException("log")
        End If
        If level Is Nothing Then
            Throw New ArgumentNullException("level")
        End If
        SetLogLevel(log, log.Logger.Repository.LevelMap(level))
    End Sub

    ''' <summary>
    ''' Uppercases the name before the lookup. The repository is cast to Hierarchy, so a repository
    ''' of another kind fails with InvalidCastException.
    ''' </summary>
    Public Shared Sub SetLogLevel(ByVal log As ILog, ByVal level As String, ByVal forceInherit As Boolean)
        If level Is Nothing Then
            Throw New ArgumentNullException("level")
        End If
        If log Is Nothing Then
            Throw New ArgumentNullException("log")
        End If
        Dim hierarchy As Hierarchy.Hierarchy = CType(log.Logger.Repository, Hierarchy.Hierarchy)
        SetLogLevel(log, hierarchy.LevelMap(level.ToUpperInvariant()), forceInherit)
    End Sub

    ''' <summary>
    ''' With forceInherit, clears the explicit level of every existing descendant so it inherits the
    ''' new one. For example, setting "Evvovo.Cape" clears "Evvovo.Cape.Util" but not
    ''' "Evvovo.CapeX", because the prefix ends with a dot. Raising ConfigurationChanged notifies
    ''' the hierarchy's listeners.
    ''' </summary>
    Public Shared Sub SetLogLevel(ByVal log As ILog, ByVal level As Level, ByVal forceInherit As Boolean)
        If log Is Nothing Then
            Throw New ArgumentNullException("log")
        End If
        If level Is Nothing Then
            Throw New ArgumentNullException("level")
        End If
        Dim logger As Hierarchy.Logger = CType(log.Logger, Hierarchy.Logger)
        logger.Level = level
        If forceInherit Then
            Dim loggerPrefix As String = logger.Name & "."

            For Each currentLogger As Hierarchy.Logger In log.Logger.Repository.GetCurrentLoggers()
                If currentLogger.Name.StartsWith(loggerPrefix, StringComparison.OrdinalIgnoreCase) Then
                    currentLogger.Level = Nothing
                End If
            Next
        End If
        logger.Hierarchy.RaiseConfigurationChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Maps the name through this repository's LevelMap after uppercasing it.
    ''' </summary>
    <Obsolete("Create your own logger using GetLogger() and use overload with ILog instead.")>
    Public Shared Sub SetLogLevel(ByVal level As String, ByVal forceInherit As Boolean)
        If level Is Nothing Then
            Throw New ArgumentNullException("level")
        End If
        SetLogLevel(CType(LogRepository, Hierarchy.Hierarchy).LevelMap(level.ToUpperInvariant()), forceInherit)
    End Sub

    ''' <summary>
    ''' Sets the level on the hierarchy's real root and clears the level on "Evvovo.Cape", so that
    ''' logger inherits from the root. With forceInherit, the level is assigned to every current
    ''' logger instead of being cleared, which is the opposite of the ILog overload.
    ''' </summary>
    <Obsolete("Create your own logger using GetLogger() and use overload with ILog instead.")>
    Public Shared Sub SetLogLevel(ByVal level As Level, ByVal forceInherit As Boolean)
        If level Is Nothing Then
            Throw New ArgumentNullException("level")
        End If
        Dim logger As Hierarchy.Logger = CType(Log.Logger, Hierarchy.Logger)
        logger.Hierarchy.Root.Level = level
        logger.Level = Nothing
        If forceInherit Then
            For Each ll As Hierarchy.Logger In LogRepository.GetCurrentLoggers()
                ll.Level = level
            Next
        End If
        logger.Hierarchy.RaiseConfigurationChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Forwards with forceInherit False, so only the root level changes.
    ''' </summary>
    <Obsolete("Create your own logger using GetLogger() and use overload with ILog instead.")>
    Public Shared Sub SetLogLevel(ByVal level As Level)
        SetLogLevel(level, False)
    End Sub

    ''' <summary>
    ''' Forwards the name with forceInherit False.
    ''' </summary>
    <Obsolete("Create your own logger using GetLogger() and use overload with ILog instead.")>
    Public Shared Sub SetLogLevel(ByVal level As String)
        SetLogLevel(level, False)
    End Sub
End Class
End Namespace
