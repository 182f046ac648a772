Namespace Global.EvtaTro.ProTrader.Model.Interfaces

    ''' <summary>
    ''' Shows errors, debug notes and questions to the trader and writes them to the log. A message
    ''' may be a string table key or a text that is already translated.
    ''' </summary>
    Public Interface IMessageBox
        Sub ErrorMsg(ex As Exception)
        Sub ErrorMsg(message As String, Optional suffix As String = "")
        Sub ErrorMsg(message As String, ex As Exception, Optional suffix As String = "")
        ''' <summary>Writes the error to the log only; nothing is shown.</summary>
        Sub LogErrorMsg(ex As Exception)
        Sub LogErrorMsg(context As String, ex As Exception)
        Sub DebugMsg(ex As Exception, Optional context As String = "")
        ''' <summary>
        ''' Asks a yes/no question without blocking the caller. The callback receives a
        ''' Models.Logger.MessageBoxResults holding the answer and extraData.
        ''' </summary>
        Sub QuestionStrNonModal(titleKey As String, question As String, callback As Action(Of Object), extraData As Object())
    End Interface

    ''' <summary>Collects the timings of named sections.</summary>
    Public Interface IBenchmarker
        Sub Clear()
    End Interface

    ''' <summary>One timed section; disposing it ends the timing.</summary>
    Public Interface IBenchmarkingSection
        Inherits IDisposable
    End Interface

    Public NotInheritable Class LoggerConstants
        Public Enum LogLevel
            Debug
            Info
            WarningLogLevel
            ErrorLogLevel
            [Error] = ErrorLogLevel
        End Enum
    End Class

End Namespace
