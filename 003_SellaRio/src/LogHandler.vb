Imports log4net
Imports System.IO

''' <summary>
''' This Class handles the Logging to different targets
''' </summary>
Public Class LogHandler

    ''' <summary>
    ''' initialize all loggers
    ''' </summary>
    Public Shared Sub Init()
        ' Reads LogSettings.xml from the application base directory, not the working directory.
        ' Call this before the first log call, or no configured output appears.
        Config.XmlConfigurator.Configure(New FileInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LogSettings.xml")))
    End Sub

    ''' <summary>
    ''' logs input string to info
    ''' </summary>
    ''' <param name="type">calling function</param>
    ''' <param name="msg">logmsg</param>
    Public Shared Sub LogInfo(type As System.Type, msg As String)
        ' The logger is named after the given type, so its configuration decides level and target.
        Dim logger As ILog = LogManager.GetLogger(type)
        logger.Info(msg)
    End Sub

    ''' <summary>
    ''' logs input string to warn
    ''' </summary>
    ''' <param name="type">calling function</param>
    ''' <param name="msg">logmsg</param>
    ''' <param name="ex">exception</param>
    Public Shared Sub LogWarn(type As System.Type, msg As String, ex As Exception)
        Dim logger As ILog = LogManager.GetLogger(type)
        logger.Warn(msg, ex)
    End Sub

    ''' <summary>
    ''' logs input string to error
    ''' </summary>
    ''' <param name="type">calling function</param>
    ''' <param name="msg">logmsg</param>
    ''' <param name="ex">exception</param>
    Public Shared Sub LogError(type As System.Type, msg As String, ex As Exception)
        Dim logger As ILog = LogManager.GetLogger(type)
        logger.Error(msg, ex)
    End Sub
End Class
