''' <summary>
''' Fields are process-wide; until assigned, flags read False and the log path Nothing.
''' </summary>
Public Module mVariables
    Public gstrScheduleErrorlogFilePath As String 'To store the schedule error log file path
    Public gblnEvalPeriodExpired As Boolean       'Indicates whether the evaluation period is expired for the evaluation copy of the product
    Public gblnFullVersion As Boolean             'Indicates whether the full version of the product or not
    Public blnIsEvalVersion As Boolean
End Module
