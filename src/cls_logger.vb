''' <summary>
''' Shares one NLog logger, named after this class, across the program.
''' </summary>
Public Class cls_logger
    Public Shared v_logger As NLog.Logger = NLog.LogManager.GetCurrentClassLogger
End Class
